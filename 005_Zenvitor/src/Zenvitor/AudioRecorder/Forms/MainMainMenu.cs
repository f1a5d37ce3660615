/*
 * Builds the drop-down menu of audio tools as a single, lazily created form. Clicking an item
 * opens that tool in a window owned by the main recorder window. The constructor first lays out
 * the items. It then hands them and the separator to the MenuBaseForm base, loads normal and hover
 * icons, and sets localized texts. The text step runs again whenever LanguageProcessor raises
 * LanguageChanged. Most tools are modal dialogs that are disposed when closed. The video-to-audio
 * tool also switches the main window to its download content when it ends with OK.
 */
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Forms
{
    public class MainMainMenu : MenuBaseForm
    {
        #region Singleton

        /// <summary>
        /// Guards the lazy creation below, so two threads reading Instance at the same moment
        /// cannot each build a menu.
        /// </summary>
        private static object instMutex = new object();
        private static MainMainMenu instance = null;
        /// <summary>
        /// Returns the one menu form and creates it on first access. The constructor is private, so
        /// this is the only way to get one, and every later call returns the same object.
        /// </summary>
        public static MainMainMenu Instance
        {
            get
            {
                lock (instMutex)
                {
                    if (instance == null)
                    {
                        instance = new MainMainMenu();
                    }
                    return instance;
                }
            }
        }

        #endregion

        #region Form implementation

        private System.ComponentModel.IContainer components;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiTask;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiVideoToMP3;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiItunes;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiEditor;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiConverter;
        private Zenvitor.AudioRecorder.Controls.MainMenuSeperator seperator1;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiID3Editor;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiID3Identifier;

        /// <summary>
        /// The order matters: InitializeComponent creates the item fields that the next three calls
        /// use. OnLanguageChanged runs once here so the texts are localized before the first
        /// display, not only after a language switch.
        /// </summary>
        private MainMainMenu()
        {
            InitializeComponent();

            RegisterControls();
            LoadVisualStyle();
            OnLanguageChanged();

            // The static event keeps a reference to this form, so its texts follow every later
            // language change.
            LanguageProcessor.LanguageChanged += new LanguageProcessor.LangChangedEventHanler(OnLanguageChanged);
        }

        private void mmiConverter_Click(object sender, EventArgs e)
        {
            // The using block disposes the dialog once ShowDialog returns, so each click builds a
            // new converter.
            using (ConvertorForm converter = new ConvertorForm())
            {
                converter.ShowDialog(AudioRecorderForm.Instance);
            }
        }

        private void mmiEditor_Click(object sender, EventArgs e)
        {
            using (AudioEditorForm editor = new AudioEditorForm())
            {
                editor.ShowDialog(AudioRecorderForm.Instance);
            }
        }

        private void mmiItunes_Click(object sender, EventArgs e)
        {
            iTunesForm.ShowForm(AudioRecorderForm.Instance, null);
        }

        private void mmiVideoToMP3_Click(object sender, EventArgs e)
        {
            using (VideoToMP3Form dialog = new VideoToMP3Form())
            {
                // Only an OK result switches the main window to the Download content; cancelling
                // or closing leaves the current view as it was.
                if (dialog.ShowDialog(AudioRecorderForm.Instance) == DialogResult.OK)
                {
                    AudioRecorderForm.ShowContent(AudioRecorder.Controls.ContentType.Download, 0);
                }
            }
        }

        private void mmiID3Identifier_Click(object sender, EventArgs e)
        {
            using (ID3IdentifierForm identifier = new ID3IdentifierForm())
            {
                identifier.ShowDialog(AudioRecorderForm.Instance);
            }
        }

        private void mmiID3Editor_Click(object sender, EventArgs e)
        {
            using (ID3EditForm editor = new ID3EditForm())
            {
                editor.ShowDialog(AudioRecorderForm.Instance);
            }
        }

        private void mmiTask_Click(object sender, EventArgs e)
        {
            ScheduleForm.ShowForm(AudioRecorderForm.Instance);
        }

        #endregion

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
            MainMenuItem[] items = { mmiConverter, mmiEditor, mmiItunes, mmiVideoToMP3, 
                                       mmiID3Editor, mmiID3Identifier, mmiTask};
            RegisterMenuItems(items);
            
            // Starts from the 18 by 18 pixel design size and lets DpiProcessor scale it for the
            // current display, replacing the fixed size the designer sets on each item.
            SetMenuItemImageSize(DpiProcessor.GetScaledSize(18, 18));
            
            RegisterSeperator(this.seperator1);
        }

        private void LoadVisualStyle()
        {
            // Each item takes a normal and a hover image from the resource table. The designer
            // leaves both null, so items have no icon until this runs.
            mmiConverter.SetImages(ResMgr.Table.AudioConvertorNormal, ResMgr.Table.AudioConvertorHover);
            mmiEditor.SetImages(ResMgr.Table.AudioEditorNormal, ResMgr.Table.AudioEditorHover);
            mmiItunes.SetImages(ResMgr.Table.ToiTunesNormal, ResMgr.Table.ToiTunesHover);
            mmiVideoToMP3.SetImages(ResMgr.Table.VideoToMP3Normal, ResMgr.Table.VideoToMP3Hover);
            mmiID3Editor.SetImages(ResMgr.Table.MenuID3EditorNormal, ResMgr.Table.MenuID3EditorHover);
            mmiID3Identifier.SetImages(ResMgr.Table.MenuID3IdentifyNormal, ResMgr.Table.MenuID3IdentifyHover);
            mmiTask.SetImages(ResMgr.Table.TaskNormal, ResMgr.Table.TaskHover);
        }

        private void OnLanguageChanged()
        {
            // Every item here gets a trailing "..." because each one opens a further window.
            mmiConverter.CustomText = Lang.Get("AudioConverter") + "...";
            mmiEditor.CustomText = Lang.Get("EditorTitle") + "...";
            mmiItunes.CustomText = Lang.Get("iTunesTitle") + "...";
            mmiVideoToMP3.CustomText = Lang.Get("video2mp3Title") + "...";
            mmiID3Identifier.CustomText = Lang.Get("ID3TagsTagsIdentify") + "...";
            mmiID3Editor.CustomText = Lang.Get("ID3") + "...";
            mmiTask.CustomText = Lang.Get("ScheduleTaskTitle") + "...";
            
            // Runs after all texts are set, so sizing works on the final localized strings.
            UpdateSize();
        }

        #endregion

        /// <summary>
        /// Controls are added in reverse order because, with Dock Top, the last-added control docks
        /// at the top. Per the Location values, this gives Converter at 0, Editor at 34, iTunes at
        /// 68, video at 102, identifier at 136, ID3 editor at 170, the 1-pixel separator at 204 and
        /// the scheduler at 205.
        /// </summary>
        private void InitializeComponent()
        {
            this.mmiTask = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiVideoToMP3 = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiItunes = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiEditor = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiConverter = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.seperator1 = new Zenvitor.AudioRecorder.Controls.MainMenuSeperator();
            this.mmiID3Editor = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiID3Identifier = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiTask
            // 
            this.mmiTask.BackColor = System.Drawing.Color.White;
            this.mmiTask.ChildMenu = null;
            this.mmiTask.CustomText = "Scheduler task";
            this.mmiTask.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiTask.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiTask.HoverImage = null;
            this.mmiTask.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiTask.Location = new System.Drawing.Point(0, 205);
            this.mmiTask.Name = "mmiTask";
            this.mmiTask.NormalImage = null;
            this.mmiTask.OwnerMenu = null;
            this.mmiTask.Size = new System.Drawing.Size(284, 34);
            this.mmiTask.TabIndex = 12;
            this.mmiTask.Click += new System.EventHandler(this.mmiTask_Click);
            // 
            // mmiVideoToMP3
            // 
            this.mmiVideoToMP3.BackColor = System.Drawing.Color.White;
            this.mmiVideoToMP3.ChildMenu = null;
            this.mmiVideoToMP3.CustomText = "Video to MP3";
            this.mmiVideoToMP3.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiVideoToMP3.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiVideoToMP3.HoverImage = null;
            this.mmiVideoToMP3.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiVideoToMP3.Location = new System.Drawing.Point(0, 102);
            this.mmiVideoToMP3.Name = "mmiVideoToMP3";
            this.mmiVideoToMP3.NormalImage = null;
            this.mmiVideoToMP3.OwnerMenu = null;
            this.mmiVideoToMP3.Size = new System.Drawing.Size(284, 34);
            this.mmiVideoToMP3.TabIndex = 13;
            this.mmiVideoToMP3.Click += new System.EventHandler(this.mmiVideoToMP3_Click);
            // 
            // mmiItunes
            // 
            this.mmiItunes.BackColor = System.Drawing.Color.White;
            this.mmiItunes.ChildMenu = null;
            this.mmiItunes.CustomText = "Transfer music to iTunes";
            this.mmiItunes.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiItunes.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiItunes.HoverImage = null;
            this.mmiItunes.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiItunes.Location = new System.Drawing.Point(0, 68);
            this.mmiItunes.Name = "mmiItunes";
            this.mmiItunes.NormalImage = null;
            this.mmiItunes.OwnerMenu = null;
            this.mmiItunes.Size = new System.Drawing.Size(284, 34);
            this.mmiItunes.TabIndex = 11;
            this.mmiItunes.Click += new System.EventHandler(this.mmiItunes_Click);
            // 
            // mmiEditor
            // 
            this.mmiEditor.BackColor = System.Drawing.Color.White;
            this.mmiEditor.ChildMenu = null;
            this.mmiEditor.CustomText = "AudioEditor";
            this.mmiEditor.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiEditor.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiEditor.HoverImage = null;
            this.mmiEditor.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiEditor.Location = new System.Drawing.Point(0, 34);
            this.mmiEditor.Name = "mmiEditor";
            this.mmiEditor.NormalImage = null;
            this.mmiEditor.OwnerMenu = null;
            this.mmiEditor.Size = new System.Drawing.Size(284, 34);
            this.mmiEditor.TabIndex = 10;
            this.mmiEditor.Click += new System.EventHandler(this.mmiEditor_Click);
            // 
            // mmiConverter
            // 
            this.mmiConverter.BackColor = System.Drawing.Color.White;
            this.mmiConverter.ChildMenu = null;
            this.mmiConverter.CustomText = "Audio converter";
            this.mmiConverter.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiConverter.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiConverter.HoverImage = null;
            this.mmiConverter.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiConverter.Location = new System.Drawing.Point(0, 0);
            this.mmiConverter.Name = "mmiConverter";
            this.mmiConverter.NormalImage = null;
            this.mmiConverter.OwnerMenu = null;
            this.mmiConverter.Size = new System.Drawing.Size(284, 34);
            this.mmiConverter.TabIndex = 9;
            this.mmiConverter.Click += new System.EventHandler(this.mmiConverter_Click);
            // 
            // seperator1
            // 
            this.seperator1.BackColor = System.Drawing.SystemColors.Control;
            this.seperator1.Dock = System.Windows.Forms.DockStyle.Top;
            this.seperator1.Location = new System.Drawing.Point(0, 204);
            this.seperator1.Name = "seperator1";
            this.seperator1.Size = new System.Drawing.Size(284, 1);
            this.seperator1.TabIndex = 14;
            // 
            // mmiID3Editor
            // 
            this.mmiID3Editor.BackColor = System.Drawing.Color.White;
            this.mmiID3Editor.ChildMenu = null;
            this.mmiID3Editor.CustomText = "ID3 Tag Editor";
            this.mmiID3Editor.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiID3Editor.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiID3Editor.HoverImage = null;
            this.mmiID3Editor.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiID3Editor.Location = new System.Drawing.Point(0, 170);
            this.mmiID3Editor.Name = "mmiID3Editor";
            this.mmiID3Editor.NormalImage = null;
            this.mmiID3Editor.OwnerMenu = null;
            this.mmiID3Editor.Size = new System.Drawing.Size(284, 34);
            this.mmiID3Editor.TabIndex = 15;
            this.mmiID3Editor.Click += new System.EventHandler(this.mmiID3Editor_Click);
            // 
            // mmiID3Identifier
            // 
            this.mmiID3Identifier.BackColor = System.Drawing.Color.White;
            this.mmiID3Identifier.ChildMenu = null;
            this.mmiID3Identifier.CustomText = "ID3 Tags Identifier";
            this.mmiID3Identifier.Dock = System.Windows.Forms.DockStyle.Top;
            this.mmiID3Identifier.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.mmiID3Identifier.HoverImage = null;
            this.mmiID3Identifier.ImageSize = new System.Drawing.Size(18, 18);
            this.mmiID3Identifier.Location = new System.Drawing.Point(0, 136);
            this.mmiID3Identifier.Name = "mmiID3Identifier";
            this.mmiID3Identifier.NormalImage = null;
            this.mmiID3Identifier.OwnerMenu = null;
            this.mmiID3Identifier.Size = new System.Drawing.Size(284, 34);
            this.mmiID3Identifier.TabIndex = 16;
            this.mmiID3Identifier.Click += new System.EventHandler(this.mmiID3Identifier_Click);
            // 
            // MainMainMenu
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(284, 265);
            this.Controls.Add(this.mmiTask);
            this.Controls.Add(this.seperator1);
            this.Controls.Add(this.mmiID3Editor);
            this.Controls.Add(this.mmiID3Identifier);
            this.Controls.Add(this.mmiVideoToMP3);
            this.Controls.Add(this.mmiItunes);
            this.Controls.Add(this.mmiEditor);
            this.Controls.Add(this.mmiConverter);
            this.DoubleBuffered = true;
            this.Name = "MainMainMenu";
            this.Text = "MainMenu";
            this.ResumeLayout(false);
        }
    }
}
