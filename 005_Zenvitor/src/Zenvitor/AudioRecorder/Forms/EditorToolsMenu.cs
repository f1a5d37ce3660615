/*
 * Builds the editor's tools popup: insert silence, then a separator, then append, insert, mix and
 * overwrite with a sound file. Each item's click is raised as its EditorMenuCode through
 * RaiseMenuItemClick. The editor turns items on or off one at a time through EnableItem, or all at
 * once through Reset. The constructor creates the controls, registers the items and the separator
 * with the base menu, loads icons, and finally sets translated captions and resizes. Every
 * constructor call makes a new, independent menu.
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
    public class EditorToolsMenu : EditorMenuBase
    {
        private System.ComponentModel.IContainer components;
        private MainMenuItem mmiInsertSilence;
        private MainMenuSeperator seperator1;
        private MainMenuItem mmiAppendFile;
        private MainMenuItem mmiInsertFile;
        private MainMenuItem mmiMixFile;
        private MainMenuItem mmiOverwirteFile;

        public EditorToolsMenu()
        {
            this.InitializeComponent();

            RegisterControls();

            LoadVisualStyles();

            OnLanguageChanged();
        }

        /// <summary>
        /// Codes not listed here match no case and change nothing.
        /// </summary>
        public override void EnableItem(EditorMenuCode emCode, bool enabled)
        {
            switch (emCode)
            {
                case EditorMenuCode.TOOL_INSERT_SILENCE:
                    this.mmiInsertSilence.Enabled = enabled;
                    break;

                case EditorMenuCode.TOOL_APPEND_SOUND_FILE:
                    this.mmiAppendFile.Enabled = enabled;
                    break;

                case EditorMenuCode.TOOL_INSERT_SOUND_FILE:
                    this.mmiInsertFile.Enabled = enabled;
                    break;

                case EditorMenuCode.TOOL_MIX_SOUND_FILE:
                    this.mmiMixFile.Enabled = enabled;
                    break;

                case EditorMenuCode.TOOL_OVERWRITE_WITH_SOUND_FILE:
                    this.mmiOverwirteFile.Enabled = enabled;
                    break;
            }
        }

        public override void Reset()
        {
            base.Reset();

            // base.Reset runs first, and then all five items are left disabled; EnableItem has to
            // be called again before any of them can be picked.
            this.mmiInsertSilence.Enabled = this.mmiAppendFile.Enabled = this.mmiInsertFile.Enabled =
                this.mmiMixFile.Enabled = this.mmiOverwirteFile.Enabled = false;
        }

        private void mmiInsertSilence_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.TOOL_INSERT_SILENCE);
        }

        private void mmiAppendFile_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.TOOL_APPEND_SOUND_FILE);
        }

        private void mmiInsertFile_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.TOOL_INSERT_SOUND_FILE);
        }

        private void mmiMixFile_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.TOOL_MIX_SOUND_FILE);
        }

        private void mmiOverwirteFile_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.TOOL_OVERWRITE_WITH_SOUND_FILE);
        }

        #region Controls

        private void RegisterControls()
        {
            // The separator is not part of this array; it is registered separately below.
            MainMenuItem[] items = { mmiInsertSilence, mmiAppendFile, mmiInsertFile,
                                                        mmiMixFile, mmiOverwirteFile };

            RegisterMenuItems(items);

            SetMenuItemImageSize(DpiProcessor.GetScaledSize(18, 18));

            RegisterSeperator(this.seperator1);
        }

        #endregion Controls

        #region VisualStyles

        /// <summary>
        /// Insert silence uses the SelHover resource as its hover icon, while the other four items
        /// use their Hover resources.
        /// </summary>
        private void LoadVisualStyles()
        {
            this.mmiInsertSilence.SetImages(ResMgr.Table.EditorInsertSilenceNormal, ResMgr.Table.EditorInsertSilenceSelHover);
            this.mmiAppendFile.SetImages(ResMgr.Table.EditorAppendSoundNormal, ResMgr.Table.EditorAppendSoundHover);
            this.mmiInsertFile.SetImages(ResMgr.Table.EditorInsertSoundNormal, ResMgr.Table.EditorInsertSoundHover);
            this.mmiMixFile.SetImages(ResMgr.Table.EditorMixSoundNormal, ResMgr.Table.EditorMixSoundHover);
            this.mmiOverwirteFile.SetImages(ResMgr.Table.EditorOverwriteSoundNormal, ResMgr.Table.EditorOverwriteSoundHover);
        }

        #endregion VisualStyles

        #region Language

        private void OnLanguageChanged()
        {
            // These captions replace the designer's English defaults; UpdateSize runs only after
            // all five are set, so the menu is measured against the translated text.
            this.mmiInsertSilence.CustomText = Lang.Get("EditormenuInsertSilence", false);
            this.mmiAppendFile.CustomText = Lang.Get("EditormenuAppendSound", false);
            this.mmiInsertFile.CustomText = Lang.Get("EditormenuInsertSound", false);
            this.mmiMixFile.CustomText = Lang.Get("EditormenuMixSound", false);
            this.mmiOverwirteFile.CustomText = Lang.Get("EditormenuOverwrite", false);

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

        /// <summary>
        /// Items are docked to the top and are 34 pixels high, with a 1 pixel separator between the
        /// first and second, which gives tops of 0, 34, 35, 69, 103 and 137. Windows Forms docks
        /// the control added last first, placing it at the top, so the Add calls run from the
        /// overwrite item back up to insert silence.
        /// </summary>
        private void InitializeComponent()
        {
            this.mmiInsertSilence = new MainMenuItem();
            this.seperator1 = new MainMenuSeperator();
            this.mmiAppendFile = new MainMenuItem();
            this.mmiInsertFile = new MainMenuItem();
            this.mmiMixFile = new MainMenuItem();
            this.mmiOverwirteFile = new MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiInsertSilence
            // 
            this.mmiInsertSilence.BackColor = Color.Transparent;
            this.mmiInsertSilence.CustomText = "Insert silence";
            this.mmiInsertSilence.Dock = DockStyle.Top;
            this.mmiInsertSilence.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiInsertSilence.HoverImage = null;
            this.mmiInsertSilence.Location = new Point(0, 0);
            this.mmiInsertSilence.Name = "mmiInsertSilence";
            this.mmiInsertSilence.NormalImage = null;
            this.mmiInsertSilence.Size = new Size(284, 34);
            this.mmiInsertSilence.TabIndex = 0;
            this.mmiInsertSilence.Click += new EventHandler(this.mmiInsertSilence_Click);
            // 
            // seperator1
            // 
            this.seperator1.BackColor = Color.FromArgb(238, 238, 238);
            this.seperator1.Dock = DockStyle.Top;
            this.seperator1.Location = new Point(0, 34);
            this.seperator1.Name = "seperator1";
            this.seperator1.Size = new Size(284, 1);
            this.seperator1.TabIndex = 1;
            // 
            // mmiAppendFile
            // 
            this.mmiAppendFile.BackColor = Color.Transparent;
            this.mmiAppendFile.CustomText = "Append sound file";
            this.mmiAppendFile.Dock = DockStyle.Top;
            this.mmiAppendFile.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiAppendFile.HoverImage = null;
            this.mmiAppendFile.Location = new Point(0, 35);
            this.mmiAppendFile.Name = "mmiAppendFile";
            this.mmiAppendFile.NormalImage = null;
            this.mmiAppendFile.Size = new Size(284, 34);
            this.mmiAppendFile.TabIndex = 2;
            this.mmiAppendFile.Click += new EventHandler(this.mmiAppendFile_Click);
            // 
            // mmiInsertFile
            // 
            this.mmiInsertFile.BackColor = Color.Transparent;
            this.mmiInsertFile.CustomText = "Insert sound file";
            this.mmiInsertFile.Dock = DockStyle.Top;
            this.mmiInsertFile.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiInsertFile.HoverImage = null;
            this.mmiInsertFile.Location = new Point(0, 69);
            this.mmiInsertFile.Name = "mmiInsertFile";
            this.mmiInsertFile.NormalImage = null;
            this.mmiInsertFile.Size = new Size(284, 34);
            this.mmiInsertFile.TabIndex = 3;
            this.mmiInsertFile.Click += new EventHandler(this.mmiInsertFile_Click);
            // 
            // mmiMixFile
            // 
            this.mmiMixFile.BackColor = Color.Transparent;
            this.mmiMixFile.CustomText = "Mix sound file";
            this.mmiMixFile.Dock = DockStyle.Top;
            this.mmiMixFile.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiMixFile.HoverImage = null;
            this.mmiMixFile.Location = new Point(0, 103);
            this.mmiMixFile.Name = "mmiMixFile";
            this.mmiMixFile.NormalImage = null;
            this.mmiMixFile.Size = new Size(284, 34);
            this.mmiMixFile.TabIndex = 4;
            this.mmiMixFile.Click += new EventHandler(this.mmiMixFile_Click);
            // 
            // mmiOverwirteFile
            // 
            this.mmiOverwirteFile.BackColor = Color.Transparent;
            this.mmiOverwirteFile.CustomText = "Overwrite with sound file";
            this.mmiOverwirteFile.Dock = DockStyle.Top;
            this.mmiOverwirteFile.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiOverwirteFile.HoverImage = null;
            this.mmiOverwirteFile.Location = new Point(0, 137);
            this.mmiOverwirteFile.Name = "mmiOverwirteFile";
            this.mmiOverwirteFile.NormalImage = null;
            this.mmiOverwirteFile.Size = new Size(284, 34);
            this.mmiOverwirteFile.TabIndex = 5;
            this.mmiOverwirteFile.Click += new EventHandler(this.mmiOverwirteFile_Click);
            // 
            // EditorToolsMenu
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(284, 308);
            this.Controls.Add(this.mmiOverwirteFile);
            this.Controls.Add(this.mmiMixFile);
            this.Controls.Add(this.mmiInsertFile);
            this.Controls.Add(this.mmiAppendFile);
            this.Controls.Add(this.seperator1);
            this.Controls.Add(this.mmiInsertSilence);
            this.Name = "EditorToolsMenu";
            this.Text = "EditorToolsMenu";
            this.ResumeLayout(false);
        }

        #endregion Designer
    }
}
