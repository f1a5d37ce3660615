/*
 * Builds the drop-down menu of settings and help actions as a single, lazily created form. Its
 * items open settings, registration or the about box, start an update check, open the application
 * log, or start a support feedback request. Construction follows a fixed sequence: lay out the
 * controls, register the items and both separators with the MenuBaseForm base, load icons and
 * separator colors, then set localized texts. The texts are set again whenever LanguageProcessor
 * raises LanguageChanged. The feedback path gathers the application's own log and the log files of
 * its audio modules before starting the request. Failures while opening or attaching logs go to a
 * log4net logger and are not shown to the user.
 */
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;
using log4net;
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Forms
{
    public class MainToolsMenu : MenuBaseForm
    {
        #region Singleton

        /// <summary>
        /// Guards the lazy creation below, so concurrent readers of Instance still get a single
        /// menu.
        /// </summary>
        private static object instMutex = new object();
        private static MainToolsMenu instance = null;
        /// <summary>
        /// Returns the one menu form, created on first access. The private constructor leaves this
        /// as the only way to obtain it.
        /// </summary>
        public static MainToolsMenu Instance
        {
            get
            {
                lock (instMutex)
                {
                    if (instance == null)
                    {
                        instance = new MainToolsMenu();
                    }
                    return instance;
                }
            }
        }

        #endregion

        #region Form implementation

        /// <summary>
        /// Logger named after this type, used only to record failures while opening or attaching
        /// log files.
        /// </summary>
        private log4net.ILog log = LogManager.GetLogger(typeof(MainToolsMenu));
        private System.ComponentModel.IContainer components;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiOptions;
        private Zenvitor.AudioRecorder.Controls.MainMenuSeperator seperator1;
        private Zenvitor.AudioRecorder.Controls.MainMenuSeperator seperator2;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiAbout;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiViewLog;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiCheckUpdate;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiRegister;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiSupport;

        /// <summary>
        /// InitializeComponent must run first because the next three calls use the fields it
        /// creates. Calling OnLanguageChanged here localizes the texts before the first display.
        /// </summary>
        private MainToolsMenu()
        {
            InitializeComponent();

            RegisterControls();
            LoadVisualStyle();
            OnLanguageChanged();

            LanguageProcessor.LanguageChanged += new LanguageProcessor.LangChangedEventHanler(OnLanguageChanged);
        }

        private void mmiOptions_Click(object sender, EventArgs e)
        {
            // Opens the settings window on its General tab.
            OptionsForm.ShowForm(AudioRecorderForm.Instance, OptionsForm.ShowTab.General);
        }

        private void mmiSupport_Click(object sender, EventArgs e)
        {
            ShowFeedback();
        }

        private void mmiRegister_Click(object sender, EventArgs e)
        {
            RegisterForm.ShowForm(AudioRecorderForm.Instance);
        }

        private void mmiCheckUpdate_Click(object sender, EventArgs e)
        {
            AudioRecorderForm.Instance.CheckUpdate(true);
        }

        private void mmiViewLog_Click(object sender, EventArgs e)
        {
            try
            {
                // The path is the per-user application data folder plus log\AudioRecorder.log. If
                // the file does not exist, the click does nothing and nothing is logged.
                string logFile = Program.LogFile;
                if (File.Exists(logFile))
                {
                    FileManager.OpenUrl(logFile);
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged, so a failure to open the file leaves the menu with no
                // visible response.
                log.ErrorFormat("Failed to open log file, {0}.", ex.Message);
            }
        }

        private void mmiAbout_Click(object sender, EventArgs e)
        {
            AboutForm.ShowForm(AudioRecorderForm.Instance);
        }

        #endregion

        /// <summary>
        /// Creates a feedback request describing this application, prefills the contact with the
        /// registered email, attaches the log files and then starts the request.
        /// </summary>
        internal void ShowFeedback()
        {
            Feedback f = new Feedback(App.ReportName, App.Version, AppConfig.AppLanguage, AppConfig.AppType, 
                                                                                                        true);
            f.Contact = RegisterMgr.GetRegisteredEmail();

            f.ParentWindow = AudioRecorderForm.Instance;
            f.UrlSupport = Url.Support;
            f.Topmost = true;
            f.UrlForum = Url.Forum;
            f.FeedbackType = enumFeedbackType.OnlineAccess;
            f.LogoIcon = ResMgr.Table.FeedbackIcon;

            //add log
            try
            {
                // All attachments share one try block. If, for example, the third AddLogFile
                // throws, the eight calls after it are skipped and the error is logged, but the
                // request still starts with the logs already added.
                string logFile = Program.LogFile;
                f.AddLogFile(logFile);
                f.AddLogFile(Zenvitor.AudioConverter.Config.LogFile);
                f.AddLogFile(Zenvitor.AudioEditor.Config.LogFile);
                f.AddLogFile(Zenvitor.AudioIdentify.Config.LogFile);
                f.AddLogFile(Zenvitor.AudioLibrary.Config.LogFile);
                f.AddLogFile(Zenvitor.AudioPlayer.Config.LogFile);
                f.AddLogFile(Zenvitor.iTunes.Config.LogFile);
                f.AddLogFile(Zenvitor.MusicDownloader.Config.LogFile);
                f.AddLogFile(Zenvitor.Radio.Config.LogFile);
                f.AddLogFile(Zenvitor.RecordAudio.Config.LogFile);
                f.AddLogFile(Zenvitor.SearchMusic.Config.LogFile);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error in feedback adding log, {0}.", ex.Message);
            }

            // Reached whether or not attaching the logs failed.
            f.StartFeedback(true);
        }        

        #region Override Protected Methods

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Private Methods

        private void RegisterControls()
        {
            MainMenuItem[] items = { mmiOptions, mmiSupport, mmiRegister, mmiCheckUpdate, mmiViewLog, mmiAbout };
            RegisterMenuItems(items);

            // Scales the 18 by 18 pixel icon design size for the current display, replacing the
            // fixed size the designer sets.
            SetMenuItemImageSize(DpiProcessor.GetScaledSize(18, 18));

            MainMenuSeperator[] seperators = { seperator1, seperator2 };
            // Both separators are registered together once the items are in place.
            RegisterSeperators(seperators);
        }

        private void LoadVisualStyle()
        {
            // Recolors both separators from the resource table, replacing the two different colors
            // the designer gave them.
            seperator1.BackColor = seperator2.BackColor = ResMgr.Table.ContentSeperatorColor;

            this.mmiOptions.SetImages(ResMgr.Table.OptionNormal, ResMgr.Table.OptionHover);
            this.mmiSupport.SetImages(ResMgr.Table.SupportNormal, ResMgr.Table.SupportHover);
            this.mmiRegister.SetImages(ResMgr.Table.RegisterNormal, ResMgr.Table.RegisterHover);
            this.mmiCheckUpdate.SetImages(ResMgr.Table.CheckUpdateNormal, ResMgr.Table.CheckUpdateHover);
            this.mmiViewLog.SetImages(ResMgr.Table.ViewLogsNormal, ResMgr.Table.ViewLogsHover);
            this.mmiAbout.SetImages(ResMgr.Table.AboutNormal, ResMgr.Table.AboutHover);
        }

        private void OnLanguageChanged()
        {
            // Only Settings gets a trailing "..."; the other texts are used exactly as Lang.Get
            // returns them.
            mmiOptions.CustomText = Lang.Get("Settings") + "...";
            mmiSupport.CustomText = Lang.Get("Support");
            mmiRegister.CustomText = Lang.Get("Register");
            mmiCheckUpdate.CustomText = Lang.Get("CheckforUpdates");
            mmiViewLog.CustomText = Lang.Get("ViewLogs");
            mmiAbout.CustomText = Lang.Get("About");
            
            // Runs after all texts are set, so sizing works on the final localized strings.
            UpdateSize();
        }        

        #endregion

        /// <summary>
        /// Controls are added in reverse order because, with Dock Top, the last-added control docks
        /// at the top. Per the Location values, this gives Options at 0, a separator at 34, Support
        /// at 35, Register at 69, Check for update at 103, View logs at 137, the second separator
        /// at 171 and About at 172.
        /// </summary>
        private void InitializeComponent()
        {
            this.mmiOptions = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.seperator1 = new Zenvitor.AudioRecorder.Controls.MainMenuSeperator();
            this.seperator2 = new Zenvitor.AudioRecorder.Controls.MainMenuSeperator();
            this.mmiAbout = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiViewLog = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiCheckUpdate = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiRegister = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiSupport = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiOptions
            // 
            this.mmiOptions.BackColor = System.Drawing.Color.White;
            this.mmiOptions.ChildMenu = null;
            this.mmiOptions.CustomText = "Options";
            this.mmiOptions.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiOptions.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiOptions.HoverImage = null;
            this.mmiOptions.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiOptions.Location = new System.Drawing.Point(0, 0);
            this.mmiOptions.Name = "mmiOptions";
            this.mmiOptions.NormalImage = null;
            this.mmiOptions.OwnerMenu = null;
            this.mmiOptions.Size = new System.Drawing.Size(284, 34);
            this.mmiOptions.TabIndex = 4;
            this.mmiOptions.Click += new System.EventHandler(this.mmiOptions_Click);
            // 
            // seperator1
            // 
            this.seperator1.BackColor = System.Drawing.SystemColors.Control;
            this.seperator1.Dock = System.Windows.Forms.DockStyle.Top;
            this.seperator1.Location = new System.Drawing.Point(0, 34);
            this.seperator1.Name = "seperator1";
            this.seperator1.Size = new System.Drawing.Size(284, 1);
            this.seperator1.TabIndex = 5;
            // 
            // seperator2
            // 
            this.seperator2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.seperator2.Dock = System.Windows.Forms.DockStyle.Top;
            this.seperator2.Location = new System.Drawing.Point(0, 171);
            this.seperator2.Name = "seperator2";
            this.seperator2.Size = new System.Drawing.Size(284, 1);
            this.seperator2.TabIndex = 9;
            // 
            // mmiAbout
            // 
            this.mmiAbout.BackColor = System.Drawing.Color.White;
            this.mmiAbout.ChildMenu = null;
            this.mmiAbout.CustomText = "About";
            this.mmiAbout.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiAbout.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiAbout.HoverImage = null;
            this.mmiAbout.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiAbout.Location = new System.Drawing.Point(0, 172);
            this.mmiAbout.Name = "mmiAbout";
            this.mmiAbout.NormalImage = null;
            this.mmiAbout.OwnerMenu = null;
            this.mmiAbout.Size = new System.Drawing.Size(284, 34);
            this.mmiAbout.TabIndex = 14;
            this.mmiAbout.Click += new System.EventHandler(this.mmiAbout_Click);
            // 
            // mmiViewLog
            // 
            this.mmiViewLog.BackColor = System.Drawing.Color.White;
            this.mmiViewLog.ChildMenu = null;
            this.mmiViewLog.CustomText = "View logs";
            this.mmiViewLog.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiViewLog.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiViewLog.HoverImage = null;
            this.mmiViewLog.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiViewLog.Location = new System.Drawing.Point(0, 137);
            this.mmiViewLog.Name = "mmiViewLog";
            this.mmiViewLog.NormalImage = null;
            this.mmiViewLog.OwnerMenu = null;
            this.mmiViewLog.Size = new System.Drawing.Size(284, 34);
            this.mmiViewLog.TabIndex = 13;
            this.mmiViewLog.Click += new System.EventHandler(this.mmiViewLog_Click);
            // 
            // mmiCheckUpdate
            // 
            this.mmiCheckUpdate.BackColor = System.Drawing.Color.White;
            this.mmiCheckUpdate.ChildMenu = null;
            this.mmiCheckUpdate.CustomText = "Check for update";
            this.mmiCheckUpdate.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiCheckUpdate.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiCheckUpdate.HoverImage = null;
            this.mmiCheckUpdate.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiCheckUpdate.Location = new System.Drawing.Point(0, 103);
            this.mmiCheckUpdate.Name = "mmiCheckUpdate";
            this.mmiCheckUpdate.NormalImage = null;
            this.mmiCheckUpdate.OwnerMenu = null;
            this.mmiCheckUpdate.Size = new System.Drawing.Size(284, 34);
            this.mmiCheckUpdate.TabIndex = 12;
            this.mmiCheckUpdate.Click += new System.EventHandler(this.mmiCheckUpdate_Click);
            // 
            // mmiRegister
            // 
            this.mmiRegister.BackColor = System.Drawing.Color.White;
            this.mmiRegister.ChildMenu = null;
            this.mmiRegister.CustomText = "Register";
            this.mmiRegister.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiRegister.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiRegister.HoverImage = null;
            this.mmiRegister.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiRegister.Location = new System.Drawing.Point(0, 69);
            this.mmiRegister.Name = "mmiRegister";
            this.mmiRegister.NormalImage = null;
            this.mmiRegister.OwnerMenu = null;
            this.mmiRegister.Size = new System.Drawing.Size(284, 34);
            this.mmiRegister.TabIndex = 11;
            this.mmiRegister.Click += new System.EventHandler(this.mmiRegister_Click);
            // 
            // mmiSupport
            // 
            this.mmiSupport.BackColor = System.Drawing.Color.White;
            this.mmiSupport.ChildMenu = null;
            this.mmiSupport.CustomText = "Support";
            this.mmiSupport.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiSupport.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiSupport.HoverImage = null;
            this.mmiSupport.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiSupport.Location = new System.Drawing.Point(0, 35);
            this.mmiSupport.Name = "mmiSupport";
            this.mmiSupport.NormalImage = null;
            this.mmiSupport.OwnerMenu = null;
            this.mmiSupport.Size = new System.Drawing.Size(284, 34);
            this.mmiSupport.TabIndex = 10;
            this.mmiSupport.Click += new System.EventHandler(this.mmiSupport_Click);
            // 
            // MainToolsMenu
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(284, 261);
            this.Controls.Add(this.mmiAbout);
            this.Controls.Add(this.seperator2);
            this.Controls.Add(this.mmiViewLog);
            this.Controls.Add(this.mmiCheckUpdate);
            this.Controls.Add(this.mmiRegister);
            this.Controls.Add(this.mmiSupport);
            this.Controls.Add(this.seperator1);
            this.Controls.Add(this.mmiOptions);
            this.DoubleBuffered = true;
            this.Name = "MainToolsMenu";
            this.Text = "aaa";
            this.ResumeLayout(false);
        }

    }
}
