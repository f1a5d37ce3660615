/*
 * Builds the editor's help popup with three items: how to use, support and about. A click on any
 * of them is turned into an EditorMenuCode and raised through RaiseMenuItemClick. Instance hands
 * out one shared menu and drops it when the popup closes, so the next request builds a new one.
 * The constructor creates the controls, registers the items with the base menu, loads their icons,
 * and only then sets translated captions and sizes the menu.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class EditorHelpMenu : EditorMenuBase
    {
        private System.ComponentModel.IContainer components;
        private MainMenuItem mmiHowToUse;
        private MainMenuItem mmiSupport;
        private MainMenuItem mmiAbout;

        /// <summary>
        /// Guards instance so that Instance and OnClosed never see a half-updated value when called
        /// from different threads.
        /// </summary>
        private static object instMutex = new object();
        private static EditorHelpMenu instance = null;

        public static EditorHelpMenu Instance
        {
            get
            {
                lock (instMutex)
                {
                    // Created lazily on first request; later calls get the same form until
                    // OnClosed clears it.
                    if (instance == null)
                    {
                        instance = new EditorHelpMenu();
                    }

                    return instance;
                }
            }

        }

        private EditorHelpMenu()
        {
            InitializeComponent();

            RegisterControls();

            LoadVisualStyles();

            // Captions are set here and nowhere else, so each newly built menu shows the language
            // in use when it was created; UpdateSize then fits the menu to those captions.
            OnLanguageChanged();
        }

        protected override void OnClosed(System.EventArgs e)
        {
            base.OnClosed(e);

            lock (instMutex)
            {
                // Clearing the field makes the next Instance call build a fresh menu rather than
                // return a closed form.
                instance = null;
            }
        }

        private void mmiHowToUse_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.HELP_HOW_TO_USE);
        }

        private void mmiSupport_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.HELP_SUPPORT);
        }

        private void mmiAbout_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.HELP_ABOUT);
        }

        #region Controls

        private void RegisterControls()
        {
            MainMenuItem[] items = { mmiHowToUse, mmiSupport, mmiAbout };

            RegisterMenuItems(items);

            SetMenuItemImageSize(DpiProcessor.GetScaledSize(18, 18));
        }

        #endregion Controls

        #region VisualStyles

        private void LoadVisualStyles()
        {
            // Each item gets a normal icon and a hover icon from the shared resource table.
            this.mmiHowToUse.SetImages(ResMgr.Table.EditorHowToUseNormal, ResMgr.Table.EditorHowToUseHover);
            this.mmiSupport.SetImages(ResMgr.Table.SupportNormal, ResMgr.Table.SupportHover);
            this.mmiAbout.SetImages(ResMgr.Table.AboutNormal, ResMgr.Table.AboutHover);
        }

        #endregion VisualStyles

        #region Language

        private void OnLanguageChanged()
        {
            this.mmiHowToUse.CustomText = Lang.Get("UserGuide", false);
            this.mmiSupport.CustomText = Lang.Get("Support", false);
            this.mmiAbout.CustomText = Lang.Get("About", false);

            UpdateSize();
        }

        #endregion Language

        #region Designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mmiHowToUse = new MainMenuItem();
            this.mmiSupport = new MainMenuItem();
            this.mmiAbout = new MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiHowToUse
            // 
            this.mmiHowToUse.BackColor = Color.Transparent;
            this.mmiHowToUse.CustomText = "How to use";
            this.mmiHowToUse.Dock = DockStyle.Top;
            this.mmiHowToUse.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiHowToUse.HoverImage = null;
            this.mmiHowToUse.Location = new Point(0, 0);
            this.mmiHowToUse.Name = "mmiHowToUse";
            this.mmiHowToUse.NormalImage = null;
            this.mmiHowToUse.Size = new Size(284, 34);
            this.mmiHowToUse.TabIndex = 0;
            this.mmiHowToUse.Click += new EventHandler(this.mmiHowToUse_Click);
            // 
            // mmiSupport
            // 
            this.mmiSupport.BackColor = Color.Transparent;
            this.mmiSupport.CustomText = "Support";
            this.mmiSupport.Dock = DockStyle.Top;
            this.mmiSupport.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiSupport.HoverImage = null;
            this.mmiSupport.Location = new Point(0, 34);
            this.mmiSupport.Name = "mmiSupport";
            this.mmiSupport.NormalImage = null;
            this.mmiSupport.Size = new Size(284, 34);
            this.mmiSupport.TabIndex = 1;
            this.mmiSupport.Click += new EventHandler(this.mmiSupport_Click);
            // 
            // mmiAbout
            // 
            this.mmiAbout.BackColor = Color.Transparent;
            this.mmiAbout.CustomText = "About";
            this.mmiAbout.Dock = DockStyle.Top;
            this.mmiAbout.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiAbout.HoverImage = null;
            this.mmiAbout.Location = new Point(0, 68);
            this.mmiAbout.Name = "mmiAbout";
            this.mmiAbout.NormalImage = null;
            this.mmiAbout.Size = new Size(284, 34);
            this.mmiAbout.TabIndex = 2;
            this.mmiAbout.Click += new EventHandler(this.mmiAbout_Click);
            // 
            // EditorHelpMenu
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(284, 261);
            this.Controls.Add(this.mmiAbout);
            this.Controls.Add(this.mmiSupport);
            this.Controls.Add(this.mmiHowToUse);
            this.Name = "EditorHelpMenu";
            this.Text = "EditorHelpMenu";
            this.ResumeLayout(false);
        }

        #endregion Designer
    }
}
