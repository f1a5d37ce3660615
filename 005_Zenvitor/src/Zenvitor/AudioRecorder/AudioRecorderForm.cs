/*
 * Runs the application's main window as a single, lazily created instance that hosts six content
 * pages behind a left navigation column, a player strip, two drop-down menus and a tray icon.
 * Static helpers reach that one window through Instance, so other code can show it, hide it or
 * switch pages without holding a reference. OnLoad hooks account, language, config and recorder
 * events, builds the content pages and opens the index page. OnShown then initialises the passport
 * UI, checks the licence, registers hotkeys and may check for updates. Recorder callbacks are
 * marshalled through SafeInvokeCallback before they touch the tray icon, which blinks while
 * recording; closing either hides the window to the tray or tears down contents and subscriptions
 * before exit.
 */
using Zenvitor.AudioRecorder.BaseForms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;
using Zenvitor.CommUtilities.IO;
using Zenvitor.CommUtilities.Native.Passport.EventArgs;
using Zenvitor.RecordAudio;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder
{
    /// <summary>
    /// 主界面
    /// </summary>
    public partial class AudioRecorderForm : AppMainForm
    {
        /// <summary>
        /// Creates the form on first access inside a lock on instMutexOjb, so two threads racing
        /// that first access still build only one window. Every static helper below goes through
        /// this property, so whichever of them is called first pays for InitializeComponent, DPI
        /// adjustment and style loading.
        /// </summary>
        public static AudioRecorderForm Instance
        {
            get
            {
                lock (instMutexOjb)
                {
                    if (instance == null)
                    {
                        instance = new AudioRecorderForm();
                    }
                    return instance;
                }
            }
        }

        /// <summary>
        /// The restore work is posted with SafeBeginInvokeCallback, so this may be called from any
        /// thread and returns without waiting. A minimised window is set back to Normal before
        /// BringToFront, because bringing a minimised window forward would leave it iconic.
        /// </summary>
        public static void ShowForm()
        {
            MethodInvoker invoker = () =>
            {
                Instance.Show();
                if (Instance.WindowState == FormWindowState.Minimized)
                {
                    Instance.WindowState = FormWindowState.Normal;
                }
                Instance.BringToFront();
            };
            Instance.SafeBeginInvokeCallback(invoker);
        }

        /// <summary>
        /// Returns false when the window is already hidden, so a caller can tell whether this call
        /// actually changed anything.
        /// </summary>
        public static bool HideForm()
        {
            if (!Instance.Visible)
            {
                return false;
            }
            Instance.Hide();
            return true;
        }


        /// <summary>
        /// Each navigation item is checked exactly when its page is visible, and both come from the
        /// same equality, so for any ctype at most one pair is on. The page switch runs for every
        /// call; childTabIndex only adds a sub-tab selection, and -1 means none.
        /// </summary>
        public static void ShowContent(ContentType ctype, int childTabIndex = -1)
        {
            Instance.niRecord.IsChecked = Instance.contentIndex.Visible = ctype == ContentType.Index;
            Instance.niLibrary.IsChecked = Instance.contentLib.Visible = ctype == ContentType.Library;
            Instance.niSearch.IsChecked = Instance.contentSearch.Visible = ctype == ContentType.Search;
            Instance.niDownload.IsChecked = Instance.contentDownload.Visible = ctype == ContentType.Download;
            Instance.niRadio.IsChecked = Instance.contentRadio.Visible = ctype == ContentType.Radio;
            Instance.niAudioText.IsChecked = Instance.contentAudioText.Visible = ctype == ContentType.AudioText;
            // The player strip shows on every page except the index (recording) page; changing its
            // visibility raises VisibleChanged, which re-lays out the right-hand panel.
            Instance.pnlPlayer.Visible = !Instance.contentIndex.Visible;
            if (childTabIndex != -1)
            {
                // Only one page can be visible after the assignments above, so the loop stops at
                // it and only that page receives OnShow. For example, the video-to-MP3 dialog
                // calls this with Download and 0, and DownloadContent gets OnShow(0).
                foreach (BaseContent content in new BaseContent[] {
                        Instance.contentIndex,
                        Instance.contentLib,
                        Instance.contentSearch,
                        Instance.contentDownload,
                        Instance.contentAudioText,
                        Instance.contentRadio,
                })
                {
                    if (content.Visible)
                    {
                        content.OnShow(childTabIndex);
                        break;
                    }
                }
            }
        }

        #region Members
        /// <summary>
        /// Lock object used only by Instance to guard the first creation of the singleton.
        /// </summary>
        private static object instMutexOjb = new object();
        private static AudioRecorderForm instance = null;
        /// <summary>
        /// The four popup fields double as "is open" flags: each is null while its popup is closed,
        /// its FormClosed handler resets it to null, and the opener returns early while it is set,
        /// so at most one copy of each popup exists.
        /// </summary>
        private RecVolumeForm recVolum;
        private RecAudioInputForm recInput;
        private RecFormatForm recFormat;
        private PlayingModeForm playMode;
        private PanelEx pnlLeft;
        private PanelEx pnlRight;
        private NavigationItem niRecord;
        private NavigationItem niAudioText;
        private NavigationItem niRadio;
        private NavigationItem niDownload;
        private NavigationItem niSearch;
        private NavigationItem niLibrary;
        private NotifyIcon notifyIcon;
        private PanelEx pnlContent;
        private PanelEx pnlPlayer;
        private PlayerControl playerCtrl;
        private Controls.IndexContent contentIndex;
        private Controls.LibraryContent contentLib;
        private Controls.SearchContent contentSearch;
        private Controls.DownloadContent contentDownload;
        private Controls.RadioContent contentRadio;
        private Controls.AudioTextContent contentAudioText;
        private ContextMenuStrip notifyIconMenu;
        private ToolStripMenuItem nimiShowMain;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem nimiAbout;
        private ToolStripMenuItem nimiExit;
        private ToolStripMenuItem nimiOptions;
        private ContextMenuStrip mainMenuStrip;
        private ContextMenuStrip toolMenuStrip;
        private ToolStripMenuItemEx tsmiConverter;
        private ToolStripMenuItemEx tsmiEditor;
        private ToolStripMenuItemEx tsmiItunes;
        private ToolStripMenuItemEx tsmiVideoToMP3;
        private ToolStripMenuItemEx tsmiID3Editor;
        private ToolStripMenuItemEx tsmiID3Identifier;
        private ToolStripMenuItemEx tsmiCDBurner;
        private ToolStripMenuItemEx tsmiCDRipper;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItemEx tsmiTask;
        private ToolStripMenuItemEx tsmiRegister;
        private ToolStripMenuItemEx tsmiOptions;
        private ToolStripMenuItemEx tsmiLang;
        private ToolStripMenuItemEx tsmiFAQ;
        private ToolStripMenuItemEx tsmiForum;
        private ToolStripMenuItemEx tsmiHelp;
        private ToolStripMenuItemEx tsmiSupport;
        private ToolStripMenuItemEx tsmiFeedback;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItemEx tsmiCheckUpdate;
        private ToolStripMenuItemEx tsmiAbout;
        private ToolStripSeparator toolStripSeparator4;
        private ImageTextButton btnBuy;
        /// <summary>
        /// The constructor is private so Instance is the only way to create the form.
        /// InitializeComponent must run first because AdjustDpiSettings and LoadVisualStyles both
        /// use the designer-created controls.
        /// </summary>
        private AudioRecorderForm()
            : base()
        {
            InitializeComponent();
            AdjustDpiSettings();
            LoadVisualStyles();
            // Registers this form with ScheduleTaskProcessor as its UI caller and hands the tray
            // icon to the base form as the main notify icon.
            ScheduleTaskProcessor.UiCaller = this;
            MainNotifyIcon = notifyIcon;
            this.tsmiFeedback.Visible = !App.IsVideoPowerVersion;
        }
        #endregion

        #region Windows Methods
        /// <summary>
        /// Subscriptions made here live as long as the form; the language and recorder ones are
        /// removed again in OnFormClosing when the window really closes.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            BehaviorData.AddUsed("program_runed");
            // Account wiring is skipped in the designer; both account events may arrive off the UI
            // thread, so each handler marshals through SafeInvokeCallback before touching
            // controls.
            if (!this.DesignMode)
            {
                bool useAccount = Account.UseAccount;
                Account.Initialize(this);
                // Raises the account alert flag on the form; OnAccountBuutonClicked clears it
                // again when the user opens the account button.
                Account.PassportWillExpire += (s, args) =>
                {
                    this.SafeInvokeCallback(new MethodInvoker(() =>
                    {
                        this.ShowAccountAlert = true;
                    }));
                };
                // A change of activation state can flip both the buy button's visibility and its
                // text, so UpdateBuyButton is rerun.
                Account.PassportActivatedStatusChanged += new Action(() =>
                {
                    this.SafeInvokeCallback(new MethodInvoker(() =>
                    {
                        UpdateBuyButton();
                    }));
                });
            }
            //init language list
            LanguageProcessor.LoadUILangItems(this.tsmiLang);

            //write languages to ui controls
            OnLanguageChanged();
            // Subscribed after the first OnLanguageChanged call so the initial texts are set once
            // directly; OnFormClosing removes it with a new delegate over the same method, which
            // works because delegate equality compares target and method.
            LanguageProcessor.LanguageChanged += new LanguageProcessor.LangChangedEventHanler(OnLanguageChanged);

            // Reacts to config changes by name: the text/audio direction setting restyles the
            // audio-text tab, and any of the three record hotkey names triggers re-registration of
            // all of them; other names are ignored.
            AppConfig.PropertyChanged += (propertyName) =>
            {
                switch (propertyName)
                {
                    case "TextToAudioShowIndex":
                        UpdateAudioTextTab();
                        break;
                    case "RecHotkeyStart":
                    case "RecHotkeyStop":
                    case "RecHotkeyPause":
                        {
                            // A changed record hotkey replaces the registered ones at once.
                            bool failed = false;
                            HotkeyProcessor.UnRegisterHotkeys();
                            RegisterHotkey(ref failed);
                            break;
                        }
                }
            };
            //init content panel
            InitContents();
            //bind events to navigation buttons
            BindNavigationItemEvents();
            //bind record events
            BindRecEvents();

            // 显示第一个导航菜单
            ShowContent(ContentType.Index);
            // Must follow InitContents, since contentIndex is created there; the three handlers
            // open the volume, input and format popups anchored to buttons on that page.
            this.contentIndex.SetRecHandlers(OnContentIndexRecVolume, OnContentIndexRecAudioInput, OnContentIndexRecFormat);
            // Initial buy-button visibility comes from RegisterMgr here; UpdateBuyButton
            // recomputes it from Account state whenever it runs, so the later of the two decides
            // what is shown.
            btnBuy.Visible = !RegisterMgr.IsRegistered && !App.IsEaseUs &&
                AppConfig.PurchaseType != "3";
        }

        /// <summary>
        /// Runs once after the window is first shown, when its Handle exists, which Passport.UIInit
        /// needs.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            //初始窗口
            Zenvitor.CommUtilities.Native.Passport.Passport.UIInit(this.Handle, true);

            //检查许可是否有效
            CheckLicense();

            #region 开机自动启动
            // When launched at Windows start-up the window is hidden straight after its first
            // show, leaving only the tray icon; the newer-user guide is shown only on a normal
            // launch.
            if (App.StartedWithWindows)
            {
                this.Hide();
            }
            else
            {
                this.Activate();
                // Any exception from the guide is swallowed so start-up continues to hotkey
                // registration and the update check.
                try
                {
                    ShowNewerGuide();
                }
                catch (Exception) { }
            }
            #endregion

            // 允禁热键
            bool isInitOthers = false;
            // RegisterHotkey reports through the ref flag; when it comes back true on a normal
            // launch, the options window opens on its General tab.
            RegisterHotkey(ref isInitOthers);
            if (isInitOthers && !App.StartedWithWindows)
            {
                //跳转至“设置 -> 常规”
                OptionsForm.ShowForm(this, OptionsForm.ShowTab.General);
            }

            if (!this.DesignMode)
            {
                // An automatic update check runs only on a normal launch and only when the
                // start-up check setting is on; false is passed for this automatic call, while the
                // menu item calls CheckUpdate with no argument.
                if (!App.StartedWithWindows
                    && AppConfig.AppCheckUdpateStartup)
                {
                    this.CheckUpdate(false);
                }
            }
        }

        /// <summary>
        /// Every resize re-lays out the right-hand panels; the null guard in UpdateFrameLayout
        /// covers resizes that arrive before those panels exist.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            UpdateFrameLayout();
        }

        /// <summary>
        /// base runs first so other handlers can cancel; a cancelled close does nothing further
        /// here.
        /// </summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            if (!e.Cancel)
            {
                bool isUserClosing = e.CloseReason == CloseReason.UserClosing;
                // The confirmation dialog appears only for a user close that did not come from the
                // tray Exit item (directExiting) and only when exit confirmation is enabled; any
                // result other than OK cancels the close.
                if (!this.directExiting && isUserClosing && AppConfig.AppExitConfirm)
                {
                    using (var dialog = new CloseActionForm())
                    {
                        // A minimised owner gives the dialog no useful place to centre on, so it
                        // is centred on the screen instead.
                        if (this.WindowState == FormWindowState.Minimized)
                        {
                            dialog.StartPosition = FormStartPosition.CenterScreen;
                        }
                        if (dialog.ShowDialog(this) != DialogResult.OK)
                        {
                            e.Cancel = true;
                            return;
                        }
                    }
                }
                // With close-to-tray enabled, a user close is turned into a hide; tray Exit sets
                // directExiting and so always falls through to the real teardown.
                if (!this.directExiting && isUserClosing && AppConfig.AppCloseToTray)
                {
                    e.Cancel = true;
                    this.AppHideToTray();
                }
                else
                {
                    // Real close: every page gets OnFormClosing in the same order used elsewhere,
                    // then recorder and language subscriptions are removed and the tray icon is
                    // hidden so it does not linger after the process ends.
                    foreach (BaseContent content in new BaseContent[] {
                            this.contentIndex,
                            this.contentLib,
                            this.contentSearch,
                            this.contentDownload,
                            this.contentAudioText,
                            this.contentRadio,
                    })
                    {
                        content.OnFormClosing();
                    }
                    UnBindRecEvents();
                    LanguageProcessor.LanguageChanged -= new LanguageProcessor.LangChangedEventHanler(OnLanguageChanged);
                    this.notifyIcon.Visible = false;
                }
            }
        }

        /// <summary>
        /// Hides the window before AppExit so it disappears at once while the base form shuts the
        /// application down.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            this.Hide();
            base.AppExit();
            base.OnClosed(e);
        }

        /// <summary>
        /// When the main window loses activation, each open popup is closed unless the mouse is
        /// over it, so clicking inside a popup does not dismiss it. Control.MousePosition and a
        /// top-level form's Bounds are both in screen coordinates, which makes the Contains test
        /// valid.
        /// </summary>
        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            if (this.recVolum != null)
            {
                if (!this.recVolum.Bounds.Contains(Control.MousePosition))
                {
                    this.recVolum.DoClose();
                }
            }
            if (this.recInput != null)
            {
                if (!this.recInput.Bounds.Contains(Control.MousePosition))
                {
                    this.recInput.DoClose();
                }
            }
            if (this.recFormat != null)
            {
                if (!this.recFormat.Bounds.Contains(Control.MousePosition))
                {
                    this.recFormat.DoClose();
                }
            }
            if (this.playMode != null)
            {
                if (!this.playMode.Bounds.Contains(Control.MousePosition))
                {
                    this.playMode.DoClose();
                }
            }
        }
        #endregion

        #region Events Processing
        #region AppShadowedForm
        /// <summary>
        /// Both drop-down menus open just below the bottom-left corner of their button: the client
        /// point is converted to screen coordinates and moved down 1 pixel so the menu does not
        /// overlap the button's edge.
        /// </summary>
        protected override void OnMenuButtonClicked()
        {
            var rect = MenuButtonBounds;
            var pos = this.PointToScreen(new Point(rect.Left, rect.Bottom));
            mainMenuStrip.Show(pos.X, pos.Y + 1);
        }

        protected override void OnOptionsButtonClicked()
        {
            var rect = OptionsButtonBounds;
            var pos = this.PointToScreen(new Point(rect.Left, rect.Bottom));
            toolMenuStrip.Show(pos.X, pos.Y + 1);
        }

        protected override void OnMessageButtonClicked()
        {
            // The message centre opens only when account messages are enabled; otherwise the click
            // does nothing.
            if (Account.ShowAcountMessages)
            {
                Account.DisplayMessageCenter(this);
            }
        }

        /// <summary>
        /// The alert flag is cleared even when accounts are disabled, so clicking always dismisses
        /// the alert marker.
        /// </summary>
        protected override void OnAccountBuutonClicked()
        {
            ShowAccountAlert = false;
            if (!Account.UseAccount)
            {
                return;
            }
            Account.Display(0);
        }
        #endregion

        /// <summary>
        /// Uses the same open-once pattern as the record popups: while playMode is set, a second
        /// request returns, and FormClosed resets the field. The anchor is the horizontal centre of
        /// the play-mode button's top edge, with BottomCenter as the reference point.
        /// </summary>
        public void ShowPlayModes()
        {
            if (this.playMode != null)
            {
                return;
            }
            this.playMode = new PlayingModeForm();
            this.playMode.Owner = this;
            this.playMode.FormClosed += (f, e) =>
            {
                this.playMode = null;
            };
            var rect = this.playerCtrl.PlayModeButtonBounds;
            this.playMode.ShowAt(NoActiveShadowedForm.LocationReference.BottomCenter, new Point(rect.X + rect.Width / 2, rect.Y), this);
        }
        #region 导航按钮事件
        /// <summary>
        /// All six items share one handler, which works out which tab was clicked by comparing the
        /// sender with each field.
        /// </summary>
        private void BindNavigationItemEvents()
        {
            foreach (NavigationItem item in new NavigationItem[] { niRecord, niLibrary, niSearch, niDownload, niAudioText, niRadio })
            {
                item.Click += OnNavigationItemClicked;
            }
        }
        /// <summary>
        /// Switches the page and records a usage event; the record tab records nothing. For the
        /// audio-text tab, the value of TextToAudioShowIndex picks which of two counters is
        /// incremented, matching the direction the tab currently shows.
        /// </summary>
        private void OnNavigationItemClicked(object sender, EventArgs e)
        {
            NavigationItem item = sender as NavigationItem;
            if (item == this.niRecord)
            {
                ShowContent(ContentType.Index);
            }
            else if (item == this.niLibrary)
            {
                ShowContent(ContentType.Library);
                BehaviorData.AddUsed("tab_lib_selected");
            }
            else if (item == this.niSearch)
            {
                ShowContent(ContentType.Search);
                BehaviorData.AddUsed("tab_search_selected");
            }
            else if (item == this.niDownload)
            {
                ShowContent(ContentType.Download);
                BehaviorData.AddUsed("tab_download_selected");
            }
            else if (item == this.niAudioText)
            {
                ShowContent(ContentType.AudioText);
                if (AppConfig.TextToAudioShowIndex == 0)
                {
                    BehaviorData.AddCount("tab_audio_text_selected", 1);
                }
                else
                {
                    BehaviorData.AddCount("tab_text_audio_selected", 1);
                }
            }
            else if (item == this.niRadio)
            {
                ShowContent(ContentType.Radio);
                BehaviorData.AddUsed("tab_radio_selected");
            }
        }
        #endregion

        /// <summary>
        /// Runs at most once per install: the flag is cleared and saved only after the modal mask
        /// closes, so if the dialog throws (swallowed in OnShown) the guide shows again on the next
        /// launch.
        /// </summary>
        private void ShowNewerGuide()
        {
            if (!AppConfig.AppShowNewerGuide) return;
            // The mask covers the whole window and is given the record button's centre point to
            // highlight.
            new MaskForm() { Bounds = this.Bounds, ReferPoint = this.contentIndex.GetRecordButtonCenterPoint() }.ShowDialog(this);
            AppConfig.AppShowNewerGuide = false;
            AppConfig.SaveConfigs();
        }

        #region 录制器事件
        /// <summary>
        /// Each handler added here must be removed in UnBindRecEvents with the same method; Rec is
        /// static, so a missed removal would keep calling this form after it closes.
        /// </summary>
        private void BindRecEvents()
        {
            Rec.onStart += OnRecStart;
            Rec.onError += OnRecError;
            Rec.onPaused += OnRecPaused;
            Rec.onResume += OnRecResume;
            Rec.onStopped += OnRecStopped;
        }

        private void UnBindRecEvents()
        {
            Rec.onStart -= OnRecStart;
            Rec.onError -= OnRecError;
            Rec.onPaused -= OnRecPaused;
            Rec.onResume -= OnRecResume;
            Rec.onStopped -= OnRecStopped;
        }

        /// <summary>
        /// Starts the tray blink; recording start is the only event that creates the timer.
        /// </summary>
        private void OnRecStart(string outputFile)
        {
            MethodInvoker invoker = () =>
            {
                StartNotifyIconTimer();
            };
            this.SafeInvokeCallback(invoker);
        }

        /// <summary>
        /// Errors, pauses and resumes only refresh the icon; the timer keeps running, and
        /// UpdateNotifyIcon shows the paused icon for as long as Rec.Status is Paused.
        /// </summary>
        private void OnRecError(enumErrorCode erroCode, string message)
        {
            MethodInvoker invoker = () =>
            {
                this.UpdateNotifyIcon();
            };
            this.SafeInvokeCallback(invoker);
        }

        private void OnRecPaused(long millisecond)
        {
            MethodInvoker invoker = () =>
            {
                this.UpdateNotifyIcon();
            };
            this.SafeInvokeCallback(invoker);
        }

        private void OnRecResume()
        {
            MethodInvoker invoker = () =>
            {
                this.UpdateNotifyIcon();
            };
            this.SafeInvokeCallback(invoker);
        }

        /// <summary>
        /// Stopping the timer resets the tick count to 0 before the refresh, so the icon settles on
        /// the normal app icon (even count) unless the recorder still reports Paused.
        /// </summary>
        private void OnRecStopped(enumRecStopType stopType, string outputFile, bool fileDeleted, long duration, long size)
        {
            MethodInvoker invoker = () =>
            {
                this.StopNotifyIconTimer();
                this.UpdateNotifyIcon();
            };
            this.SafeInvokeCallback(invoker);
        }
        #endregion

        #region 通知图标相关
        /// <summary>
        /// Tick parity picks the tray icon: even shows the app icon, odd shows the recording icon.
        /// </summary>
        private int notifyIconTimerTickCount = 0;
        private System.Timers.Timer notifyIconTimer;
        /// <summary>
        /// A new timer is built on each start and stored in the field; SynchronizingObject = this
        /// makes Elapsed run on the UI thread through the form, so the handler can set the icon
        /// directly.
        /// </summary>
        private void StartNotifyIconTimer()
        {
            this.notifyIconTimer = new System.Timers.Timer();
            this.notifyIconTimer.Interval = 400;
            this.notifyIconTimer.SynchronizingObject = this;
            this.notifyIconTimer.Elapsed += (s, e) =>
            {
                // Ignores ticks from a timer that is no longer current, for example an Elapsed
                // already queued when StopNotifyIconTimer cleared the field.
                if (!ReferenceEquals(s, this.notifyIconTimer))
                {
                    return;
                }
                this.notifyIconTimerTickCount++;
                this.UpdateNotifyIcon();
            };
            this.notifyIconTimer.Start();
        }
        /// <summary>
        /// The field is cleared before Stop and Dispose so any late tick fails the ReferenceEquals
        /// check; calling this with no timer running only resets the count.
        /// </summary>
        private void StopNotifyIconTimer()
        {
            if (this.notifyIconTimer != null)
            {
                var timer = this.notifyIconTimer;
                this.notifyIconTimer = null;
                timer.Stop();
                timer.Dispose();
            }
            this.notifyIconTimerTickCount = 0;
        }
        /// <summary>
        /// With 400 ms ticks each icon stays for one tick, so a full blink cycle takes 800 ms: tick
        /// count 1 shows the recording icon, 2 the app icon, 3 the recording icon again.
        /// </summary>
        private void UpdateNotifyIcon()
        {
            if (Rec.Status == enumRecState.Paused)
            {
                this.notifyIcon.Icon = ResMgr.Table.PausedIcon;
                return;
            }
            if (this.notifyIconTimerTickCount % 2 == 0)
            {
                this.notifyIcon.Icon = ResMgr.Table.AppIcon;
            }
            else
            {
                this.notifyIcon.Icon = ResMgr.Table.RecordingIcon;
            }
        }
        private void nimiShowMain_Click(object sender, EventArgs e)
        {
            ActivateMe();
        }

        private void nimiOptions_Click(object sender, EventArgs e)
        {
            OptionsForm.ShowForm(null);
        }

        private void nimiAbout_Click(object sender, EventArgs e)
        {
            AboutForm.ShowForm(null);
        }

        /// <summary>
        /// Setting directExiting before Close makes OnFormClosing skip both the exit confirmation
        /// and the close-to-tray branch.
        /// </summary>
        private void nimiExit_Click(object sender, EventArgs e)
        {
            this.directExiting = true;
            this.Close();
        }
        #endregion

        private void notifyIcon_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            ActivateMe();
        }

        private void btnBuy_Click(object sender, EventArgs e)
        {
            Account.DisplayPurchase("");
        }

        /// <summary>
        /// Showing or hiding the player strip changes how much height the content panel gets, so
        /// the frame is laid out again.
        /// </summary>
        private void pnlPlayer_VisibleChanged(object sender, EventArgs e)
        {
            UpdateFrameLayout();
        }

        /// <summary>
        /// Keeps the player control filling its panel whenever the panel is resized by
        /// UpdateFrameLayout.
        /// </summary>
        private void pnlPlayer_SizeChanged(object sender, EventArgs e)
        {
            playerCtrl.Bounds = pnlPlayer.ClientRectangle;
            playerCtrl.Update();
        }

        /// <summary>
        /// Opens the volume popup once; clicks while it is open are ignored. The anchor is the
        /// top-centre of the page's volume button: bounds at x 100, width 60, top 40 give the point
        /// (130, 40).
        /// </summary>
        private void OnContentIndexRecVolume()
        {
            if (this.recVolum != null)
            {
                return;
            }
            this.recVolum = new RecVolumeForm();
            this.recVolum.Owner = this;
            // On close the field is reset so the next click can reopen the popup, and focus goes
            // back to the main form.
            this.recVolum.FormClosed += (f, e) =>
            {
                this.recVolum = null;
                this.Focus();
            };
            var rect = this.contentIndex.RecVolumeBtnBounds;
            var dpoint = new Point(rect.Left + rect.Width / 2, rect.Top);
            this.recVolum.ShowAt(NoActiveShadowedForm.LocationReference.BottomCenter, dpoint, this);
        }

        /// <summary>
        /// Same open-once pattern as the volume popup, anchored at the top-centre of the input
        /// button.
        /// </summary>
        private void OnContentIndexRecAudioInput()
        {
            if (this.recInput != null)
            {
                return;
            }
            this.recInput = new RecAudioInputForm();
            this.recInput.Owner = this;
            this.recInput.FormClosed += (f, e) =>
            {
                this.recInput = null;
                this.Focus();
            };
            var rect = this.contentIndex.RecInputBtnBounds;
            var dpoint = new Point(rect.Left + rect.Width / 2, rect.Top);
            this.recInput.ShowAt(NoActiveShadowedForm.LocationReference.BottomCenter, dpoint, this);
        }

        /// <summary>
        /// Same open-once pattern, anchored at the top-centre of the format button.
        /// </summary>
        private void OnContentIndexRecFormat()
        {
            if (this.recFormat != null)
            {
                return;
            }
            this.recFormat = new RecFormatForm();
            this.recFormat.Owner = this;
            this.recFormat.FormClosed += (f, e) =>
            {
                this.recFormat = null;
                this.Focus();
            };
            var rect = this.contentIndex.RecFormatBtnBounds;
            var dpoint = new Point(rect.Left + rect.Width / 2, rect.Top);
            this.recFormat.ShowAt(NoActiveShadowedForm.LocationReference.BottomCenter, dpoint, this);
        }
        #endregion

        #region 菜单栏
        /// <summary>
        /// Visibility is recomputed each time the menu opens, so changes in account use or language
        /// settings take effect without a restart. Both items are hidden when the program was
        /// started by Unlimited.
        /// </summary>
        private void toolMenuStrip_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            this.tsmiRegister.Visible = !Account.UseAccount && !Program.StartedByUnlimited;
            this.tsmiLang.Visible = AppConfig.AppHideLang == 0 && !Program.StartedByUnlimited;
        }

        private void tsmiRegister_Click(object sender, EventArgs e)
        {
            // Guards again because the item can also be reached while accounts are in use if the
            // menu's visibility was not refreshed.
            if (!Account.UseAccount) RegisterForm.ShowForm(this);
        }

        private void tsmiOptions_Click(object sender, EventArgs e)
        {
            OptionsForm.ShowForm(this);
        }

        private void tsmiFAQ_Click(object sender, EventArgs e)
        {
            if (App.IsVideoPowerVersion)
            {
                FileManager.OpenUrl(Url.HowToUse);
            }
            else
            {
                FileManager.OpenUrl(Url.HowToUse);
            }
        }

        private void tsmiForum_Click(object sender, EventArgs e)
        {
            if (App.IsVideoPowerVersion)
            {
                FileManager.OpenUrl(Url.Forum);
            }
            else
            {
                FileManager.OpenUrl(Url.Forum);
            }
        }

        private void tsmiSupport_Click(object sender, EventArgs e)
        {
            FileManager.OpenUrl(Url.Support);
        }
        private void tsmiFeedback_Click(object sender, EventArgs e)
        {
            ShowFeedback();
        }

        private void tsmiCheckUpdate_Click(object sender, EventArgs e)
        {
            CheckUpdate();
        }

        private void tsmiAbout_Click(object sender, EventArgs e)
        {
            AboutForm.ShowForm(this);
        }

        #region 工具
        /// <summary>
        /// Tool dialogs are modal and owned by this window; the using block disposes each one once
        /// it closes.
        /// </summary>
        private void tsmiConverter_Click(object sender, EventArgs e)
        {
            using (ConvertorForm dialog = new ConvertorForm())
            {
                dialog.ShowDialog(this);
            }
        }

        private void tsmiEditor_Click(object sender, EventArgs e)
        {
            using (AudioEditorForm dialog = new AudioEditorForm())
            {
                dialog.ShowDialog(this);
            }
        }

        /// <summary>
        /// Unlike the modal tools, this one goes through the form's own static ShowForm.
        /// </summary>
        private void tsmiItunes_Click(object sender, EventArgs e)
        {
            iTunesForm.ShowForm(this);
        }

        private void tsmiVideoToMP3_Click(object sender, EventArgs e)
        {
            using (VideoToMP3Form dialog = new VideoToMP3Form())
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    //打开下载页，并显示“从视频网页导入”
                    ShowContent(ContentType.Download, 0);
                }
            }
        }

        private void tsmiID3Editor_Click(object sender, EventArgs e)
        {
            using (ID3EditForm dialog = new ID3EditForm())
            {
                dialog.ShowDialog(this);
            }
        }

        private void tsmiID3Identifier_Click(object sender, EventArgs e)
        {
            using (ID3IdentifierForm dialog = new ID3IdentifierForm())
            {
                dialog.ShowDialog(this);
            }
        }

        private void tsmiCDBurner_Click(object sender, EventArgs e)
        {
            using (CDBurnerForm dialog = new CDBurnerForm())
            {
                dialog.ShowDialog(this);
            }
        }

        private void tsmiCDRipper_Click(object sender, EventArgs e)
        {
            using (CDRipperForm dialog = new CDRipperForm())
            {
                dialog.ShowDialog(this);
            }
        }

        private void tsmiTask_Click(object sender, EventArgs e)
        {
            ScheduleForm.ShowForm(this);
        }
        #endregion
        #endregion

        #region 业务逻辑相关
        /// <summary>
        /// Pages are created in code rather than in the designer. Each is docked to fill
        /// pnlContent, hidden until ShowContent picks it, given this form as owner for window
        /// placement, and only then initialised, so OnInitialize runs with the page already
        /// parented. The array order matches the loops in ShowContent and OnFormClosing.
        /// </summary>
        private void InitContents()
        {
            contentIndex = new Controls.IndexContent();
            contentLib = new Controls.LibraryContent();
            contentSearch = new Controls.SearchContent();
            contentDownload = new Controls.DownloadContent();
            contentRadio = new Controls.RadioContent();
            contentAudioText = new Controls.AudioTextContent();

            foreach (BaseContent content in new BaseContent[] {
                    this.contentIndex,
                    this.contentLib,
                    this.contentSearch,
                    this.contentDownload,
                    this.contentAudioText,
                    this.contentRadio,
            })
            {
                content.Dock = DockStyle.Fill;
                content.Visible = false;
                content.OwnerForm = this; //为了窗口位置控制
                this.pnlContent.Controls.Add(content);
                content.OnInitialize();
            }
        }
        #endregion

        #region 显示相关
        /// <summary>
        /// Scales the tray menu's image size from 18×18 and gives menu items 4 pixels of vertical
        /// padding at the current DPI; separators are skipped by the type check.
        /// </summary>
        private void AdjustDpiSettings()
        {
            notifyIconMenu.ImageScalingSize = DpiProcessor.GetScaledSize(18, 18);
            foreach (ToolStripItem item in notifyIconMenu.Items)
            {
                if (item is ToolStripMenuItem)
                {
                    item.Padding = DpiProcessor.GetScaledPadding(0, 4, 0, 4);
                }
            }
        }

        /// <summary>
        /// The left panel is docked, but the right-hand panels are placed by hand here. Example at
        /// the designer size: client 1275×835, top padding 56, left width 170 give pnlRight at
        /// (170, 56) sized 1105×779; with the player shown and its height scaled to 64, the player
        /// sits at y 715 and the content gets 1105×715.
        /// </summary>
        private void UpdateFrameLayout()
        {
            // Returns early while the panels are not yet created, for example when a resize
            // arrives during construction.
            if (pnlRight == null || pnlContent == null || pnlPlayer == null)
            {
                return;
            }
            this.pnlRight.Location = new Point(this.pnlLeft.Right, this.Padding.Top);
            this.pnlRight.Size = new Size(
                this.ClientSize.Width - this.pnlLeft.Width,
                this.ClientSize.Height - this.Padding.Top - this.Padding.Bottom);
            this.pnlContent.Location = pnlRight.ClientRectangle.Location;
            if (this.pnlPlayer.Visible)
            {
                this.pnlPlayer.Size = new Size(this.pnlRight.ClientSize.Width, DpiProcessor.GetScaledValue(64, ScaleXY.Y));
                this.pnlPlayer.Location = new Point(this.pnlRight.ClientRectangle.Left, this.pnlRight.ClientRectangle.Bottom - this.pnlPlayer.Height);
                this.pnlContent.Size = new Size(
                    this.pnlRight.ClientSize.Width,
                    this.pnlRight.ClientSize.Height - this.pnlPlayer.Height);
            }
            else
            {
                this.pnlContent.Size = this.pnlRight.ClientSize;
            }
            // The buy button is positioned relative to the account button, which moves with the
            // window width, so it is repositioned on every layout.
            UpdateBuyButton();
        }

        /// <summary>
        /// The same tab serves both conversion directions: when TextToAudioShowIndex is 0 it shows
        /// audio-to-text images and text, and any other value shows text-to-audio. Visibility comes
        /// from a separate setting.
        /// </summary>
        private void UpdateAudioTextTab()
        {
            this.niAudioText.Visible = AppConfig.AppAudioTextVisible;
            if (AppConfig.TextToAudioShowIndex == 0)
            {
                niAudioText.SetImages(ResMgr.Table.LeftAudioToTextNormal, ResMgr.Table.LeftAudioToTextHover);
                niAudioText.CustomText = Lang.Get("AudioToText");
            }
            else
            {
                niAudioText.SetImages(ResMgr.Table.LeftTextToAudioNormal, ResMgr.Table.LeftTextToAudioHover);
                niAudioText.CustomText = Lang.Get("TextToAudio");
            }
        }
        #endregion

        #region 样式设置
        /// <summary>
        /// 设置窗体的样式
        /// </summary>
        private void LoadVisualStyles()
        {
            // The tray menu and its four items share one font from Fonts.
            this.notifyIconMenu.Font = Fonts.Font12;
            this.nimiShowMain.Font = this.nimiOptions.Font = this.nimiAbout.Font = this.nimiExit.Font = Fonts.Font12;

            this.notifyIcon.Icon = ResMgr.Table.AppIcon;

            this.notifyIconMenu.Renderer = new NotifyIconToolStripRender();
            this.nimiShowMain.Image = ResMgr.Table.Logo18;
            this.nimiOptions.Image = ResMgr.Table.OptionNormal;
            this.nimiAbout.Image = ResMgr.Table.AboutNormal;
            this.nimiExit.Image = ResMgr.Table.EditorCloseNormal;

            this.pnlLeft.BackColor = ResMgr.Table.NavigationBackColor;
            this.niRecord.SetImages(ResMgr.Table.LeftRecorderNormal, ResMgr.Table.LeftRecorderHover);
            this.niLibrary.SetImages(ResMgr.Table.LeftLibraryNormal, ResMgr.Table.LeftLibraryHover);
            this.niSearch.SetImages(ResMgr.Table.LeftSearchNormal, ResMgr.Table.LeftSearchHover);
            this.niDownload.SetImages(ResMgr.Table.LeftDownloadNormal, ResMgr.Table.LeftDownloadHover);
            this.niRadio.SetImages(ResMgr.Table.LeftRadioNormal, ResMgr.Table.LeftRadioHover);

            // Both drop-down menus share one renderer instance and the same DPI-scaled 18×18 image
            // size, overriding the designer's 20×20.
            this.toolMenuStrip.Renderer = this.mainMenuStrip.Renderer = new ContentMenuRender();
            this.toolMenuStrip.ImageScalingSize = this.mainMenuStrip.ImageScalingSize = DpiProcessor.GetScaledSize(18, 18);
            this.tsmiConverter.SetImages(ResMgr.Table.AudioConvertorNormal, ResMgr.Table.AudioConvertorHover);
            this.tsmiEditor.SetImages(ResMgr.Table.AudioEditorNormal, ResMgr.Table.AudioEditorHover);
            this.tsmiItunes.SetImages(ResMgr.Table.ToiTunesNormal, ResMgr.Table.ToiTunesHover);
            this.tsmiVideoToMP3.SetImages(ResMgr.Table.VideoToMP3Normal, ResMgr.Table.VideoToMP3Hover);
            this.tsmiID3Editor.SetImages(ResMgr.Table.MenuID3EditorNormal, ResMgr.Table.MenuID3EditorHover);
            this.tsmiID3Identifier.SetImages(ResMgr.Table.MenuID3IdentifyNormal, ResMgr.Table.MenuID3IdentifyHover);
            this.tsmiCDBurner.SetImages(ResMgr.Table.MenuCDBurnerNormal, ResMgr.Table.MenuCDBurnerHover);
            this.tsmiCDRipper.SetImages(ResMgr.Table.MenuCDRipperNormal, ResMgr.Table.MenuCDRipperHover);
            this.tsmiTask.SetImages(ResMgr.Table.TaskNormal, ResMgr.Table.TaskHover);
            this.tsmiOptions.SetImages(ResMgr.Table.OptionNormal, ResMgr.Table.OptionHover);
            this.tsmiRegister.SetImages(ResMgr.Table.RegisterNormal, ResMgr.Table.RegisterHover);
            this.tsmiCheckUpdate.SetImages(ResMgr.Table.CheckUpdateNormal, ResMgr.Table.CheckUpdateHover);
            this.tsmiFAQ.SetImages(ResMgr.Table.UserGuideNormal, ResMgr.Table.UserGuideHover);
            this.tsmiForum.SetImages(ResMgr.Table.ForumNormal, ResMgr.Table.ForumHover);
            // The audio-text tab is styled separately because its images depend on config; the
            // same call runs again on language and config changes.
            UpdateAudioTextTab();
            // ImageSize is set before SetImages so the button's images are sized at the current
            // DPI.
            this.btnBuy.ImageSize = DpiProcessor.GetScaledSize(16, 16);
            this.btnBuy.SetImages(ResMgr.Table.PurchaseNormal, ResMgr.Table.PurchaseHover, ResMgr.Table.PurchaseDown);
        }

        /// <summary>
        /// Visible only while the account is not activated and the purchase-type setting is not
        /// "3". The text is Renew when logged in but not activated, otherwise OrderNow.
        /// </summary>
        private void UpdateBuyButton()
        {
            this.btnBuy.Visible = !Account.IsActived && !App.IsEaseUs &&
                AppConfig.PurchaseType != "3";
            this.btnBuy.TextStr = (Account.IsLogged && !Account.IsActived) ? Lang.Get("Renew") : Lang.Get("OrderNow");
            var rect = GetAccountButtonRect();
            // UpdateWidth must run before positioning, because the location uses the new Width to
            // right-align the button against the account button's left edge.
            this.btnBuy.UpdateWidth();
            // Vertically centred on the account button with integer division: a rect at top 10 and
            // height 30 with a 25-pixel button gives y = 10 + 5 / 2 = 12.
            this.btnBuy.Location = new Point(rect.Left - this.btnBuy.Width, rect.Top + (rect.Height - this.btnBuy.Height) / 2);
        }

        /// <summary>
        /// Rewrites every visible label from Lang; items that open a dialog get "..." appended. It
        /// runs once in OnLoad and again on every LanguageChanged event.
        /// </summary>
        private void OnLanguageChanged()
        {
            this.Text = App.Name;
            this.notifyIcon.Text = App.Name;
            this.niRecord.CustomText = Lang.Get("Record");
            this.niLibrary.CustomText = Lang.Get("Library");
            this.niSearch.CustomText = Lang.Get("SearchTitle");
            this.niDownload.CustomText = Lang.Get("Download");
            this.niRadio.CustomText = Lang.Get("Radio");
            this.nimiShowMain.Text = Lang.Get("ShowMainWindow");
            this.nimiOptions.Text = Lang.Get("Settings");
            this.nimiAbout.Text = Lang.Get("About");
            this.nimiExit.Text = Lang.Get("Exit");
            this.tsmiConverter.Text = Lang.Get("AudioConverter") + "...";
            this.tsmiEditor.Text = Lang.Get("EditorTitle") + "...";
            this.tsmiItunes.Text = Lang.Get("iTunesTitle") + "...";
            this.tsmiVideoToMP3.Text = Lang.Get("video2mp3Title") + "...";
            this.tsmiID3Identifier.Text = Lang.Get("ID3TagsTagsIdentify") + "...";
            this.tsmiID3Editor.Text = Lang.Get("ID3") + "...";
            this.tsmiCDBurner.Text = Lang.Get("CDBurner") + "...";
            this.tsmiCDRipper.Text = Lang.Get("CDRipper") + "...";
            this.tsmiTask.Text = Lang.Get("ScheduleTaskTitle") + "...";
            this.tsmiOptions.Text = Lang.Get("Settings") + "...";
            this.tsmiSupport.Text = Lang.Get("Support");
            this.tsmiRegister.Text = Lang.Get("Register");
            this.tsmiCheckUpdate.Text = Lang.Get("CheckforUpdates");
            this.tsmiAbout.Text = Lang.Get("About");
            this.tsmiHelp.Text = Lang.Get("Help");
            this.tsmiFeedback.Text = Lang.Get("Feedback");
            this.tsmiFAQ.Text = Lang.Get("UserGuide");
            this.tsmiLang.Text = Lang.Get("Language");
            if (!App.IsVideoPowerVersion)
            {
                this.tsmiForum.Text = Lang.Get("Forum");
            }
            else
            {
                this.tsmiForum.Text = AppConfig.AppLanguage == "Japanese" ? "よくある質問" : "FAQ";
            }

            // The buy button's text and the audio-text tab's text also come from Lang, so both are
            // refreshed; the buy button's width changes with the new text.
            UpdateBuyButton();
            UpdateAudioTextTab();
        }
        #endregion

        #region Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components owns the tray icon and the three context menus created with it, so
            // disposing it also removes the tray icon and releases the menus.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlLeft = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.niRadio = new Zenvitor.AudioRecorder.Controls.NavigationItem();
            this.niAudioText = new Zenvitor.AudioRecorder.Controls.NavigationItem();
            this.niDownload = new Zenvitor.AudioRecorder.Controls.NavigationItem();
            this.niSearch = new Zenvitor.AudioRecorder.Controls.NavigationItem();
            this.niLibrary = new Zenvitor.AudioRecorder.Controls.NavigationItem();
            this.niRecord = new Zenvitor.AudioRecorder.Controls.NavigationItem();
            this.pnlRight = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.pnlContent = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.pnlPlayer = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.playerCtrl = new Zenvitor.AudioRecorder.Controls.PlayerControl();
            this.notifyIcon = new System.Windows.Forms.NotifyIcon(this.components);
            this.notifyIconMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.nimiShowMain = new System.Windows.Forms.ToolStripMenuItem();
            this.nimiOptions = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.nimiAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.nimiExit = new System.Windows.Forms.ToolStripMenuItem();
            this.mainMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiConverter = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiEditor = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiItunes = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiVideoToMP3 = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiID3Editor = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiID3Identifier = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiCDBurner = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiCDRipper = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsmiTask = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.toolMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiRegister = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiOptions = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiLang = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.tsmiFAQ = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiForum = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiHelp = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiSupport = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiFeedback = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.tsmiCheckUpdate = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.tsmiAbout = new Zenvitor.AudioRecorder.Controls.ToolStripMenuItemEx();
            this.btnBuy = new Zenvitor.AudioRecorder.Controls.ImageTextButton();
            this.pnlLeft.SuspendLayout();
            this.pnlRight.SuspendLayout();
            this.pnlPlayer.SuspendLayout();
            this.notifyIconMenu.SuspendLayout();
            this.mainMenuStrip.SuspendLayout();
            this.toolMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlLeft
            // 
            this.pnlLeft.BackColor = System.Drawing.SystemColors.ActiveCaption;
            this.pnlLeft.Controls.Add(this.niRadio);
            this.pnlLeft.Controls.Add(this.niAudioText);
            this.pnlLeft.Controls.Add(this.niDownload);
            this.pnlLeft.Controls.Add(this.niSearch);
            this.pnlLeft.Controls.Add(this.niLibrary);
            this.pnlLeft.Controls.Add(this.niRecord);
            this.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlLeft.Location = new System.Drawing.Point(0, 56);
            this.pnlLeft.Margin = new System.Windows.Forms.Padding(4);
            this.pnlLeft.Name = "pnlLeft";
            this.pnlLeft.Size = new System.Drawing.Size(170, 779);
            this.pnlLeft.TabIndex = 0;
            // 
            // niRadio
            // 
            this.niRadio.CustomText = "Radio";
            this.niRadio.Dock = System.Windows.Forms.DockStyle.Top;
            this.niRadio.HoverImage = null;
            this.niRadio.IsChecked = false;
            this.niRadio.Location = new System.Drawing.Point(0, 625);
            this.niRadio.Margin = new System.Windows.Forms.Padding(5);
            this.niRadio.Name = "niRadio";
            this.niRadio.NormalImage = null;
            this.niRadio.Size = new System.Drawing.Size(170, 125);
            this.niRadio.TabIndex = 4;
            this.niRadio.Visible = false;
            // 
            // niAudioText
            // 
            this.niAudioText.CustomText = "Audio Text Convert";
            this.niAudioText.Dock = System.Windows.Forms.DockStyle.Top;
            this.niAudioText.HoverImage = null;
            this.niAudioText.IsChecked = false;
            this.niAudioText.Location = new System.Drawing.Point(0, 500);
            this.niAudioText.Margin = new System.Windows.Forms.Padding(5);
            this.niAudioText.Name = "niAudioText";
            this.niAudioText.NormalImage = null;
            this.niAudioText.Size = new System.Drawing.Size(170, 125);
            this.niAudioText.TabIndex = 4;
            // 
            // niDownload
            // 
            this.niDownload.CustomText = "Download";
            this.niDownload.Dock = System.Windows.Forms.DockStyle.Top;
            this.niDownload.HoverImage = null;
            this.niDownload.IsChecked = false;
            this.niDownload.Location = new System.Drawing.Point(0, 375);
            this.niDownload.Margin = new System.Windows.Forms.Padding(5);
            this.niDownload.Name = "niDownload";
            this.niDownload.NormalImage = null;
            this.niDownload.Size = new System.Drawing.Size(170, 125);
            this.niDownload.TabIndex = 3;
            // 
            // niSearch
            // 
            this.niSearch.CustomText = "Search";
            this.niSearch.Dock = System.Windows.Forms.DockStyle.Top;
            this.niSearch.HoverImage = null;
            this.niSearch.IsChecked = false;
            this.niSearch.Location = new System.Drawing.Point(0, 250);
            this.niSearch.Margin = new System.Windows.Forms.Padding(5);
            this.niSearch.Name = "niSearch";
            this.niSearch.NormalImage = null;
            this.niSearch.Size = new System.Drawing.Size(170, 125);
            this.niSearch.TabIndex = 2;
            // 
            // niLibrary
            // 
            this.niLibrary.CustomText = "Library";
            this.niLibrary.Dock = System.Windows.Forms.DockStyle.Top;
            this.niLibrary.HoverImage = null;
            this.niLibrary.IsChecked = false;
            this.niLibrary.Location = new System.Drawing.Point(0, 125);
            this.niLibrary.Margin = new System.Windows.Forms.Padding(5);
            this.niLibrary.Name = "niLibrary";
            this.niLibrary.NormalImage = null;
            this.niLibrary.Size = new System.Drawing.Size(170, 125);
            this.niLibrary.TabIndex = 1;
            // 
            // niRecord
            // 
            this.niRecord.CustomText = "Record";
            this.niRecord.Dock = System.Windows.Forms.DockStyle.Top;
            this.niRecord.HoverImage = null;
            this.niRecord.IsChecked = false;
            this.niRecord.Location = new System.Drawing.Point(0, 0);
            this.niRecord.Margin = new System.Windows.Forms.Padding(5);
            this.niRecord.Name = "niRecord";
            this.niRecord.NormalImage = null;
            this.niRecord.Size = new System.Drawing.Size(170, 125);
            this.niRecord.TabIndex = 0;
            // 
            // pnlRight
            // 
            this.pnlRight.Controls.Add(this.pnlContent);
            this.pnlRight.Controls.Add(this.pnlPlayer);
            this.pnlRight.Location = new System.Drawing.Point(170, 45);
            this.pnlRight.Margin = new System.Windows.Forms.Padding(4);
            this.pnlRight.Name = "pnlRight";
            this.pnlRight.Size = new System.Drawing.Size(1105, 742);
            this.pnlRight.TabIndex = 1;
            // 
            // pnlContent
            // 
            this.pnlContent.BackColor = System.Drawing.Color.White;
            this.pnlContent.Location = new System.Drawing.Point(0, 0);
            this.pnlContent.Margin = new System.Windows.Forms.Padding(4);
            this.pnlContent.Name = "pnlContent";
            this.pnlContent.Size = new System.Drawing.Size(1105, 662);
            this.pnlContent.TabIndex = 1;
            // 
            // pnlPlayer
            // 
            this.pnlPlayer.BackColor = System.Drawing.Color.White;
            this.pnlPlayer.Controls.Add(this.playerCtrl);
            this.pnlPlayer.Location = new System.Drawing.Point(0, 662);
            this.pnlPlayer.Margin = new System.Windows.Forms.Padding(4);
            this.pnlPlayer.Name = "pnlPlayer";
            this.pnlPlayer.Size = new System.Drawing.Size(1105, 80);
            this.pnlPlayer.TabIndex = 0;
            this.pnlPlayer.SizeChanged += new System.EventHandler(this.pnlPlayer_SizeChanged);
            this.pnlPlayer.VisibleChanged += new System.EventHandler(this.pnlPlayer_VisibleChanged);
            // 
            // playerCtrl
            // 
            this.playerCtrl.BackColor = System.Drawing.Color.White;
            this.playerCtrl.Location = new System.Drawing.Point(0, 0);
            this.playerCtrl.Margin = new System.Windows.Forms.Padding(4);
            this.playerCtrl.Name = "playerCtrl";
            this.playerCtrl.Size = new System.Drawing.Size(1105, 80);
            this.playerCtrl.TabIndex = 1;
            // 
            // notifyIcon
            // 
            this.notifyIcon.ContextMenuStrip = this.notifyIconMenu;
            this.notifyIcon.Text = "Streaming Audio Recorder";
            this.notifyIcon.Visible = true;
            this.notifyIcon.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.notifyIcon_MouseDoubleClick);
            // 
            // notifyIconMenu
            // 
            this.notifyIconMenu.ImageScalingSize = new System.Drawing.Size(18, 18);
            this.notifyIconMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.nimiShowMain,
            this.nimiOptions,
            this.toolStripSeparator1,
            this.nimiAbout,
            this.nimiExit});
            this.notifyIconMenu.Name = "mainMenu";
            this.notifyIconMenu.Size = new System.Drawing.Size(231, 106);
            // 
            // nimiShowMain
            // 
            this.nimiShowMain.Name = "nimiShowMain";
            this.nimiShowMain.Size = new System.Drawing.Size(230, 24);
            this.nimiShowMain.Text = "Show main window...";
            this.nimiShowMain.Click += new System.EventHandler(this.nimiShowMain_Click);
            // 
            // nimiOptions
            // 
            this.nimiOptions.Name = "nimiOptions";
            this.nimiOptions.Size = new System.Drawing.Size(230, 24);
            this.nimiOptions.Text = "Options";
            this.nimiOptions.Click += new System.EventHandler(this.nimiOptions_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(227, 6);
            // 
            // nimiAbout
            // 
            this.nimiAbout.Name = "nimiAbout";
            this.nimiAbout.Size = new System.Drawing.Size(230, 24);
            this.nimiAbout.Text = "About";
            this.nimiAbout.Click += new System.EventHandler(this.nimiAbout_Click);
            // 
            // nimiExit
            // 
            this.nimiExit.Name = "nimiExit";
            this.nimiExit.Size = new System.Drawing.Size(230, 24);
            this.nimiExit.Text = "Exit";
            this.nimiExit.Click += new System.EventHandler(this.nimiExit_Click);
            // 
            // mainMenuStrip
            // 
            this.mainMenuStrip.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.mainMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiConverter,
            this.tsmiEditor,
            this.tsmiItunes,
            this.tsmiVideoToMP3,
            this.tsmiID3Editor,
            this.tsmiID3Identifier,
            this.tsmiCDBurner,
            this.tsmiCDRipper,
            this.toolStripSeparator2,
            this.tsmiTask});
            this.mainMenuStrip.Name = "mainMenuStrip";
            this.mainMenuStrip.Size = new System.Drawing.Size(187, 316);
            // 
            // tsmiConverter
            // 
            this.tsmiConverter.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiConverter.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiConverter.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiConverter.HoverImage = null;
            this.tsmiConverter.Name = "tsmiConverter";
            this.tsmiConverter.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiConverter.NormalImage = null;
            this.tsmiConverter.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiConverter.Size = new System.Drawing.Size(186, 34);
            this.tsmiConverter.Text = "Audio Converter";
            this.tsmiConverter.Click += new System.EventHandler(this.tsmiConverter_Click);
            // 
            // tsmiEditor
            // 
            this.tsmiEditor.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiEditor.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiEditor.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiEditor.HoverImage = null;
            this.tsmiEditor.Name = "tsmiEditor";
            this.tsmiEditor.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiEditor.NormalImage = null;
            this.tsmiEditor.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiEditor.Size = new System.Drawing.Size(186, 34);
            this.tsmiEditor.Text = "Audio Editor";
            this.tsmiEditor.Click += new System.EventHandler(this.tsmiEditor_Click);
            // 
            // tsmiItunes
            // 
            this.tsmiItunes.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiItunes.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiItunes.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiItunes.HoverImage = null;
            this.tsmiItunes.Name = "tsmiItunes";
            this.tsmiItunes.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiItunes.NormalImage = null;
            this.tsmiItunes.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiItunes.Size = new System.Drawing.Size(186, 34);
            this.tsmiItunes.Text = "To iTunes";
            this.tsmiItunes.Click += new System.EventHandler(this.tsmiItunes_Click);
            // 
            // tsmiVideoToMP3
            // 
            this.tsmiVideoToMP3.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiVideoToMP3.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiVideoToMP3.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiVideoToMP3.HoverImage = null;
            this.tsmiVideoToMP3.Name = "tsmiVideoToMP3";
            this.tsmiVideoToMP3.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiVideoToMP3.NormalImage = null;
            this.tsmiVideoToMP3.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiVideoToMP3.Size = new System.Drawing.Size(186, 34);
            this.tsmiVideoToMP3.Text = "Video to MP3";
            this.tsmiVideoToMP3.Click += new System.EventHandler(this.tsmiVideoToMP3_Click);
            // 
            // tsmiID3Editor
            // 
            this.tsmiID3Editor.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiID3Editor.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiID3Editor.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiID3Editor.HoverImage = null;
            this.tsmiID3Editor.Name = "tsmiID3Editor";
            this.tsmiID3Editor.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiID3Editor.NormalImage = null;
            this.tsmiID3Editor.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiID3Editor.Size = new System.Drawing.Size(186, 34);
            this.tsmiID3Editor.Text = "ID3 Editor";
            this.tsmiID3Editor.Click += new System.EventHandler(this.tsmiID3Editor_Click);
            // 
            // tsmiID3Identifier
            // 
            this.tsmiID3Identifier.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiID3Identifier.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiID3Identifier.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiID3Identifier.HoverImage = null;
            this.tsmiID3Identifier.Name = "tsmiID3Identifier";
            this.tsmiID3Identifier.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiID3Identifier.NormalImage = null;
            this.tsmiID3Identifier.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiID3Identifier.Size = new System.Drawing.Size(186, 34);
            this.tsmiID3Identifier.Text = "ID3 Identifier";
            this.tsmiID3Identifier.Click += new System.EventHandler(this.tsmiID3Identifier_Click);
            // 
            // tsmiCDBurner
            // 
            this.tsmiCDBurner.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiCDBurner.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCDBurner.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiCDBurner.HoverImage = null;
            this.tsmiCDBurner.Name = "tsmiCDBurner";
            this.tsmiCDBurner.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCDBurner.NormalImage = null;
            this.tsmiCDBurner.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiCDBurner.Size = new System.Drawing.Size(186, 34);
            this.tsmiCDBurner.Text = "CD Burner";
            this.tsmiCDBurner.Click += new System.EventHandler(this.tsmiCDBurner_Click);
            // 
            // tsmiCDRipper
            // 
            this.tsmiCDRipper.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiCDRipper.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCDRipper.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiCDRipper.HoverImage = null;
            this.tsmiCDRipper.Name = "tsmiCDRipper";
            this.tsmiCDRipper.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCDRipper.NormalImage = null;
            this.tsmiCDRipper.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiCDRipper.Size = new System.Drawing.Size(186, 34);
            this.tsmiCDRipper.Text = "CD Ripper";
            this.tsmiCDRipper.Click += new System.EventHandler(this.tsmiCDRipper_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(183, 6);
            // 
            // tsmiTask
            // 
            this.tsmiTask.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiTask.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiTask.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiTask.HoverImage = null;
            this.tsmiTask.Name = "tsmiTask";
            this.tsmiTask.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiTask.NormalImage = null;
            this.tsmiTask.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiTask.Size = new System.Drawing.Size(186, 34);
            this.tsmiTask.Text = "Task";
            this.tsmiTask.Click += new System.EventHandler(this.tsmiTask_Click);
            // 
            // toolMenuStrip
            // 
            this.toolMenuStrip.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.toolMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiRegister,
            this.tsmiOptions,
            this.tsmiLang,
            this.toolStripSeparator3,
            this.tsmiFAQ,
            this.tsmiForum,
            this.tsmiHelp,
            this.toolStripSeparator4,
            this.tsmiCheckUpdate,
            this.tsmiAbout});
            this.toolMenuStrip.Name = "mainMenuStrip";
            this.toolMenuStrip.Size = new System.Drawing.Size(169, 288);
            this.toolMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.toolMenuStrip_Opening);
            // 
            // tsmiRegister
            // 
            this.tsmiRegister.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiRegister.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiRegister.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiRegister.HoverImage = null;
            this.tsmiRegister.Name = "tsmiRegister";
            this.tsmiRegister.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiRegister.NormalImage = null;
            this.tsmiRegister.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiRegister.Size = new System.Drawing.Size(168, 34);
            this.tsmiRegister.Text = "Register";
            this.tsmiRegister.Click += new System.EventHandler(this.tsmiRegister_Click);
            // 
            // tsmiOptions
            // 
            this.tsmiOptions.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiOptions.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiOptions.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiOptions.HoverImage = null;
            this.tsmiOptions.Name = "tsmiOptions";
            this.tsmiOptions.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiOptions.NormalImage = null;
            this.tsmiOptions.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiOptions.Size = new System.Drawing.Size(168, 34);
            this.tsmiOptions.Text = "Options";
            this.tsmiOptions.Click += new System.EventHandler(this.tsmiOptions_Click);
            // 
            // tsmiLang
            // 
            this.tsmiLang.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiLang.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiLang.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiLang.HoverImage = null;
            this.tsmiLang.Name = "tsmiLang";
            this.tsmiLang.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiLang.NormalImage = null;
            this.tsmiLang.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiLang.Size = new System.Drawing.Size(168, 34);
            this.tsmiLang.Text = "Lang";
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(165, 6);
            // 
            // tsmiFAQ
            // 
            this.tsmiFAQ.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiFAQ.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiFAQ.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiFAQ.HoverImage = null;
            this.tsmiFAQ.Name = "tsmiFAQ";
            this.tsmiFAQ.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiFAQ.NormalImage = null;
            this.tsmiFAQ.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiFAQ.Size = new System.Drawing.Size(168, 34);
            this.tsmiFAQ.Text = "FAQ";
            this.tsmiFAQ.Click += new System.EventHandler(this.tsmiFAQ_Click);
            // 
            // tsmiForum
            // 
            this.tsmiForum.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiForum.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiForum.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiForum.HoverImage = null;
            this.tsmiForum.Name = "tsmiForum";
            this.tsmiForum.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiForum.NormalImage = null;
            this.tsmiForum.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiForum.Size = new System.Drawing.Size(168, 34);
            this.tsmiForum.Text = "Forum";
            this.tsmiForum.Click += new System.EventHandler(this.tsmiForum_Click);
            // 
            // tsmiHelp
            // 
            this.tsmiHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiSupport,
            this.tsmiFeedback});
            this.tsmiHelp.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiHelp.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiHelp.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiHelp.HoverImage = null;
            this.tsmiHelp.Name = "tsmiHelp";
            this.tsmiHelp.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiHelp.NormalImage = null;
            this.tsmiHelp.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiHelp.Size = new System.Drawing.Size(168, 34);
            this.tsmiHelp.Text = "Help";
            // 
            // tsmiSupport
            // 
            this.tsmiSupport.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiSupport.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiSupport.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiSupport.HoverImage = null;
            this.tsmiSupport.Name = "tsmiSupport";
            this.tsmiSupport.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiSupport.NormalImage = null;
            this.tsmiSupport.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiSupport.Size = new System.Drawing.Size(155, 36);
            this.tsmiSupport.Text = "Support";
            this.tsmiSupport.Click += new System.EventHandler(this.tsmiSupport_Click);
            // 
            // tsmiFeedback
            // 
            this.tsmiFeedback.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiFeedback.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiFeedback.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiFeedback.HoverImage = null;
            this.tsmiFeedback.Name = "tsmiFeedback";
            this.tsmiFeedback.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiFeedback.NormalImage = null;
            this.tsmiFeedback.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiFeedback.Size = new System.Drawing.Size(155, 36);
            this.tsmiFeedback.Text = "Feedback";
            this.tsmiFeedback.Click += new System.EventHandler(this.tsmiFeedback_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(165, 6);
            // 
            // tsmiCheckUpdate
            // 
            this.tsmiCheckUpdate.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiCheckUpdate.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCheckUpdate.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiCheckUpdate.HoverImage = null;
            this.tsmiCheckUpdate.Name = "tsmiCheckUpdate";
            this.tsmiCheckUpdate.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCheckUpdate.NormalImage = null;
            this.tsmiCheckUpdate.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiCheckUpdate.Size = new System.Drawing.Size(168, 34);
            this.tsmiCheckUpdate.Text = "Check update";
            this.tsmiCheckUpdate.Click += new System.EventHandler(this.tsmiCheckUpdate_Click);
            // 
            // tsmiAbout
            // 
            this.tsmiAbout.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiAbout.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiAbout.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiAbout.HoverImage = null;
            this.tsmiAbout.Name = "tsmiAbout";
            this.tsmiAbout.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiAbout.NormalImage = null;
            this.tsmiAbout.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiAbout.Size = new System.Drawing.Size(168, 34);
            this.tsmiAbout.Text = "About";
            this.tsmiAbout.Click += new System.EventHandler(this.tsmiAbout_Click);
            // 
            // btnBuy
            // 
            this.btnBuy.BackColor = System.Drawing.Color.Transparent;
            this.btnBuy.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnBuy.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnBuy.HPadding = 4;
            this.btnBuy.ImageSize = new System.Drawing.Size(16, 16);
            this.btnBuy.Location = new System.Drawing.Point(906, 11);
            this.btnBuy.Margin = new System.Windows.Forms.Padding(5);
            this.btnBuy.Name = "btnBuy";
            this.btnBuy.Size = new System.Drawing.Size(188, 25);
            this.btnBuy.TabIndex = 3;
            this.btnBuy.TextStr = null;
            this.btnBuy.Click += new System.EventHandler(this.btnBuy_Click);
            // 
            // AudioRecorderForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(120F, 120F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CanResize = true;
            this.ClientSize = new System.Drawing.Size(1275, 835);
            this.Controls.Add(this.btnBuy);
            this.Controls.Add(this.pnlRight);
            this.Controls.Add(this.pnlLeft);
            this.Margin = new System.Windows.Forms.Padding(10);
            this.MaximumSize = new System.Drawing.Size(3750, 1992);
            this.MinimumSize = new System.Drawing.Size(1275, 785);
            this.Name = "AudioRecorderForm";
            this.Padding = new System.Windows.Forms.Padding(0, 56, 0, 0);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.pnlLeft.ResumeLayout(false);
            this.pnlRight.ResumeLayout(false);
            this.pnlPlayer.ResumeLayout(false);
            this.notifyIconMenu.ResumeLayout(false);
            this.mainMenuStrip.ResumeLayout(false);
            this.toolMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        #endregion
    }
}
