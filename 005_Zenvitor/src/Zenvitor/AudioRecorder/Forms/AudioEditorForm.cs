/*
 * Connects one Editor instance to the form's controls, and does so in both directions. Button
 * clicks and menu codes turn into Editor and Player calls, and the events those two raise come
 * back as callbacks that update labels, enable or disable items and swap play and pause images.
 * The constructor applies fonts, styles and language texts. OnLoad then subscribes to the editor
 * events, calls Init on picWave, registers the menu handlers and binds the four menu buttons.
 * OnShown loads FileObj if a caller set one, so the editor is always initialised before the first
 * load. Three pieces of shared state tie the flow together: the player flags choose whether a play
 * button starts, pauses or resumes; SelectionDuration gates selection playback and selection
 * export; and FileObj supplies the default export path and the folder the exported-file link
 * opens.
 */
#region Using Directives

using System;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;
using Zenvitor.RecordAudio.Controller;
using log4net;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.AudioEditor;
using System.Collections.Generic;
using System.ComponentModel;

#endregion

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class AudioEditorForm : PopupFrameForm
    {
        #region Vars

        /// <summary>
        /// Handler type stored in menuEventMap, so every menu code maps to a method that takes no
        /// arguments and returns nothing.
        /// </summary>
        private delegate void MenuItemClickHandler();

        /// <summary>
        /// One Editor for the whole life of the form. Its events and its Player's events drive
        /// nearly all control state, and OnClosed calls CleanUp on it.
        /// </summary>
        private Editor editor = new Editor();
        /// <summary>
        /// Used by pnlBottom_Paint for the panel's top border and by LoadVisualStyles for
        /// lblVSeperator, so both separators share one colour.
        /// </summary>
        private Color seperatorColor = Color.FromArgb(226, 226, 226);
        /// <summary>
        /// Written only in OnPlayerStateChanged. After a PLAYING_ALL or PLAYING_SEL state at most
        /// one of the two playing flags is true, and the click handlers read the flags to choose
        /// start, pause or resume.
        /// </summary>
        private bool playerPlayingAll, playerPlayingSel, playerPaused;
        private ILog log = LogManager.GetLogger(typeof(AudioEditorForm));
        /// <summary>
        /// Counts timerNotify ticks since the exported-file notice appeared; NotifyFileExported
        /// resets it to 0.
        /// </summary>
        private int notifyTimerTickCount = 0;
        /// <summary>
        /// Filled once in RegisterMenuEventHandlers. Dictionary.Add throws on a repeated key, so
        /// that method must run only once per form.
        /// </summary>
        private Dictionary<EditorMenuCode, MenuItemClickHandler> menuEventMap = new Dictionary<EditorMenuCode, MenuItemClickHandler>();
        /// <summary>
        /// Maps each top-bar button to its menu; used both to open a menu and to uncheck the button
        /// when the menu hides.
        /// </summary>
        private Dictionary<RoundButton, EditorMenuBase> buttonMenuMap = new Dictionary<RoundButton, EditorMenuBase>();
        /// <summary>
        /// Selection length in milliseconds, copied from EditorEventArgs.SelectionDurationMS; zero
        /// or less is treated as no selection throughout the form.
        /// </summary>
        private long selectionDuration;

        #endregion

        #region Menu

        /// <summary>
        /// The four menus live as long as the form; RegisterMenuEventHandlers sets their EditorForm
        /// and OnClosed closes them.
        /// </summary>
        EditorFileMenu fileMenu = new EditorFileMenu();
        EditorEditMenu editMenu = new EditorEditMenu();
        EditorToolsMenu toolsMenu = new EditorToolsMenu();
        EditorZoomMenu zoomMenu = new EditorZoomMenu();

        #endregion

        #region Props

        /// <summary>
        /// The setter raises OnSelectionDurationChanged only when the value differs. For example,
        /// going from 0 to 1500 re-evaluates the selection items, while assigning 1500 again does
        /// nothing.
        /// </summary>
        private long SelectionDuration
        {
            get
            {
                return this.selectionDuration;
            }
            set
            {
                if (this.selectionDuration != value)
                {
                    this.selectionDuration = value;
                    this.OnSelectionDurationChanged();
                }
            }
        }

        private FileRelatedObject fileObj;

        /// <summary>
        /// Setting a different object calls OnFileObjChanged, which enables or disables the
        /// exported-file link. Setting it does not load audio; callers follow it with LoadFile, as
        /// OnFileLoad does.
        /// </summary>
        public FileRelatedObject FileObj
        {
            get
            {
                return this.fileObj;
            }
            set
            {
                if (this.fileObj != value)
                {
                    this.fileObj = value;
                    this.OnFileObjChanged();
                }
            }
        }

        #endregion

        #region Constructor

        public AudioEditorForm()
        {
            // Must run first, because every following call touches controls that the designer code
            // creates.
            this.InitializeComponent();
            this.SetFonts();
            this.LoadVisualStyles();
            // Applies the language texts once now; the subscription on the next line reapplies
            // them, and reruns UpdateLayout, whenever the language changes.
            this.OnLanguageChanged();
            LanguageProcessor.LanguageChanged += this.OnLanguageChanged;
            this.picWave.Visible = false;
        }

        #endregion

        #region Override Methods

        /// <summary>
        /// Raises the Form.Load event.
        /// </summary>
        /// <param name="e">
        /// A EventArgs containing event data.
        /// </param>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Hooks the editor events and calls Init before the menus and buttons are wired, so no
            // menu action can reach an uninitialised editor.
            this.IniEditor();
            AppConfig.RegisterPropertyChangedHanler(this.OnAppConfigChanged);
            // Gives each menu its EditorForm and resets it, then fills menuEventMap;
            // BindMenuButtons then pairs the same menu instances with their buttons.
            this.RegisterMenuEventHandlers();
            this.BindMenuButtons();
            // Shows zero placeholders in every duration label until the editor reports real
            // values.
            this.ResetDurationText();
        }

        /// <summary>
        /// Raises the Form.Shown event.
        /// </summary>
        /// <param name="e">
        /// A EventArgs containing event data.
        /// </param>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // A caller may set FileObj before showing the form. The load waits until Shown so the
            // modal loading dialog has a visible owner.
            if (this.FileObj != null)
            {
                this.LoadFile();
            }
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            // The editor is cleaned up after the base close. The menus are closed explicitly
            // because they are shown separately at screen coordinates rather than inside this
            // form.
            this.editor.CleanUp();
            AppConfig.UnregisterPropertyChangedHanler(this.OnAppConfigChanged);
            LanguageProcessor.LanguageChanged -= this.OnLanguageChanged;
            this.fileMenu.Close();
            this.editMenu.Close();
            this.toolsMenu.Close();
            this.zoomMenu.Close();
        }

        #endregion

        #region Event Handler

        private void RegisterMenuEventHandlers()
        {
            // Each menu needs EditorForm set and Reset called before it is first shown by
            // OnMenuBtnRegionClicked.
            EditorMenuBase[] allMenus = new EditorMenuBase[] { fileMenu, editMenu, toolsMenu, zoomMenu };
            foreach (EditorMenuBase b in allMenus)
            {
                b.EditorForm = this;
                b.Reset();
            }

            // One entry per EditorMenuCode handled here. A code added to a menu without an entry
            // in this map only produces an error log when clicked.
            this.menuEventMap.Add(EditorMenuCode.FILE_LOAD, this.OnFileLoad);
            this.menuEventMap.Add(EditorMenuCode.FILE_SAVE_AS, this.OnFileSaveAs);
            this.menuEventMap.Add(EditorMenuCode.FILE_CLOSE, this.OnFileClose);

            this.menuEventMap.Add(EditorMenuCode.EDIT_CUT, this.OnEditCut);
            this.menuEventMap.Add(EditorMenuCode.EDIT_COPY, this.OnEditCopy);
            this.menuEventMap.Add(EditorMenuCode.EDIT_PASTE_APPEND, this.OnEditPasteAppend);
            this.menuEventMap.Add(EditorMenuCode.EDIT_PASTE_INSERT, this.OnEditPasteInsert);
            this.menuEventMap.Add(EditorMenuCode.EDIT_PASTE_MIX, this.OnEditPasteMix);
            this.menuEventMap.Add(EditorMenuCode.EDIT_DELETE_SELECT, this.OnEditDeleteSelect);
            this.menuEventMap.Add(EditorMenuCode.EDIT_REDUCE_TO_SELECT, this.OnEditReduceToSel);
            this.menuEventMap.Add(EditorMenuCode.EDIT_SELECT_ALL, this.OnEditSelAll);
            this.menuEventMap.Add(EditorMenuCode.EDIT_INVERT_SELECT, this.OnEditInvertSel);

            this.menuEventMap.Add(EditorMenuCode.TOOL_INSERT_SILENCE, this.OnToolsInsertSilence);
            this.menuEventMap.Add(EditorMenuCode.TOOL_APPEND_SOUND_FILE, this.OnToolsAppendSounFile);
            this.menuEventMap.Add(EditorMenuCode.TOOL_INSERT_SOUND_FILE, this.OnToolsInserSoundFile);
            this.menuEventMap.Add(EditorMenuCode.TOOL_MIX_SOUND_FILE, this.OnToolsMixSoundFile);
            this.menuEventMap.Add(EditorMenuCode.TOOL_OVERWRITE_WITH_SOUND_FILE, this.OnToolsOverrideSoundFile);

            this.menuEventMap.Add(EditorMenuCode.ZOOM_TO_SELECT, this.OnZoomToSel);
            this.menuEventMap.Add(EditorMenuCode.ZOOM_TO_FULL_WAVE, this.OnZoomToFullWave);
            this.menuEventMap.Add(EditorMenuCode.ZOOM_IN, this.OnZoomIn);
            this.menuEventMap.Add(EditorMenuCode.ZOOM_OUT, this.OnZoomOut);

            this.menuEventMap.Add(EditorMenuCode.HELP_HOW_TO_USE, this.OnHelpHowUse);
            this.menuEventMap.Add(EditorMenuCode.HELP_SUPPORT, this.OnHelpSupport);
            this.menuEventMap.Add(EditorMenuCode.HELP_ABOUT, this.OnHelpAbout);
        }

        /// <summary>
        /// Public entry point that the menus call with a code. Unknown codes, or clicks that arrive
        /// before OnLoad has filled the map, are logged as errors rather than thrown.
        /// </summary>
        public void OnMenuItemClicked(EditorMenuCode emCode)
        {
            // Runs before the lookup, so even an unknown code raises the form.
            this.BringToFront();
            if (this.menuEventMap.ContainsKey(emCode) && this.menuEventMap[emCode] != null)
            {
                this.menuEventMap[emCode].Invoke();
            }
            else
            {
                this.log.ErrorFormat("Unknown menu event, {0}.", emCode.ToString());
            }
        }

        void OnFileLoad()
        {
            string selectedFile = Editor.BrowseFile();
            // File.Exists returns false for a null or empty path, so cancelling the browse leaves
            // FileObj and the loaded audio unchanged.
            if (File.Exists(selectedFile))
            {
                // FileObj is replaced first because LoadFile reads its path from FileObj and
                // returns early if FileObj is null or the file is missing.
                this.FileObj = new FileRelatedObject(selectedFile);
                this.LoadFile();
            }
        }

        void OnFileSaveAs()
        {
            // Same path as the export button, including the trial check and the range radio
            // buttons.
            this.ExportAudio();
        }

        void OnFileClose()
        {
            this.Close();
        }

        void OnEditCut()
        {
            this.editor.Cut();
        }

        void OnEditCopy()
        {
            this.editor.Copy();
        }

        void OnEditPasteAppend()
        {
            this.editor.PasteInAppendMode();
        }

        void OnEditPasteInsert()
        {
            this.editor.PasteInInsertMode();
        }

        void OnEditPasteMix()
        {
            this.editor.PasteInMixMode();
        }

        void OnEditDeleteSelect()
        {
            this.editor.DeleteSelectedSection();
        }

        void OnEditReduceToSel()
        {
            this.editor.ReduceToSelectedSection();
        }

        void OnEditSelAll()
        {
            this.editor.SelectAll();
        }

        void OnEditInvertSel()
        {
            this.editor.UnSelectAll();
        }

        void OnToolsInsertSilence()
        {
            // The dialog is disposed by using; silence is inserted only on OK, and SilenceLengthMS
            // is passed to the editor unchanged.
            using (AudioSilenceForm silenceForm = new AudioSilenceForm())
            {
                if (silenceForm.ShowDialog(this) == DialogResult.OK)
                {
                    this.editor.InsertSilent(silenceForm.SilenceLengthMS);
                }
            }
        }

        void OnToolsAppendSounFile()
        {
            string file = Editor.BrowseFile();
            // The append, insert, mix and overwrite handlers all check the browsed path before
            // passing it on, so a cancelled browse does nothing.
            if (!string.IsNullOrEmpty(file) && File.Exists(file))
            {
                this.editor.AppendFile(file);
            }
        }

        void OnToolsInserSoundFile()
        {
            string file = Editor.BrowseFile();
            if (!string.IsNullOrEmpty(file) && File.Exists(file))
            {
                this.editor.InsertFile(file);
            }
        }

        void OnToolsMixSoundFile()
        {
            string file = Editor.BrowseFile();
            if (!string.IsNullOrEmpty(file) && File.Exists(file))
            {
                this.editor.MixFile(file);
            }
        }

        void OnToolsOverrideSoundFile()
        {
            string file = Editor.BrowseFile();
            if (!string.IsNullOrEmpty(file) && File.Exists(file))
            {
                // Calls editor.LoadFile directly, unlike the form's LoadFile. FileObj is not
                // replaced and AudioLoadingForm is not shown, so the title and default export path
                // keep the earlier file.
                this.editor.LoadFile(file);
            }
        }

        void OnZoomToSel()
        {
            this.editor.ZoomToSelection();
        }

        void OnZoomToFullWave()
        {
            this.editor.ZoomToFull();
        }

        void OnZoomIn()
        {
            this.editor.ZoomIn();
        }

        void OnZoomOut()
        {
            this.editor.ZoomOut();
        }

        void OnHelpHowUse()
        {
            FileManager.OpenUrl(Url.HowToUse);
        }

        void OnHelpSupport()
        {
            FileManager.OpenUrl(Url.Support);
        }

        void OnHelpAbout()
        {
            AboutForm.ShowForm(this);
        }

        private void pnlBottom_Paint(object sender, PaintEventArgs e)
        {
            using (Pen pen = new Pen(this.seperatorColor))
            {
                // Draws a one-pixel line along the panel's top edge. Right minus 1 is used because
                // ClientRectangle.Right is one past the last column: at width 1020 the line spans
                // x 0 to 1019.
                e.Graphics.DrawLine(pen, this.pnlBottom.ClientRectangle.Left, this.pnlBottom.ClientRectangle.Top,
                    this.pnlBottom.ClientRectangle.Right - 1, this.pnlBottom.ClientRectangle.Top);
            }
        }

        private void btnPlayAll_Click(object sender, EventArgs e)
        {
            // Three-way toggle driven by the player flags. While playing all, a click pauses and
            // the next resumes; while stopped or while playing the selection, a click starts the
            // whole file.
            if (this.playerPlayingAll)
            {
                if (this.playerPaused)
                {
                    this.editor.Player.Resume();
                }
                else
                {
                    this.editor.Player.Pause();
                }
            }
            else
            {
                this.editor.Player.PlayAllSection();
            }
        }

        private void btnPlaySelection_Click(object sender, EventArgs e)
        {
            // Mirrors btnPlayAll_Click for the selection. Starting the selection while the whole
            // file plays lets the PLAYING_SEL event restore the Play All image.
            if (this.playerPlayingSel)
            {
                if (this.playerPaused)
                {
                    this.editor.Player.Resume();
                }
                else
                {
                    this.editor.Player.Pause();
                }
            }
            else
            {
                this.editor.Player.PlaySelectedSection();
            }
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            // Only requests the stop; the later PLAY_STOPED event clears the flags and restores
            // the button images.
            this.editor.Player.Stop();
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            this.ExportAudio();
        }

        private void btnExportCancel_Click(object sender, EventArgs e)
        {
            // A failed cancel is logged and swallowed. The "canceled" line is logged only when
            // ExportCancel returns normally.
            try
            {
                this.editor.ExportCancel();
                this.log.InfoFormat("Exporting canceled.");
            }
            catch (Exception exp)
            {
                this.log.ErrorFormat("Failed to cancel export, {0}.", exp.Message);
            }
        }

        private void lblStatus_SizeChanged(object sender, EventArgs e)
        {
            // lblStatus is AutoSize, so each new status text resizes it, and this keeps the
            // percent label right after it. With left 3 and width 44, the percent label moves to x
            // 47.
            this.lblStatusProcess.Left = this.lblStatus.Right;
        }

        private void rbtnExportFull_CheckedChanged(object sender, EventArgs e)
        {
            // The duration label beside each export range radio is enabled only while that radio
            // is checked.
            this.lblExportAllDuration.Enabled = this.rbtnExportFull.Checked;
        }

        private void rbtnExportSelection_CheckedChanged(object sender, EventArgs e)
        {
            this.lblExportSelDuration.Enabled = this.rbtnExportSelection.Checked;
        }

        private void btnZoomIn_Click(object sender, EventArgs e)
        {
            this.editor.ZoomIn();
        }

        private void btnZoomOut_Click(object sender, EventArgs e)
        {
            this.editor.ZoomOut();
        }

        private void lnkFileExported_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (this.FileObj != null)
            {
                // Opens the folder of the current FileObj. After FILE_EXPORTED this is the
                // exported file, because that state replaces FileObj.
                FileDirectoryProcessor.OpenDirectory(this.FileObj.Directory, this.FileObj.FullPath);
            }
        }

        private void lnkFileExported_MouseEnter(object sender, EventArgs e)
        {
            // Setting both the link and visited colours keeps the hover colour working even after
            // the link has been clicked once.
            this.lnkFileExported.LinkColor = this.lnkFileExported.VisitedLinkColor = ResMgr.Table.LinkHoverColor;
        }

        private void lnkFileExported_MouseLeave(object sender, EventArgs e)
        {
            this.lnkFileExported.LinkColor = this.lnkFileExported.VisitedLinkColor = ResMgr.Table.LinkNormalColor;
        }

        private void timerNotify_Tick(object sender, EventArgs e)
        {
            // With the 250 ms interval, counts 0 to 23 pass and the 25th tick, at count 24, stops
            // the timer and hides the notice, about 6.25 seconds after NotifyFileExported starts
            // it.
            if (this.notifyTimerTickCount >= 24)
            {
                this.timerNotify.Stop();
                this.picExported.Visible = this.lnkFileExported.Visible = false;
            }
            this.notifyTimerTickCount++;
        }

        private void btnLoadFile_RegionClick(object sender, EventArgs e)
        {
            // Same flow as the File > Load menu: a cancelled or missing file leaves everything
            // unchanged.
            string selectedFile = Editor.BrowseFile();
            if (File.Exists(selectedFile))
            {
                this.FileObj = new FileRelatedObject(selectedFile);
                this.LoadFile();
            }
        }

        private void BindMenuButtons()
        {
            // The two arrays are index-aligned, so button i opens menu i; reordering one without
            // the other mismatches the pairing.
            RoundButton[] btnCollection = new RoundButton[] { this.btnFile, this.btnEdit, this.btnTools, this.btnZoom };
            EditorMenuBase[] menuCollection = new EditorMenuBase[] { this.fileMenu, this.editMenu, this.toolsMenu, this.zoomMenu };
            for (int i = 0; i < btnCollection.Length; i++)
            {
                this.buttonMenuMap.Add(btnCollection[i], menuCollection[i]);
                // When a menu hides, OnMenuHiding unchecks its button, so a button stays checked
                // only while its menu is open.
                menuCollection[i].Hiding += this.OnMenuHiding;
            }
        }

        private void btnFile_RegionClick(object sender, EventArgs e)
        {
            this.OnMenuBtnRegionClicked(this.btnFile);
        }

        private void btnEdit_RegionClick(object sender, EventArgs e)
        {
            this.OnMenuBtnRegionClicked(this.btnEdit);
        }

        private void btnTools_RegionClick(object sender, EventArgs e)
        {
            this.OnMenuBtnRegionClicked(this.btnTools);
        }

        private void btnZoom_RegionClick(object sender, EventArgs e)
        {
            this.OnMenuBtnRegionClicked(this.btnZoom);
        }

        private void OnMenuHiding(object sender, EventArgs e)
        {
            // Finds the button that owns the hidden menu by a linear scan of the four pairs. A
            // sender that is not an EditorMenuBase is ignored.
            EditorMenuBase menu = sender as EditorMenuBase;
            if (menu == null)
            {
                return;
            }
            foreach (KeyValuePair<RoundButton, EditorMenuBase> kvp in this.buttonMenuMap)
            {
                if (kvp.Value == menu && kvp.Key != null)
                {
                    kvp.Key.IsChecked = false;
                    break;
                }
            }
        }

        private void OnMenuBtnRegionClicked(RoundButton btn)
        {
            if (btn == null)
            {
                return;
            }
            EditorMenuBase targetMenu = null;
            // Unchecks every other button and checks the clicked one, so at most one menu button
            // appears active. The clicked button's menu becomes the one to show.
            foreach (KeyValuePair<RoundButton, EditorMenuBase> kvp in this.buttonMenuMap)
            {
                if (kvp.Key != null)
                {
                    if (kvp.Key != btn)
                    {
                        kvp.Key.IsChecked = false;
                    }
                    else
                    {
                        kvp.Key.IsChecked = true;
                        targetMenu = kvp.Value;
                    }
                }
            }
            if (targetMenu != null)
            {
                // Converts the button's bottom-left corner to screen coordinates. A button at
                // screen (500, 100) with height 22 opens its menu at (500, 122), with the button's
                // width passed as well.
                Point targetPos = btn.PointToScreen(new Point(0, btn.Height));
                targetMenu.ShowAt(targetPos.X, btn.Width, targetPos.Y);
            }
        }

        #endregion Event Handler

        #region Helper Methods

        private void IniEditor()
        {
            // All subscriptions are made before Init on the next lines, so any event the editor
            // raises during Init already reaches these handlers.
            this.editor.onProcessChanged += this.OnEditorProcessChanged;
            this.editor.onStateChanged += this.OnEditorStateChanged;
            this.editor.onDurationChanged += this.OnEditorDurationChanged;
            this.editor.onDisplayRangeChanged += this.OnEditorDisplayRangeChanged;
            this.editor.onSelectionChanged += this.OnEditorSelectionChanged;
            this.editor.onOperateAvailableChanged += this.OnEditorOperateAvailableChanged;
            this.editor.Player.onStateChanged += this.OnPlayerStateChanged;
            this.editor.Player.onPositionChanged += this.OnPlayerPositionChanged;
            this.editor.Init(this.picWave, null, null);
            // ExportFolder is static and is taken from config here; OnAppConfigChanged keeps it in
            // sync when EditorOutputDir changes later.
            Editor.ExportFolder = AppConfig.EditorOutputDir;
        }

        private void OnEditorProcessChanged(Editor sender, int process)
        {
            SafeCallback callback = () =>
                {
                    // Shows the progress number as a percentage; for example, 42 becomes "42%".
                    this.lblStatusProcess.Text = process.ToString() + "%";
                };
            SafeInvokeCallback(callback);
        }

        private void OnEditorStateChanged(Editor sender, EditorEventArgs e)
        {
            SafeCallback callback = () =>
            {
                this.log.DebugFormat("Editor state changed, {0}.", e.State.ToString());
                // The status text is set for every state before the state-specific control changes
                // below.
                this.lblStatus.Text = this.GetEditorStateDescStr(e);
                switch (e.State)
                {
                    case enumEditorState.Loading:
                    // Loading and exporting lock the file-dependent controls and show the percent
                    // label, which the progress events update.
                    case enumEditorState.Exporting:
                        this.EnableItemsWhenFileLoaded(false);
                        this.lblStatusProcess.Visible = true;
                        break;
                    case enumEditorState.Decoding:
                        this.lblStatusProcess.Visible = true;
                        this.EnableItemsWhenFileLoaded(false);
                        // Order matters: EnableItemsWhenFileLoaded(false) disables btnPlayAll
                        // first, and EnableItemsWhenSelectionChanged reads btnPlayAll.Enabled.
                        // Both selection controls therefore end up disabled.
                        this.EnableItemsWhenSelectionChanged(false);
                        this.ResetPlaybackItems(false);
                        break;
                    case enumEditorState.Loaded:
                        this.lblStatusProcess.Visible = false;
                        this.EnableItemsWhenFileLoaded(true);
                        // If EditorTitle is "Editor" and FileName is "a.wav", the title becomes
                        // "Editor  -a.wav" with two spaces. With no FileObj it is "Editor" plus a
                        // trailing space.
                        this.SetTitle(string.Format("{0} {1}", Lang.Get("EditorTitle"), this.FileObj != null? " -" + this.FileObj.FileName : ""));
                        break;
                    case enumEditorState.Exported:
                        // The exported file becomes the current file. The title, the exported-file
                        // link and the next default export path all refer to it from here on.
                        this.FileObj = new FileRelatedObject(e.ExportedFile);
                        this.EnableItemsWhenFileLoaded(true);
                        this.SetTitle(string.Format("{0} {1}", Lang.Get("EditorTitle"), this.FileObj != null ? " -" + this.FileObj.FileName : ""));
                        this.NotifyFileExported();
                        break;
                    case enumEditorState.Failed:
                        // The error stays in the status; a sound still held stays usable and
                        // another file can be loaded.
                        this.lblStatusProcess.Visible = false;
                        this.EnableItemsWhenFileLoaded(e.IsExportAvailable);
                        this.btnLoadFile.Enabled = true;
                        break;
                    default:
                        // Every state without its own case hides the percent label, including
                        // IDLE, EDITING and the error state.
                        this.lblStatusProcess.Visible = false;
                        break;
                }
            };
            SafeInvokeCallback(callback);
        }

        private void OnEditorDurationChanged(Editor sender, EditorEventArgs e)
        {
            SafeCallback callback = () =>
            {
                // The total duration appears both in the file duration label and beside the "All"
                // export radio.
                this.lblExportAllDuration.Text = this.lblTotalDuration.Text = e.TotalDuration.Trim();
            };
            SafeBeginInvokeCallback(callback);
        }

        private void OnEditorDisplayRangeChanged(Editor sender, EditorEventArgs e)
        {
            SafeCallback callback = () =>
            {
                this.lblRangeBegin.Text = e.VisibleRangeBegin.Trim();
                this.lblRangeEnd.Text = e.VisibleRangeEnd.Trim();
                this.lblRangeDuration.Text = e.VisibleRangeDuration.Trim();
            };
            SafeInvokeCallback(callback);
        }

        private void OnEditorSelectionChanged(Editor sender, EditorEventArgs e)
        {
            SafeCallback callback = () =>
            {
                this.lblSelectionBegin.Text = e.SelectionBegin.Trim();
                this.lblSelectionEnd.Text = e.SelectionEnd.Trim();
                this.lblSelectionDuration.Text = e.SelectionDuration.Trim();
                // Assigned inside the callback, so a change runs OnSelectionDurationChanged and
                // re-enables or disables the selection controls from there.
                this.SelectionDuration = e.SelectionDurationMS;
                this.lblSelectionBegin.Text = e.SelectionBegin.Trim();
                this.lblSelectionEnd.Text = e.SelectionEnd.Trim();
                this.lblSelectionDuration.Text = e.SelectionDuration.Trim();
                // Copies the trimmed selection duration to the label beside the "Selection" export
                // radio.
                this.lblExportSelDuration.Text = this.lblSelectionDuration.Text;
            };
            SafeBeginInvokeCallback(callback);
        }

        private void OnEditorOperateAvailableChanged(Editor sender, EditorEventArgs e)
        {
            SafeCallback callback = () =>
            {
                // Each editor availability flag is copied to its menu item.
                // TOOL_OVERWRITE_WITH_SOUND_FILE is not among them; EnableItemsWhenFileLoaded
                // controls it.
                this.fileMenu.EnableItem(EditorMenuCode.FILE_SAVE_AS, e.IsExportAvailable);

                this.editMenu.EnableItem(EditorMenuCode.EDIT_CUT, e.IsCutAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_COPY, e.IsCopyAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_PASTE_APPEND, e.IsPasteAppendModeAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_PASTE_INSERT, e.IsPasteInsertModeAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_PASTE_MIX, e.IsPasteMixModeAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_DELETE_SELECT, e.IsDeleteSelectionAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_REDUCE_TO_SELECT, e.IsReduceToSelectionAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_SELECT_ALL, e.IsSelectAllAvailable);
                this.editMenu.EnableItem(EditorMenuCode.EDIT_INVERT_SELECT, e.IsInvertSelectionAvailable);

                this.toolsMenu.EnableItem(EditorMenuCode.TOOL_INSERT_SILENCE, e.IsInsertSilenceAvailable);
                this.toolsMenu.EnableItem(EditorMenuCode.TOOL_APPEND_SOUND_FILE, e.IsAppendFileAvailable);
                this.toolsMenu.EnableItem(EditorMenuCode.TOOL_INSERT_SOUND_FILE, e.IsInsertFileAvailable);
                this.toolsMenu.EnableItem(EditorMenuCode.TOOL_MIX_SOUND_FILE, e.IsMixFileAvailable);

                this.zoomMenu.EnableItem(EditorMenuCode.ZOOM_TO_SELECT, e.IsZoomToSelectionAvailable);
                this.zoomMenu.EnableItem(EditorMenuCode.ZOOM_TO_FULL_WAVE, e.IsZoomToFullAvailable);
                this.zoomMenu.EnableItem(EditorMenuCode.ZOOM_IN, e.IsZoomInAvailable);
                this.zoomMenu.EnableItem(EditorMenuCode.ZOOM_OUT, e.IsZoomOutAvailable);

                // The small zoom buttons below the wave follow the same flags as the Zoom menu.
                this.btnZoomIn.Enabled = e.IsZoomInAvailable;
                this.btnZoomOut.Enabled = e.IsZoomOutAvailable;

                this.btnExport.Enabled = e.IsExportAvailable;
                this.rbtnExportFull.Enabled = e.IsExportAvailable;
                // This only ever disables the selection radio; it is enabled again only through
                // EnableItemsWhenSelectionChanged.
                if (!this.rbtnExportFull.Enabled)
                {
                    this.rbtnExportSelection.Enabled = false;
                }
            };
            SafeInvokeCallback(callback);
        }

        private void OnPlayerStateChanged(enumPlayerState state)
        {
            SafeCallback callback = () =>
                {
                    switch (state)
                    {
                        case enumPlayerState.PlayAllSection:
                            // Starting the whole file clears any selection-playing state and
                            // restores that button's play image. Play All switches to the pause
                            // image, so its next click pauses.
                            this.playerPaused = false;
                            this.playerPlayingAll = true;
                            if (this.playerPlayingSel)
                            {
                                this.btnPlaySelection.SetImages(ResMgr.Table.EditorPlaySelNormal,
                                    ResMgr.Table.EditorPlaySelHover, ResMgr.Table.EditorPlaySelDown);
                                this.playerPlayingSel = false;
                            }
                            this.btnPlayAll.SetImages(ResMgr.Table.EditorPauseNormal,
                                ResMgr.Table.EditorPauseHover, ResMgr.Table.EditorPauseDown);
                            this.btnStop.Enabled = true;
                            break;
                        case enumPlayerState.PlaySelectedSection:
                            // The mirror case: the selection button shows pause and any Play All
                            // state is cleared.
                            this.playerPaused = false;
                            this.playerPlayingSel = true;
                            if (this.playerPlayingAll)
                            {
                                this.btnPlayAll.SetImages(ResMgr.Table.EditorPlayAllNormal,
                                    ResMgr.Table.EditorPlayAllHover, ResMgr.Table.EditorPlayAllDown);
                                this.playerPlayingAll = false;
                            }
                            this.btnPlaySelection.SetImages(ResMgr.Table.EditorPauseNormal,
                                ResMgr.Table.EditorPauseHover, ResMgr.Table.EditorPauseDown);
                            this.btnStop.Enabled = true;
                            break;
                        case enumPlayerState.Paused:
                            // Only the active button gets its play image back, and the playing
                            // flag stays set, so that button's next click calls Resume.
                            this.playerPaused = true;
                            if (this.playerPlayingAll)
                            {
                                this.btnPlayAll.SetImages(ResMgr.Table.EditorPlayAllNormal,
                                    ResMgr.Table.EditorPlayAllHover, ResMgr.Table.EditorPlayAllDown);
                            }
                            else if (this.playerPlayingSel)
                            {
                                this.btnPlaySelection.SetImages(ResMgr.Table.EditorPlaySelNormal,
                                    ResMgr.Table.EditorPlaySelHover, ResMgr.Table.EditorPlaySelDown);
                            }
                            break;
                        case enumPlayerState.Stopped:
                            this.playerPaused = false;
                            this.playerPlayingAll = false;
                            this.playerPlayingSel = false;
                            // All flags are cleared. The play selection button stays usable only
                            // if a selection longer than 0 ms still exists.
                            this.ResetPlaybackItems(this.SelectionDuration > 0);
                            break;
                    }
                };
            SafeInvokeCallback(callback);
        }

        private void OnPlayerPositionChanged(long positionLong, string positionString)
        {
            SafeCallback callback = () =>
                {
                    // Only the formatted position string is shown; it is trimmed like the duration
                    // labels.
                    this.lblPlayerPosition.Text = positionString.Trim();
                };
            SafeInvokeCallback(callback);
        }

        private void OnSelectionDurationChanged()
        {
            // A selection of 1 ms or more enables selection playback and export; 0 disables them
            // and falls back to exporting all.
            this.EnableItemsWhenSelectionChanged(this.SelectionDuration > 0);
        }

        private void OnFileObjChanged()
        {
            // The link can open a folder only while there is a current file.
            this.lnkFileExported.Enabled = !(this.FileObj == null);
        }

        private void OnAppConfigChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only the output folder is pushed to the editor here. Format and quality are read
            // from AppConfig again at each export by GetExportFormat and GetExportQuality.
            if (e.PropertyName == "EditorOutputDir")
            {
                Editor.ExportFolder = AppConfig.EditorOutputDir;
            }
        }

        private void LoadFile()
        {
            // Does nothing when no file is set or the file has disappeared since it was chosen.
            if (this.FileObj == null || !File.Exists(this.FileObj.FullPath))
            {
                return;
            }
            using (AudioLoadingForm loadingForm = new AudioLoadingForm())
            {
                try
                {
                    loadingForm.FileObject = this.FileObj;
                    loadingForm.RelatedEditor = this.editor;
                    // The load is started before the modal dialog opens. The dialog gets the same
                    // editor and blocks here until it closes.
                    editor.LoadFile(this.FileObj.FullPath);
                    loadingForm.ShowDialog(this);
                }
                catch (Exception exp)
                {
                    // Errors from starting the load or from the dialog are only logged; the user
                    // sees no message from this method.
                    this.log.ErrorFormat("Error in loading file: {0}, {1}.", this.FileObj.FullPath, exp.Message);
                }
            }
        }

        private void ExportAudio()
        {
            // A false result from the trial check ends the export before any path is chosen.
            if (!TrialReminderForm.WarnTrial(this, true, 0, false))
            {
                return;
            }
            // With no current file an empty string is passed, which becomes the starting path in
            // the details dialog or the name source for the default path.
            string path = this.GetOuptputFilePath(this.FileObj != null? this.FileObj.FullPath : "");
            // An empty path means the user cancelled the export dialog, so nothing is exported.
            if (string.IsNullOrEmpty(path))
            {
                return;
            }
            try
            {
                this.log.InfoFormat("Exporting file, {0}.", path);
                if (this.rbtnExportFull.Checked)
                {
                    this.editor.Export(this.GetExportFormat(), this.GetExportQuality(), enumExportRange.All, path);
                }
                else if (this.rbtnExportSelection.Checked && this.SelectionDuration > 0)
                {
                    this.editor.Export(this.GetExportFormat(), this.GetExportQuality(), enumExportRange.Selection, path);
                }
            }
            catch (Exception exp)
            {
                this.log.ErrorFormat("Failed to export, {0}.", exp.Message);
            }
        }

        private string GetOuptputFilePath(string orignalFile)
        {
            // chkExportDetail starts checked, so by default the user confirms or changes the path
            // in AudioExportForm; Cancel returns "".
            if (this.chkExportDetail.Checked)
            {
                using (AudioExportForm exportForm = new AudioExportForm())
                {
                    exportForm.FilePath = orignalFile;
                    return exportForm.ShowDialog(this) != DialogResult.OK ? "" : exportForm.FilePath;
                }
            }
            else
            {
                string path = orignalFile;
                string dir, file;
                FileDirectoryProcessor.GetFileDirAndName(path, out dir, out file);
                try
                {
                    // Keeps the file name and swaps the folder for EditorOutputDir. If
                    // GetFileDirAndName yields a.wav and the folder is D:\out, the result is
                    // D:\out\a.wav.
                    return Path.Combine(AppConfig.EditorOutputDir, file);
                }
                catch (Exception exp)
                {
                    this.log.ErrorFormat("Error in get default output path, {0}, {1}.", orignalFile, exp.Message);
                }
                // Reached only when Path.Combine throws, for example on a null folder or invalid
                // path characters; the original path is then used unchanged.
                return orignalFile;
            }
        }

        private string GetEditorStateDescStr(EditorEventArgs e)
        {
            // Loaded, edited, exported and idle all share the idle text. The error state shows the
            // editor's own message instead of a translated string.
            switch (e.State)
            {
                case enumEditorState.Unknown:
                    return Lang.Get("");
                case enumEditorState.Prepareing:
                    return Lang.Get("Preparing");
                case enumEditorState.Idle:
                    return Lang.Get("RecordStatusIdle");
                case enumEditorState.Loading:
                    return Lang.Get("Loading");
                case enumEditorState.Decoding:
                    return Lang.Get("EditorAnalyzingWaveform");
                case enumEditorState.Loaded:
                    return Lang.Get("RecordStatusIdle");
                case enumEditorState.Editing:
                    return Lang.Get("Editing");
                case enumEditorState.Editted:
                    return Lang.Get("RecordStatusIdle");
                case enumEditorState.Exporting:
                    return Lang.Get("Exporting") + "...";
                case enumEditorState.Exported:
                    return Lang.Get("RecordStatusIdle");
                case enumEditorState.Failed:
                    return e.ErrorMessage;
            }
            // Any state not listed above is shown by its enum name.
            return e.State.ToString();
        }

        private string GetExportFormat()
        {
            // "MP3" is accepted without checking Editor.ExportFormats.
            if (AppConfig.EditorOutputFormat == "MP3")
            {
                return AppConfig.EditorOutputFormat;
            }
            bool needReset = true;
            // Any other configured format must appear exactly, case included, in
            // Editor.ExportFormats.
            foreach (string s in Editor.ExportFormats)
            {
                if (s == AppConfig.EditorOutputFormat)
                {
                    needReset = false;
                    break;
                }
            }
            if (needReset)
            {
                // An unknown format is replaced in the stored config, so the next export goes
                // straight through the "MP3" check above.
                AppConfig.EditorOutputFormat = "MP3";
            }
            return AppConfig.EditorOutputFormat;
        }

        private enumExportQuality GetExportQuality()
        {
            // Matching is exact and case-sensitive. For example, "high" is not "High", so it falls
            // through to the reset below.
            if (AppConfig.EditorOutputQuality == "Standard")
            {
                return enumExportQuality.medium;
            }
            if (AppConfig.EditorOutputQuality == "High")
            {
                return enumExportQuality.best;
            }
            if (AppConfig.EditorOutputQuality == "Low")
            {
                return enumExportQuality.low;
            }
            // Any unrecognised value, null included, is written back as "Standard", and that
            // quality is used for this export.
            AppConfig.EditorOutputQuality = "Standard";
            return enumExportQuality.medium;
        }

        /// <summary>
        /// Disabling covers the load button, the whole middle panel, both play buttons and the
        /// overwrite tool. Enabling turns play selection on only if a selection longer than 0 ms
        /// exists.
        /// </summary>
        private void EnableItemsWhenFileLoaded(bool enabled)
        {
            this.btnLoadFile.Enabled = enabled;
            this.pnlMiddle.Enabled = enabled;
            this.btnPlayAll.Enabled = enabled;
            this.btnPlaySelection.Enabled = enabled && (this.SelectionDuration > 0);
            this.toolsMenu.EnableItem(EditorMenuCode.TOOL_OVERWRITE_WITH_SOUND_FILE, enabled);
        }

        private void EnableItemsWhenSelectionChanged(bool enable)
        {
            // The chain depends on btnPlayAll being set first. If Play All is disabled both
            // controls turn off; if it is enabled, they follow the enable argument.
            this.btnPlaySelection.Enabled = this.btnPlayAll.Enabled? enable : false;
            this.rbtnExportSelection.Enabled = this.btnPlaySelection.Enabled? enable : false;
            // With no selection, export falls back to "All", so a checked but disabled "Selection"
            // radio cannot remain.
            if (this.SelectionDuration <= 0)
            {
                this.rbtnExportFull.Checked = true;
            }
        }

        /// <summary>
        /// Puts both play buttons back to their play images and disables Stop. Play selection stays
        /// enabled only when hasSelection is true.
        /// </summary>
        private void ResetPlaybackItems(bool hasSelection)
        {
            this.btnPlayAll.SetImages(ResMgr.Table.EditorPlayAllNormal,
                ResMgr.Table.EditorPlayAllHover, ResMgr.Table.EditorPlayAllDown);
            this.btnPlaySelection.SetImages(ResMgr.Table.EditorPlaySelNormal,
                ResMgr.Table.EditorPlaySelHover, ResMgr.Table.EditorPlaySelDown);
            this.btnPlaySelection.Enabled = hasSelection;
            this.btnStop.Enabled = false;
        }

        private void NotifyFileExported()
        {
            if (this.FileObj != null)
            {
                this.lnkFileExported.Text = this.FileObj.FullPath;
                // Uses the full path as the link text and its tooltip; the AutoEllipsis setting
                // can shorten the visible text.
                this.lnkFileExported.Enabled = true;
                this.toolTip.SetToolTip(this.lnkFileExported, this.FileObj.FullPath);
                this.SuspendLayout();
                // Right-aligns the link inside pnlBottom with a scaled padding and places the icon
                // directly to its left. With width 1020, padding 8 and link width 84, the link
                // sits at 928 and the 16-pixel icon at 912.
                int padding = DpiProcessor.GetScaledValue(8, ScaleXY.X);
                this.lnkFileExported.Left = this.pnlBottom.ClientRectangle.Width - padding - this.lnkFileExported.Width;
                this.picExported.Left = this.lnkFileExported.Left - this.picExported.Width;
                this.picExported.Visible = this.lnkFileExported.Visible = true;
                // Resetting the count restarts the display period, so a second export before the
                // notice hides shows it for the full time again.
                this.notifyTimerTickCount = 0;
                this.timerNotify.Start();
                this.ResumeLayout();
            }
        }

        private void ResetDurationText()
        {
            // One zero placeholder for every time label until the editor sends real values.
            this.lblTotalDuration.Text = this.lblRangeDuration.Text = this.lblRangeEnd.Text =
                this.lblRangeBegin.Text = this.lblSelectionDuration.Text = this.lblSelectionEnd.Text =
                this.lblSelectionBegin.Text = this.lblExportSelDuration.Text = this.lblExportAllDuration.Text = "00:00:00.000";
        }

        private void SetFonts()
        {
            this.lblPlayerPosition.Font = Fonts.Font14;
        }

        private void LoadVisualStyles()
        {
            this.BackColor = ResMgr.Table.MainWinHeaderBackColor;
            this.ForeColor = ResMgr.Table.ContentForeColor;
            this.pnlTop.BackColor = ResMgr.Table.ContentHighlightColor;

            this.lblVSeperator.BackColor = this.seperatorColor;

            // Runs from the constructor, so the scaled scrollbar margins are already set when
            // IniEditor calls Init during OnLoad.
            this.editor.ScrollbarBottomMargin = this.editor.ScrollbarTopMargin = DpiProcessor.GetScaledValue(16, ScaleXY.Y);

            this.lnkFileExported.VisitedLinkColor = this.lnkFileExported.LinkColor = ResMgr.Table.LinkNormalColor;
            this.lnkFileExported.ActiveLinkColor = ResMgr.Table.LinkHoverColor;
            this.picExported.Image = ResMgr.Table.AudioExported;
            this.btnLoadFile.Image = ResMgr.Table.EditorLoadFile;
            this.btnFile.Image = ResMgr.Table.EditorFile;
            this.btnEdit.Image = ResMgr.Table.EditorEdit;
            this.btnTools.Image = ResMgr.Table.EditorTool;
            this.btnZoom.Image = ResMgr.Table.EditorZoom;
            this.rbtnExportFull.ForeColor = this.rbtnExportSelection.ForeColor = ResMgr.Table.ContentForeColor;

            this.btnZoomIn.SetImages(ResMgr.Table.EditorZoomInNormal,
                ResMgr.Table.EditorZoomInHover, ResMgr.Table.EditorZoomInDown);
            this.btnZoomOut.SetImages(ResMgr.Table.EditorZoomOutNormal,
                ResMgr.Table.EditorZoomOutHover, ResMgr.Table.EditorZoomOutDown);
            this.picPlayTime.Image = ResMgr.Table.EditorPlayTime;
            this.btnPlayAll.SetImages(ResMgr.Table.EditorPlayAllNormal,
                ResMgr.Table.EditorPlayAllHover, ResMgr.Table.EditorPlayAllDown, ResMgr.Table.EditorPlayAllDisabled);
            this.btnPlaySelection.SetImages(ResMgr.Table.EditorPlaySelNormal,
                ResMgr.Table.EditorPlaySelHover, ResMgr.Table.EditorPlaySelDown, ResMgr.Table.EditorPlaySelDisabled);
            this.btnStop.SetImages(ResMgr.Table.EditorStopNormal,
                ResMgr.Table.EditorStopHover, ResMgr.Table.EditorStopDown, ResMgr.Table.EditorStopDisabled);
            this.btnExport.SetImages(ResMgr.Table.EditorExportNormal,
                ResMgr.Table.EditorExportHover, ResMgr.Table.EditorExportHover, ResMgr.Table.EditorExportDisabled);
        }

        private void UpdateLayout()
        {
            this.SuspendLayout();
            // Caption labels and value labels get fixed sizes scaled for the current DPI, taken
            // from their 96-DPI sizes.
            this.lblFileDuration.Size = this.lblSelections.Size =
                this.lblVisibleRange.Size = this.lblRange.Size = DpiProcessor.GetScaledSize(92, 24);
            this.lblTotalDuration.Size = this.lblBegin.Size = this.lblEnd.Size = this.lblDuration.Size =
                this.lblSelectionBegin.Size = this.lblSelectionEnd.Size = this.lblSelectionDuration.Size =
                this.lblRangeBegin.Size = this.lblRangeEnd.Size = this.lblRangeDuration.Size =
                this.lblExportAllDuration.Size = this.lblExportSelDuration.Size = DpiProcessor.GetScaledSize(108, 22);
            // Lays the menu buttons out from the right edge, inset by a scaled 4 pixels, in the
            // order Zoom, Tools, Edit, File, with a 1-pixel gap between them.
            int left = this.pnlTop.ClientRectangle.Width - DpiProcessor.GetScaledValue(4, ScaleXY.X);
            RoundButton[] btns = new RoundButton[] { this.btnZoom, this.btnTools, this.btnEdit, this.btnFile };
            foreach (RoundButton btn in btns)
            {
                btn.HPadding = DpiProcessor.GetScaledValue(12, ScaleXY.X);
                // The width is recomputed from the current text and padding, which is why the
                // layout must rerun after the language changes.
                btn.UpdateWidth();
                // With panel width 1020 and button width 89: Zoom goes at 927, the next edge
                // becomes 926, and Tools goes at 837.
                btn.Left = left - btn.Width;
                left -= 1 + btn.Width;
            }
            this.btnLoadFile.HPadding = DpiProcessor.GetScaledValue(20, ScaleXY.X);
            this.btnLoadFile.UpdateWidth();
            this.lblPlayerPosition.Size = DpiProcessor.GetScaledSize(92, 24);
            this.lnkFileExported.MaximumSize = DpiProcessor.GetScaledSize(400, 24);
            this.ResumeLayout();
        }

        private void OnLanguageChanged()
        {
            this.Text = Lang.Get("EditorTitle");
            this.btnLoadFile.CustomText = Lang.Get("EditorLoadAudioFile");
            this.btnFile.CustomText = Lang.Get("File");
            this.btnEdit.CustomText = Lang.Get("Edit");
            this.btnTools.CustomText = Lang.Get("Tools");
            this.btnZoom.CustomText = Lang.Get("EditormenuZoom");
            this.lblPosition.Text = Lang.Get("EditorPostions");
            this.lblFileDuration.Text = Lang.Get("EditorSoundDuration");
            this.lblBegin.Text = Lang.Get("EditorBegin");
            this.lblEnd.Text = Lang.Get("EditorEnd");
            this.lblDuration.Text = Lang.Get("EditorSoundDuration");
            this.lblSelections.Text = Lang.Get("EditorSelection");
            this.lblVisibleRange.Text = Lang.Get("EditorVisibleRange");
            this.lblExport.Text = Lang.Get("ExportTitle");
            this.lblRange.Text = Lang.Get("ExportRange");
            this.rbtnExportFull.Text = Lang.Get("ExportFull");
            this.rbtnExportSelection.Text = Lang.Get("ExportSelection");
            this.chkExportDetail.Text = Lang.Get("ShowDetails");
            this.btnPlayAll.TooltipText = Lang.Get("EditorPlayAll");
            this.btnPlaySelection.TooltipText = Lang.Get("EditorPlaySelection");
            this.btnStop.TooltipText = Lang.Get("Stop");
            // The tooltip fills the file name placeholder with "...", since no exported file is
            // known yet.
            this.btnExport.TooltipText = Lang.Get("EditorSoundExportedTo").Replace("[#FileName#]", "...");
            // New texts change button widths, so the layout is recomputed after every language
            // change, including the first call from the constructor.
            this.UpdateLayout();
        }

        #endregion Helper Methods
    }
}
