/*
 * The main window's frame: MainFrameForm's header plus an account and a message button left of
 * the menu button, the tray icon, the licence and update checks, feedback, global hotkeys and the
 * MethodInvoker forms of the safe-invoke helpers. AudioRecorderForm overrides the button hooks.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.BaseForms
{
    public class AppMainForm : MainFrameForm
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(AppMainForm));
        private static readonly int buttonSpacing = DpiProcessor.GetScaledValue(4, ScaleXY.X);
        private static readonly Brush alertBrush = new SolidBrush(Color.FromArgb(230, 60, 60));

        /// <summary>
        /// Set before Close when the window must really close: no exit question, no hiding to the
        /// tray.
        /// </summary>
        protected bool directExiting = false;

        private bool showAccountAlert;
        /// <summary>
        /// A red dot on the account button, for example when the paid time is about to run out.
        /// </summary>
        public bool ShowAccountAlert
        {
            get
            {
                return showAccountAlert;
            }
            set
            {
                if (showAccountAlert != value)
                {
                    showAccountAlert = value;
                    Invalidate(GetAccountButtonRect());
                }
            }
        }

        /// <summary>
        /// The tray icon that stays when the window is hidden, and goes on exit.
        /// </summary>
        public NotifyIcon MainNotifyIcon
        {
            get;
            set;
        }

        #region Header buttons
        /// <summary>
        /// The message button sits one slot left of the menu button, the account button one slot
        /// left of that; the buy button is placed against the account button's left edge.
        /// </summary>
        protected Rectangle GetMessageButtonRect()
        {
            Rectangle rect = GetMenuButtonRect();
            rect.X -= buttonSpacing + rect.Width;
            return rect;
        }

        protected Rectangle GetAccountButtonRect()
        {
            Rectangle rect = GetMessageButtonRect();
            rect.X -= buttonSpacing + rect.Width;
            return rect;
        }

        protected override Rectangle GetTitleRect()
        {
            Rectangle rect = base.GetTitleRect();
            rect.Width = Math.Max(0, GetAccountButtonRect().Left - buttonSpacing - rect.Left);
            return rect;
        }

        /// <summary>
        /// The account and message buttons are drawn, and answer clicks, only where the copy has an
        /// account service and a message center.
        /// </summary>
        protected override void DrawButtons(Graphics graphics)
        {
            base.DrawButtons(graphics);
            using (Pen pen = new Pen(ResMgr.Table.MainWinHeaderForeColor, 1.5f))
            {
                if (Account.UseAccount)
                {
                    Rectangle rect = GetAccountButtonRect();
                    rect.Inflate(-rect.Width / 5, -rect.Height / 6);
                    int head = rect.Width / 2;
                    graphics.DrawEllipse(pen, rect.X + head / 2, rect.Y, head, head);
                    graphics.DrawArc(pen, rect.X, rect.Y + head + 1, rect.Width, rect.Height, 180, 180);
                    if (ShowAccountAlert)
                    {
                        graphics.FillEllipse(alertBrush, rect.Right - 3, rect.Y - 3, 6, 6);
                    }
                }
                if (Account.ShowAcountMessages)
                {
                    Rectangle rect = GetMessageButtonRect();
                    rect.Inflate(-rect.Width / 6, -rect.Height / 4);
                    graphics.DrawRectangle(pen, rect);
                    graphics.DrawLines(pen, new Point[] { rect.Location, new Point(rect.X + rect.Width / 2, rect.Y + rect.Height / 2), new Point(rect.Right, rect.Y) });
                }
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (Account.UseAccount && GetAccountButtonRect().Contains(e.Location))
            {
                OnAccountBuutonClicked();
            }
            else if (Account.ShowAcountMessages && GetMessageButtonRect().Contains(e.Location))
            {
                OnMessageButtonClicked();
            }
        }

        protected virtual void OnMessageButtonClicked()
        {
        }

        protected virtual void OnAccountBuutonClicked()
        {
        }
        #endregion

        #region Window and tray
        /// <summary>
        /// Hides the window; the tray icon stays to bring it back.
        /// </summary>
        protected void AppHideToTray()
        {
            Hide();
            if (MainNotifyIcon != null)
            {
                MainNotifyIcon.Visible = true;
            }
        }

        /// <summary>
        /// Called once the window has closed: frees the global hotkeys and removes the tray icon.
        /// </summary>
        protected void AppExit()
        {
            HotkeyProcessor.UnRegisterHotkeys();
            if (MainNotifyIcon != null)
            {
                MainNotifyIcon.Visible = false;
            }
        }

        /// <summary>
        /// Shows the window from the tray or the taskbar and brings it to the front.
        /// </summary>
        protected void ActivateMe()
        {
            Show();
            if (WindowState == FormWindowState.Minimized)
            {
                WindowState = FormWindowState.Normal;
            }
            Activate();
            BringToFront();
        }
        #endregion

        #region Licence, update, feedback
        /// <summary>
        /// Confirms the saved registration with the licence service (RegisterMgr does that once per
        /// run). A registration the service no longer accepts leaves the trial limits in force,
        /// and the user is told so by the trial reminder.
        /// </summary>
        protected void CheckLicense()
        {
            if (RegisterMgr.IsRegistered || string.IsNullOrEmpty(AppConfig.RegCode))
            {
                return;
            }
            log.WarnFormat("The saved registration of {0} was not confirmed, the trial limits apply.", AppConfig.RegEmail);
            if (!App.StartedWithWindows)
            {
                TrialReminderForm.WarnTrial(this, false);
            }
        }

        /// <summary>
        /// Asks the update service (AppConfig.AppUpdateService) for the newest version of this
        /// product, away from the UI thread. The service answers the newest version on the first
        /// line and its download page on the second. A newer version is offered to the user; "no
        /// update" and failures are only shown when the user asked (manual).
        /// </summary>
        public void CheckUpdate(bool manual = true)
        {
            ThreadPool.QueueUserWorkItem(state =>
            {
                string[] answer = null;
                try
                {
                    using (WebClient client = new WebClient())
                    {
                        string url = string.Format("{0}?product={1}&version={2}", AppConfig.AppUpdateService,
                            Uri.EscapeDataString(App.CommonName), Uri.EscapeDataString(App.Version));
                        answer = client.DownloadString(url).Trim().Split('\n');
                    }
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Failed to check update, {0}.", ex.Message);
                }
                SafeBeginInvokeCallback(new SafeCallback(() => ShowUpdateResult(answer, manual)));
            });
        }

        private void ShowUpdateResult(string[] answer, bool manual)
        {
            Version newest = answer != null ? ParseVersion(answer[0]) : null;
            Version current = ParseVersion(App.Version);
            if (newest == null || current == null)
            {
                if (manual)
                {
                    MessageBox.Show(this, Lang.Get("CheckUpdateFailed"), App.Name, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                return;
            }
            if (newest > current)
            {
                string page = answer.Length > 1 ? answer[1].Trim() : Url.HomePage;
                if (MessageBox.Show(this, string.Format(Lang.Get("NewVersionAvailable"), newest), App.Name,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
                {
                    FileManager.OpenUrl(page);
                }
            }
            else if (manual)
            {
                MessageBox.Show(this, Lang.Get("NoUpdateAvailable"), App.Name, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// The number of a version text such as "V4.3.8.2 (Build 08/16/2023)" or "4.3.9", or null.
        /// </summary>
        private static Version ParseVersion(string text)
        {
            Version version;
            string number = text.Trim().TrimStart('V', 'v').Split(' ')[0];
            return Version.TryParse(number, out version) ? version : null;
        }

        /// <summary>
        /// The feedback request of the tools menu, with the program's and the libraries' logs.
        /// </summary>
        public void ShowFeedback()
        {
            MainToolsMenu.Instance.ShowFeedback();
        }
        #endregion

        #region Hotkeys
        /// <summary>
        /// Registers the record hotkeys of the settings with this window. When one is taken by
        /// another program, isInitOthers is set so the caller can open the settings to change it.
        /// </summary>
        protected void RegisterHotkey(ref bool isInitOthers)
        {
            List<HotkeyInfo> hotkeys = new List<HotkeyInfo>
            {
                new HotkeyInfo("RecStart", Lang.Get("Start"), AppConfig.RecHotkeyStart, RecordProcessor.Start2),
                new HotkeyInfo("RecStop", Lang.Get("Stop"), AppConfig.RecHotkeyStop, RecordProcessor.Stop),
                new HotkeyInfo("RecPause", Lang.Get("Pause"), AppConfig.RecHotkeyPause, RecordProcessor.PauseOrResume),
            };
            if (!HotkeyProcessor.RegisterHotkeys(Handle, hotkeys))
            {
                log.WarnFormat("Hotkeys not registered: {0}", HotkeyProcessor.GetFailedKeyNames());
                isInitOthers = true;
            }
        }

        protected override void WndProc(ref Message m)
        {
            if (!HotkeyProcessor.HandleMessages(ref m))
            {
                base.WndProc(ref m);
            }
        }
        #endregion

        #region Safe invoke with MethodInvoker
        public void SafeInvokeCallback(MethodInvoker callback)
        {
            SafeInvokeCallback(new SafeCallback(callback));
        }

        public void SafeBeginInvokeCallback(MethodInvoker callback)
        {
            SafeBeginInvokeCallback(new SafeCallback(callback));
        }
        #endregion
    }
}
