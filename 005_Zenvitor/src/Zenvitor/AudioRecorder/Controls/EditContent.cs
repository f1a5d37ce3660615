/*
 * Hosts an audio editor inside a WinForms content page. The page owns one
 * Zenvitor.AudioEditor.Editor that draws its waveform into picWave, and it drives that editor from
 * the top buttons, three drop-down menus, the bottom playback buttons and the export panel. Long
 * operations such as loading, editing and exporting go through EditorActionWithLoadingForm, which
 * starts the editor call and then shows a modal loading dialog. The editor and its player report
 * progress, state, durations, selection, visible range and available operations through events.
 * Each handler wraps its control updates in a MethodInvoker passed to SafeInvokeCallback, and so
 * updates labels, menu enablement and the shared playback flags. OnInitialize must run before the
 * editor is used, because it subscribes the handlers and calls editor.Init. OnFormClosing
 * unsubscribes them, stops playback and cleans up the editor.
 */
namespace Zenvitor.AudioRecorder.Controls
{
    using Zenvitor.AudioEditor;
    using Zenvitor.AudioRecorder;
    using Zenvitor.AudioRecorder.Data;
    using Zenvitor.AudioRecorder.Forms;
    using Zenvitor.AudioRecorder.Processors;
    using Zenvitor.AudioRecorder.Resource;
    using Zenvitor.CommUtilities;
    using Zenvitor.RecordAudio;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Linq;
    using System.Windows.Forms;

    /// <summary>
    /// Content page for the editor tab. BaseContent calls the OnInitialize and OnFormClosing
    /// overrides as its lifecycle hooks. Shared state lives in the private fields below and is
    /// changed mostly from the editor and player callbacks.
    /// </summary>
    public class EditContent : BaseContent
    {
        /// <summary>
        /// Counts timerNotify ticks since the last export notice. NotifyFileExported resets it to
        /// 0. The designer sets the timer interval to 1000 ms, so reaching 5 hides the notice after
        /// about five seconds.
        /// </summary>
        private int notifyTimerTickCount;
        /// <summary>
        /// True while the editor is Loading, Exporting or Decoding, and false again on Loaded or
        /// Exported. UpdateMenuItem reads it to enable "overwrite with sound file" only when no
        /// load or export is running.
        /// </summary>
        private bool loadingFile;
        /// <summary>
        /// Set only by OnPlayerStateChanged, and never true at the same time as playerPlayingSel.
        /// btnPlayAll_Click reads it to decide whether a click starts playback or pauses and
        /// resumes the current one.
        /// </summary>
        private bool playerPlayingAll;
        /// <summary>
        /// Counterpart of playerPlayingAll for playback of the selected section. When either mode
        /// starts, the handler clears the other flag.
        /// </summary>
        private bool playerPlayingSel;
        /// <summary>
        /// True only between a Paused state and the next play or stop state. The play buttons use
        /// it to choose Resume over Pause.
        /// </summary>
        private bool playerPaused;
        /// <summary>
        /// Backing store for SelectionDuration, in milliseconds as reported by
        /// EditorEventArgs.SelectionDurationMS. A value of 0 means there is no selection.
        /// </summary>
        private long selectionDuration;
        /// <summary>
        /// Backing store for FileObj. It is the loaded file after a load, and it is replaced by the
        /// exported file after each export.
        /// </summary>
        private FileRelatedObject fileObj;
        /// <summary>
        /// When true, every editor and player callback returns at once and touches no control.
        /// </summary>
        private bool formClosing;

        /// <summary>
        /// Owns the menus, timer and tooltip created with it, and Dispose releases them together.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private PanelEx pnlTop;
        private RoundButton btnEdit;
        private RoundButton btnTools;
        private RoundButton btnZoom;
        private RoundButton btnLoadFile;
        private PanelEx pnlWave;
        private PictureBox picWave;
        private PanelEx pnlBottom;
        private PictureBox picPlayTime;
        private PictureBox picExported;
        private LinkLabel lnkFileExported;
        private Label lblStatusProcess;
        private Label lblStatus;
        internal ImageButton btnExport;
        internal Label lblPlayerPosition;
        internal ImageButton btnPlayAll;
        internal ImageButton btnPlaySelection;
        internal ImageButton btnStop;
        private PanelEx pnlMiddle;
        private System.Windows.Forms.ContextMenuStrip editMenu;
        private ToolStripMenuItemEx tsmiCut;
        private ToolStripMenuItemEx tsmiCopy;
        private ToolStripMenuItemEx tsmiPasteAppend;
        private ToolStripMenuItemEx tsmiPasteInsert;
        private ToolStripMenuItemEx tsmiPasteMix;
        private ToolStripMenuItemEx tsmiDeleteSel;
        private ToolStripMenuItemEx tsmiReduceToSel;
        private ToolStripMenuItemEx tsmiSelectAll;
        private ToolStripMenuItemEx tsmiInvertSel;
        private System.Windows.Forms.ContextMenuStrip toolsMenu;
        private ToolStripMenuItemEx tsmiInsertSilence;
        private ToolStripMenuItemEx tsmiAppendSoundFile;
        private ToolStripMenuItemEx tsmiInsertSoundFile;
        private ToolStripMenuItemEx tsmiMixSoundFile;
        private ToolStripMenuItemEx tsmiOverwriteSoundFile;
        private System.Windows.Forms.ContextMenuStrip zoomMenu;
        private ToolStripMenuItemEx tsmiZoomToSel;
        private ToolStripMenuItemEx tsmiZoomToFull;
        private ToolStripMenuItemEx tsmiZoomIn;
        private ToolStripMenuItemEx tsmiZoomOut;
        private Timer timerNotify;
        private ToolTip toolTip;
        private Label lblTitle;
        private System.Windows.Forms.Panel pnlMiddleRight;
        internal Label lblExport;
        private CheckBox chkExportDetail;
        private RoundLabel lblExportSelDuration;
        private RoundLabel lblExportAllDuration;
        internal Label lblRange;
        /// <summary>
        /// Public so that other code can read or set the export range. ExportAudio exports the
        /// whole sound when this is checked.
        /// </summary>
        public RadioButton rbtnExportFull;
        public RadioButton rbtnExportSelection;
        private System.Windows.Forms.Panel pnlMiddleLeft;
        internal Label lblPosition;
        internal Label lblEnd;
        private ImageButton btnZoomOut;
        internal Label lblFileDuration;
        private ImageButton btnZoomIn;
        internal Label lblDuration;
        internal Label lblBegin;
        internal RoundLabel lblTotalDuration;
        internal RoundLabel lblRangeDuration;
        internal RoundLabel lblRangeEnd;
        internal RoundLabel lblRangeBegin;
        internal RoundLabel lblSelectionDuration;
        internal RoundLabel lblSelectionEnd;
        internal RoundLabel lblSelectionBegin;
        internal Label lblVisibleRange;
        internal Label lblSelections;



        /// <summary>
        /// Light grey pen for the one-pixel separator lines drawn by the panel Paint handlers. It
        /// lives for the life of the control.
        /// </summary>
        private readonly System.Drawing.Pen seperatorPen = new System.Drawing.Pen(Color.FromArgb(226, 226, 226));

        /// <summary>
        /// The logger is keyed on AudioEditorForm, so entries from this control appear under that
        /// logger name.
        /// </summary>
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(AudioEditorForm));

        /// <summary>
        /// The single editor this control drives. InitEditor binds it to picWave, and OnFormClosing
        /// calls its CleanUp.
        /// </summary>
        private Zenvitor.AudioEditor.Editor editor = new Zenvitor.AudioEditor.Editor();

        // detailed-export mode can change the name and dir of an exported file, so origianl file path should be held
        private string originalFilePath = "";

        /// <summary>
        /// Milliseconds of the current selection. The setter raises OnSelectionDurationChanged only
        /// when the value really changes. For example, going from 0 to 1500 enables the selection
        /// controls, while a second assignment of 1500 does nothing.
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
                    OnSelectionDurationChanged();
                }
            }
        }

        /// <summary>
        /// The file the page refers to for its title, the loading dialog and the exported-file
        /// link. Assigning a value that differs by != refreshes lnkFileExported.Enabled through
        /// OnFileObjChanged.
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
                    OnFileObjChanged();
                }
            }
        }

        /// <summary>
        /// Last availability snapshot received from the editor. It is stored before UpdateMenuItem
        /// applies it to the menu items.
        /// </summary>
        private EditorEventArgs LastEditorEventArgs { get; set; }

        /// <summary>
        /// InitializeComponent must run first because LoadVisualStyles and OnLanguageChanged write
        /// to the controls it creates. OnLanguageChanged also runs UpdateLayout once. The middle
        /// panel stays disabled until an editor Loaded state calls EnableItemsWhenFileLoaded(true).
        /// </summary>
        public EditContent()
        {
            InitializeComponent();
            LoadVisualStyles();
            OnLanguageChanged();

            this.lblTitle.Text = "";
            this.pnlMiddle.Enabled = false;
        }

        /// <summary>
        /// Wires the editor before any file can be loaded. It registers the config listener so the
        /// export folder follows later settings changes, and it puts placeholder zero times into
        /// the duration badges.
        /// </summary>
        public override void OnInitialize()
        {
            base.OnInitialize();

            InitEditor();
            AppConfig.PropertyChanged += OnAppConfigChanged;
            ResetDurationText();

            // Forces a repaint whenever the waveform box is resized, so the picture is redrawn at
            // the new size.
            this.picWave.SizeChanged += (c, e) =>
            {
                this.picWave.Refresh();
            };
        }

        /// <summary>
        /// Handlers are detached first, so that later editor or player events no longer reach this
        /// control. Only then are the editor cleaned up and the recording device stopped.
        /// </summary>
        public override void OnFormClosing()
        {
            base.OnFormClosing();

            UnInitEditor();
            this.editor.CleanUp();
            AppConfig.PropertyChanged -= OnAppConfigChanged;
            Zenvitor.RecordAudio.RecAudio.StopDevice();
        }

        /// <summary>
        /// Hooked here rather than in the constructor, so that each later resize re-runs
        /// UpdateLayout and re-centres the playback buttons and right-aligns the top buttons.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            this.SizeChanged += (c, g) =>
            {
                UpdateLayout();
            };
        }

        /// <summary>
        /// Draws the vertical separator along the left edge of the middle panel, over its full
        /// height.
        /// </summary>
        private void pnlMiddle_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.DrawLine(this.seperatorPen, 0, 0, 0, this.pnlMiddle.Height);
        }

        /// <summary>
        /// Draws the left edge and the top edge of the bottom panel. The top line stops at Width -
        /// 1 so that it ends on the last visible pixel.
        /// </summary>
        private void pnlBottom_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.DrawLine(this.seperatorPen, 0, 0, 0, this.pnlBottom.Height);
            e.Graphics.DrawLine(this.seperatorPen, 0, 0, this.pnlBottom.Width - 1, 0);
        }

        /// <summary>
        /// The statistics panel takes three fifths of the middle panel, and the export panel,
        /// docked Fill, takes the rest. For example, a width of 888 gives 888*3/5 = 532 in integer
        /// arithmetic, which leaves 356 for the export side.
        /// </summary>
        private void pnlMiddle_SizeChanged(object sender, EventArgs e)
        {
            this.pnlMiddleLeft.Width = this.pnlMiddle.Width * 3 / 5;
       }

        /// <summary>
        /// Only a path that exists replaces FileObj and starts a load. File.Exists returns false
        /// for null or empty strings, so a cancelled browse keeps the current file.
        /// </summary>
        private void btnLoadFile_RegionClick(object sender, EventArgs e)
        {
            string path = Zenvitor.AudioEditor.Editor.BrowseFile();
            if (System.IO.File.Exists(path))
            {
                this.FileObj = new FileRelatedObject(path);
                LoadFile();
            }
        }

        /// <summary>
        /// Acts as a toggle. While play-all is active, each click pauses or resumes; otherwise the
        /// click starts playing the whole sound. The flags change only when the player later raises
        /// onStateChanged, not here.
        /// </summary>
        private void btnPlayAll_Click(object sender, EventArgs e)
        {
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

        /// <summary>
        /// Same toggle for the selected section. If play-all is running, the click starts selection
        /// playback, and the Paused branch is not used because playerPlayingSel is still false.
        /// </summary>
        private void btnPlaySelection_Click(object sender, EventArgs e)
        {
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

        /// <summary>
        /// The resulting Stopped state resets the flags and button images through
        /// OnPlayerStateChanged.
        /// </summary>
        private void btnStop_Click(object sender, EventArgs e)
        {
            this.editor.Player.Stop();
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            ExportAudio();
        }

        /// <summary>
        /// A failed cancel is logged and not rethrown, so the page stays usable.
        /// </summary>
        private void btnExportCancel_Click(object sender, EventArgs e)
        {
            try
            {
                this.editor.ExportCancel();
                this.log.InfoFormat("Exporting canceled.");
            }
            catch (Exception ex)
            {
                this.log.ErrorFormat("Failed to cancel export, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Keeps the percentage label placed just after the status text, which auto-sizes as its
        /// text changes.
        /// </summary>
        private void lblStatus_SizeChanged(object sender, EventArgs e)
        {
            lblStatusProcess.Left = lblStatus.Right;
        }

        /// <summary>
        /// Enables only the duration badge that belongs to the checked range, so the unused one
        /// appears greyed out.
        /// </summary>
        private void rbtnExportFull_CheckedChanged(object sender, EventArgs e)
        {
            lblExportAllDuration.Enabled = this.rbtnExportFull.Checked;
        }

        private void rbtnExportSelection_CheckedChanged(object sender, EventArgs e)
        {
            lblExportSelDuration.Enabled = this.rbtnExportSelection.Checked;
        }

        private void btnZoomIn_Click(object sender, EventArgs e)
        {
            this.editor.ZoomIn();
        }

        private void btnZoomOut_Click(object sender, EventArgs e)
        {
            this.editor.ZoomOut();
        }

        /// <summary>
        /// After an export FileObj points at the exported file, so this opens its folder. The
        /// null-conditional operators pass nulls when no file is set.
        /// </summary>
        private void lnkFileExported_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            FileDirectoryProcessor.OpenDirectory(this.FileObj?.Directory, this.FileObj?.FullPath);
        }

        private void lnkFileExported_MouseEnter(object sender, EventArgs e)
        {
            // Both colours are set together so that the link keeps the same hover colour after it
            // has been visited.
            lnkFileExported.LinkColor = lnkFileExported.VisitedLinkColor = ResMgr.Table.LinkHoverColor;
        }

        private void lnkFileExported_MouseLeave(object sender, EventArgs e)
        {
            lnkFileExported.LinkColor = lnkFileExported.VisitedLinkColor = ResMgr.Table.LinkNormalColor;
        }

        /// <summary>
        /// Hides the exported-file icon and link on the fifth tick, about five seconds after
        /// NotifyFileExported starts the timer, and stops the timer so the count does not keep
        /// growing.
        /// </summary>
        private void timerNotify_Tick(object sender, EventArgs e)
        {
            this.notifyTimerTickCount++;

            if (this.notifyTimerTickCount >= 5)
            {
                this.timerNotify.Stop();
                this.picExported.Visible = this.lnkFileExported.Visible = false;
            }
        }

        /// <summary>
        /// Cut and the other content-changing edits run inside the loading dialog without a cancel
        /// option. Copy, select-all and zoom call the editor directly.
        /// </summary>
        private void tsmiCut_Click(object sender, EventArgs e)
        {
            EditorActionWithLoadingForm(() => { this.editor.Cut(); }, false, "cut");
        }

        private void tsmiCopy_Click(object sender, EventArgs e)
        {
            this.editor.Copy();
        }

        private void tsmiPasteAppend_Click(object sender, EventArgs e)
        {
            EditorActionWithLoadingForm(() => { this.editor.PasteInAppendMode(); }, false, "paste append");
        }

        private void tsmiPasteInsert_Click(object sender, EventArgs e)
        {
            EditorActionWithLoadingForm(() => { this.editor.PasteInInsertMode(); }, false, "paste insert");
        }

        private void tsmiPasteMix_Click(object sender, EventArgs e)
        {
            EditorActionWithLoadingForm(() => { this.editor.PasteInMixMode(); }, false, "paste mix");
        }

        private void tsmiDeleteSel_Click(object sender, EventArgs e)
        {
            EditorActionWithLoadingForm(() => { this.editor.DeleteSelectedSection(); }, false, "delete select");
        }

        private void tsmiReduceToSel_Click(object sender, EventArgs e)
        {
            EditorActionWithLoadingForm(() => { this.editor.ReduceToSelectedSection(); }, false, "reduce to sel");
        }

        private void tsmiSelectAll_Click(object sender, EventArgs e)
        {
            this.editor.SelectAll();
        }

        private void tsmiInvertSel_Click(object sender, EventArgs e)
        {
            this.editor.UnSelectAll();
        }

        /// <summary>
        /// lengthMS stays 0 when the dialog is cancelled, and any length that is not positive
        /// inserts nothing. The silence dialog is disposed before the edit starts, so the loading
        /// dialog never opens on top of it.
        /// </summary>
        private void tsmiInsertSilence_Click(object sender, EventArgs e)
        {
            long lengthMS = 0;
            using (AudioSilenceForm form = new AudioSilenceForm())
            {
                if (form.ShowDialog(this) == DialogResult.OK)
                {
                    lengthMS = form.SilenceLengthMS;
                }
            }

            if (lengthMS > 0)
            {
                EditorActionWithLoadingForm(() => { this.editor.InsertSilent(lengthMS); }, false, "insert silence");
            }
        }

        /// <summary>
        /// The same browse-and-check pattern is used by the three file-based tools below. An empty
        /// or missing path skips the action without a message.
        /// </summary>
        private void tsmiAppendSoundFile_Click(object sender, EventArgs e)
        {
            var path = Zenvitor.AudioEditor.Editor.BrowseFile();
            if (!string.IsNullOrEmpty(path) && System.IO.File.Exists(path))
            {
                EditorActionWithLoadingForm(() => { this.editor.AppendFile(path); }, false, "append sound file");
            }
        }

        private void tsmiInsertSoundFile_Click(object sender, EventArgs e)
        {
            var path = Zenvitor.AudioEditor.Editor.BrowseFile();
            if (!string.IsNullOrEmpty(path) && System.IO.File.Exists(path))
            {
                EditorActionWithLoadingForm(() => { this.editor.InsertFile(path); }, false, "insert sound file");
            }
        }

        private void tsmiMixSoundFile_Click(object sender, EventArgs e)
        {
            var path = Zenvitor.AudioEditor.Editor.BrowseFile();
            if (!string.IsNullOrEmpty(path) && System.IO.File.Exists(path))
            {
                EditorActionWithLoadingForm(() => { this.editor.MixFile(path); }, false, "mix sound file");
            }
        }

        /// <summary>
        /// Loads the chosen file straight into the editor. FileObj and originalFilePath stay as
        /// they were, so the title and the default export name still come from the earlier file
        /// until an export replaces FileObj.
        /// </summary>
        private void tsmiOverwriteSoundFile_Click(object sender, EventArgs e)
        {
            var path = Zenvitor.AudioEditor.Editor.BrowseFile();
            if (!string.IsNullOrEmpty(path) && System.IO.File.Exists(path))
            {
                EditorActionWithLoadingForm(() => { this.editor.LoadFile(path); }, false, "ovride sound file");
            }
        }

        private void tsmiZoomToSel_Click(object sender, EventArgs e)
        {
            this.editor.ZoomToSelection();
        }

        private void tsmiZoomToFull_Click(object sender, EventArgs e)
        {
            this.editor.ZoomToFull();
        }

        private void tsmiZoomIn_Click(object sender, EventArgs e)
        {
            this.editor.ZoomIn();
        }

        private void tsmiZoomOut_Click(object sender, EventArgs e)
        {
            this.editor.ZoomOut();
        }

        /// <summary>
        /// Each menu's Opened and Closed handlers set and clear the checked look of the button that
        /// opened it, so the button stays highlighted while its menu is shown.
        /// </summary>
        private void editMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            this.btnEdit.IsChecked = false;
        }

        private void editMenu_Opened(object sender, EventArgs e)
        {
            this.btnEdit.IsChecked = true;
        }

        private void toolsMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            this.btnTools.IsChecked = false;
        }

        private void toolsMenu_Opened(object sender, EventArgs e)
        {
            this.btnTools.IsChecked = true;
        }

        private void zoomMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            this.btnZoom.IsChecked = false;
        }

        private void zoomMenu_Opened(object sender, EventArgs e)
        {
            this.btnZoom.IsChecked = true;
        }

        /// <summary>
        /// Opens the menu at the button's bottom-left corner converted to screen coordinates,
        /// directly under the button.
        /// </summary>
        private void btnEdit_RegionClick(object sender, EventArgs e)
        {
            this.editMenu.Show(this.btnEdit.PointToScreen(new Point(0, this.btnEdit.Height)));
        }

        private void btnTools_RegionClick(object sender, EventArgs e)
        {
            this.toolsMenu.Show(this.btnTools.PointToScreen(new Point(0, this.btnTools.Height)));
        }

        private void btnZoom_RegionClick(object sender, EventArgs e)
        {
            this.zoomMenu.Show(this.btnZoom.PointToScreen(new Point(0, this.btnZoom.Height)));
        }

        /// <summary>
        /// A null snapshot leaves every item unchanged. The overwrite item ignores the snapshot and
        /// depends only on loadingFile.
        /// </summary>
        private void UpdateMenuItem(EditorEventArgs e)
        {
            if (e != null)
            {
                tsmiCut.Enabled = e.IsCutAvailable;
                tsmiCopy.Enabled = e.IsCopyAvailable;
                tsmiPasteAppend.Enabled = e.IsPasteAppendModeAvailable;
                tsmiPasteInsert.Enabled = e.IsPasteInsertModeAvailable;
                tsmiPasteMix.Enabled = e.IsPasteMixModeAvailable;
                tsmiDeleteSel.Enabled = e.IsDeleteSelectionAvailable;
                tsmiReduceToSel.Enabled = e.IsReduceToSelectionAvailable;
                tsmiSelectAll.Enabled = e.IsSelectAllAvailable;
                tsmiInvertSel.Enabled = e.IsInvertSelectionAvailable;

                tsmiInsertSilence.Enabled = e.IsInsertSilenceAvailable;
                tsmiAppendSoundFile.Enabled = e.IsAppendFileAvailable;
                tsmiInsertSoundFile.Enabled = e.IsInsertFileAvailable;
                tsmiMixSoundFile.Enabled = e.IsMixFileAvailable;
                tsmiOverwriteSoundFile.Enabled = !this.loadingFile;

                tsmiZoomToSel.Enabled = e.IsZoomToSelectionAvailable;
                tsmiZoomToFull.Enabled = e.IsZoomToFullAvailable;
                tsmiZoomIn.Enabled = e.IsZoomInAvailable;
                tsmiZoomOut.Enabled = e.IsZoomOutAvailable;
            }
        }

        /// <summary>
        /// Handlers are attached before Init binds the editor to picWave, so no event from Init
        /// onward is missed. The export folder is taken from AppConfig here, and OnAppConfigChanged
        /// keeps it current afterwards.
        /// </summary>
        private void InitEditor()
        {
            this.editor.onProcessChanged += OnEditorProcessChanged;
            this.editor.onStateChanged += OnEditorStateChanged;
            this.editor.onDurationChanged += OnEditorDurationChanged;
            this.editor.onDisplayRangeChanged += OnEditorDisplayRangeChanged;
            this.editor.onSelectionChanged += OnEditorSelectionChanged;
            this.editor.onOperateAvailableChanged += OnEditorOperateAvailableChanged;

            this.editor.Player.onStateChanged += OnPlayerStateChanged;
            this.editor.Player.onPositionChanged += OnPlayerPositionChanged;

            this.editor.Init(this.picWave, null, null);
            Zenvitor.AudioEditor.Editor.ExportFolder = AppConfig.EditorOutputDir;
        }

        /// <summary>
        /// Mirror of InitEditor: every subscription made there is removed here. Playback is then
        /// stopped directly, so the player is halted even though its state events are no longer
        /// handled.
        /// </summary>
        private void UnInitEditor()
        {
            this.editor.onProcessChanged -= OnEditorProcessChanged;
            this.editor.onStateChanged -= OnEditorStateChanged;
            this.editor.onDurationChanged -= OnEditorDurationChanged;
            this.editor.onDisplayRangeChanged -= OnEditorDisplayRangeChanged;
            this.editor.onSelectionChanged -= OnEditorSelectionChanged;
            this.editor.onOperateAvailableChanged -= OnEditorOperateAvailableChanged;

            this.editor.Player.onStateChanged -= OnPlayerStateChanged;
            this.editor.Player.onPositionChanged -= OnPlayerPositionChanged;

            this.editor.Player.Stop();
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnEditorProcessChanged(Editor sender, int process)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.lblStatusProcess.Text = process + "%";
                if (process >= 100)
                {
                    this.lblStatusProcess.Visible = false;
                }
            };
            SafeInvokeCallback(method);
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnEditorStateChanged(Editor sender, EditorEventArgs e)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.log.DebugFormat("Editor state changed, {0}.", e.State.ToString());
                this.lblStatus.Text = GetEditorStateDescStr(e);
                switch (e.State)
                {
                    // Loading and exporting lock the file-dependent controls but keep the current
                    // selection.
                    case enumEditorState.Loading:
                    case enumEditorState.Exporting:
                        this.loadingFile = true;
                        EnableItemsWhenFileLoaded(false);
                        this.lblStatusProcess.Visible = true;
                        break;
                    // Decoding produces a fresh waveform. The selection is cleared to 0, which
                    // disables the selection controls only if it was non-zero, and the playback
                    // buttons return to their idle images.
                    case enumEditorState.Decoding:
                        this.loadingFile = true;
                        this.lblStatusProcess.Visible = true;
                        this.SelectionDuration = 0;
                        EnableItemsWhenFileLoaded(false);
                        EnableItemsWhenSelectionChanged(false);
                        ResetPlaybackItems(false);
                        break;
                    // Unlocks the controls and shows the file name once the waveform is ready.
                    case enumEditorState.Loaded:
                        this.loadingFile = false;
                        this.lblStatusProcess.Visible = false;
                        EnableItemsWhenFileLoaded(true);
                        SetTitle();
                        BehaviorData.AddCount("edit_import_done", 1);
                        break;
                    // FileObj switches to the exported file, so the title, the link and later
                    // loading dialogs refer to it. originalFilePath is not touched, so the next
                    // default export name still comes from the loaded file.
                    case enumEditorState.Exported:
                        this.loadingFile = false;
                        this.FileObj = new FileRelatedObject(e.ExportedFile);
                        EnableItemsWhenFileLoaded(true);
                        SetTitle();
                        NotifyFileExported();
                        BehaviorData.AddCount("edit_export_done", 1);
                        break;
                    // Every other state, including Failed, just hides the progress percentage.
                    default:
                        this.lblStatusProcess.Visible = false;
                        break;
                }
            };
            SafeInvokeCallback(method);
        }

        /// <summary>
        /// With no FileObj, the title is the translated "Editing" word followed by a space, and the
        /// tooltip is empty.
        /// </summary>
        private void SetTitle()
        {
            this.lblTitle.Text = string.Format("{0} {1}", Lang.Get("Editing"), this.FileObj?.FileName ?? "");
            toolTip.SetToolTip(this.lblTitle, this.FileObj?.FullPath ?? "");
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnEditorDurationChanged(Editor sender, EditorEventArgs e)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.lblExportAllDuration.Text = this.lblTotalDuration.Text = e.TotalDuration.Trim();
            };
            SafeInvokeCallback(method);
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnEditorDisplayRangeChanged(Editor sender, EditorEventArgs e)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.lblRangeBegin.Text = e.VisibleRangeBegin.Trim();
                this.lblRangeEnd.Text = e.VisibleRangeEnd.Trim();
                this.lblRangeDuration.Text = e.VisibleRangeDuration.Trim();
            };
            SafeInvokeCallback(method);
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnEditorSelectionChanged(Editor sender, EditorEventArgs e)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.lblSelectionBegin.Text = e.SelectionBegin.Trim();
                this.lblSelectionEnd.Text = e.SelectionEnd.Trim();
                this.lblSelectionDuration.Text = e.SelectionDuration.Trim();
                this.SelectionDuration = e.SelectionDurationMS;
                this.lblSelectionBegin.Text = e.SelectionBegin.Trim();
                this.lblSelectionEnd.Text = e.SelectionEnd.Trim();
                this.lblSelectionDuration.Text = e.SelectionDuration.Trim();
                this.lblExportSelDuration.Text = this.lblSelectionDuration.Text;
            };
            SafeInvokeCallback(method);
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnEditorOperateAvailableChanged(Editor sender, EditorEventArgs e)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.LastEditorEventArgs = e;
                UpdateMenuItem(this.LastEditorEventArgs);

                this.btnZoomIn.Enabled = e.IsZoomInAvailable;
                this.btnZoomOut.Enabled = e.IsZoomOutAvailable;
                this.btnExport.Enabled = e.IsExportAvailable;
                this.rbtnExportFull.Enabled = e.IsExportAvailable;
                this.rbtnExportSelection.Enabled = e.IsExportAvailable && e.SelectionDurationMS > 0;
            };
            SafeInvokeCallback(method);
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnPlayerStateChanged(enumPlayerState state)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                switch (state)
                {
                    // Starting whole playback while the selection was playing restores the
                    // selection button's play images and clears its flag, so at most one mode is
                    // marked as active.
                    case enumPlayerState.PlayAllSection:
                        this.playerPaused = false;
                        this.playerPlayingAll = true;
                        if (this.playerPlayingSel)
                        {
                            this.btnPlaySelection.SetImages(
                                ResMgr.Table.EditorPlaySelNormal,
                                ResMgr.Table.EditorPlaySelHover,
                                ResMgr.Table.EditorPlaySelDown);
                            this.playerPlayingSel = false;
                        }
                        this.btnPlayAll.SetImages(
                            ResMgr.Table.EditorPauseNormal,
                            ResMgr.Table.EditorPauseHover,
                            ResMgr.Table.EditorPauseDown);
                        this.btnStop.Enabled = true;
                        break;
                    // Mirror of the case above for selection playback.
                    case enumPlayerState.PlaySelectedSection:
                        this.playerPaused = false;
                        this.playerPlayingSel = true;
                        if (this.playerPlayingAll)
                        {
                            this.btnPlayAll.SetImages(
                                ResMgr.Table.EditorPlayAllNormal,
                                ResMgr.Table.EditorPlayAllHover,
                                ResMgr.Table.EditorPlayAllDown);
                            this.playerPlayingAll = false;
                        }
                        this.btnPlaySelection.SetImages(
                            ResMgr.Table.EditorPauseNormal,
                            ResMgr.Table.EditorPauseHover,
                            ResMgr.Table.EditorPauseDown);
                        this.btnStop.Enabled = true;
                        break;
                    // Only the active mode's button goes back to play images. Its playing flag
                    // stays set, so the next click on it calls Resume.
                    case enumPlayerState.Paused:
                        this.playerPaused = true;
                        if (this.playerPlayingAll)
                        {
                            this.btnPlayAll.SetImages(
                                ResMgr.Table.EditorPlayAllNormal,
                                ResMgr.Table.EditorPlayAllHover,
                                ResMgr.Table.EditorPlayAllDown);
                        }
                        else if (this.playerPlayingSel)
                        {
                            this.btnPlaySelection.SetImages(
                                ResMgr.Table.EditorPlaySelNormal,
                                ResMgr.Table.EditorPlaySelHover,
                                ResMgr.Table.EditorPlaySelDown);
                        }
                        break;
                    // Clears all three flags. Play selection stays enabled only if a selection
                    // exists, and stop is disabled.
                    case enumPlayerState.Stopped:
                        this.playerPaused = false;
                        this.playerPlayingAll = false;
                        this.playerPlayingSel = false;
                        ResetPlaybackItems(this.SelectionDuration > 0);
                        break;
                }
            };
            SafeInvokeCallback(method);
        }

        // called from a newly created thread, not the main thread, beware of thread access
        private void OnPlayerPositionChanged(long positionLong, string positionString)
        {
            if (this.formClosing)
            {
                return;
            }

            MethodInvoker method = () =>
            {
                this.lblPlayerPosition.Text = positionString.Trim();
            };
            SafeInvokeCallback(method);
        }

        /// <summary>
        /// Any selection longer than 0 ms enables the selection controls; 0 disables them and
        /// forces the full export range.
        /// </summary>
        private void OnSelectionDurationChanged()
        {
            EnableItemsWhenSelectionChanged(this.SelectionDuration > 0);
        }

        /// <summary>
        /// The exported-file link can be clicked only while a file is set.
        /// </summary>
        private void OnFileObjChanged()
        {
            this.lnkFileExported.Enabled = this.FileObj != null;
        }

        /// <summary>
        /// Only the output directory setting matters here; changes to other properties are ignored.
        /// </summary>
        private void OnAppConfigChanged(string propertyName)
        {
            if (propertyName == "EditorOutputDir")
            {
                Zenvitor.AudioEditor.Editor.ExportFolder = AppConfig.EditorOutputDir;
            }
        }

        // BUG-16624 remember origianl file path in case of detailed-export
        // it also applied to the usage of FileObj-load and export
        private void LoadFile()
        {
            // Does nothing when no file is set or the file no longer exists on disk.
            if (this.FileObj == null || !System.IO.File.Exists(this.FileObj.FullPath))
            {
                return;
            }

            // Loading is the only action here whose dialog offers cancel.
            EditorActionWithLoadingForm(() =>
            {
                this.editor.LoadFile(this.FileObj.FullPath);
            }, true, "loading file");

            // Recorded after the load attempt. Failures inside the action are logged and swallowed
            // by EditorActionWithLoadingForm, so the path is stored even then.
            this.originalFilePath = this.FileObj.FullPath;
            BehaviorData.AddCount("edit_import_used", 1);
        }

        /// <summary>
        /// Exports the whole sound or the selection. The trial check comes first and may end the
        /// export. An empty output path means the user cancelled the details dialog.
        /// </summary>
        private void ExportAudio()
        {
            if (!TrialReminderForm.WarnTrial(this.FindForm(), true, 0, false))
            {
                return;
            }

            // The source path is passed only while a file is set; otherwise naming starts from an
            // empty string.
            var outputFile = GetOuptputFilePath(this.FileObj != null ? this.originalFilePath : "");
            if (string.IsNullOrEmpty(outputFile))
            {
                return;
            }

            this.log.InfoFormat("Exporting file, {0}.", outputFile);
            EditorActionWithLoadingForm(() =>
            {
                // If the selection option is checked with no selection, neither branch calls
                // Export. EnableItemsWhenSelectionChanged normally prevents this by re-checking
                // the full option whenever the selection drops to 0.
                if (this.rbtnExportFull.Checked)
                {
                    this.editor.Export(GetExportFormat(), GetExportQuality(), enumExportRange.All, outputFile);
                }
                else if (this.rbtnExportSelection.Checked && this.SelectionDuration > 0)
                {
                    this.editor.Export(GetExportFormat(), GetExportQuality(), enumExportRange.Selection, outputFile);
                }
            }, false, "export file", new FileRelatedObject(outputFile));
            BehaviorData.AddCount("edit_export_used", 1);
        }

        // show the export detail dialog box if the user selected it,
        // or save the file to the default output path
        private string GetOuptputFilePath(string orignalFile)
        {
            if (this.chkExportDetail.Checked)
            {
                using (AudioExportForm form = new AudioExportForm())
                {
                    form.FilePath = orignalFile;
                    if (form.ShowDialog(this) != DialogResult.OK)
                    {
                        return "";
                    }

                    return form.FilePath;
                }
            }

            try
            {
                var filetitle = FileDirectoryProcessor.GetFileTitle(orignalFile);
                var exportext = AppConfig.EditorOutputFormat.ToLower();
                return Zenvitor.CommUtilities.Utils.GetNoDuplicateName(System.IO.Path.Combine(AppConfig.EditorOutputDir, $"{filetitle}.{exportext}"));
            }
            catch (Exception e)
            {
                // On any error the method logs it and falls back to returning the source path
                // unchanged.
                this.log.ErrorFormat("Error in get default output path, {0}, {1}.", orignalFile, e.Message);
            }
            return orignalFile;
        }

        /// <summary>
        /// Several finished states (Idle, Loaded, Editted, Exported) share the idle text. Failed
        /// shows the editor's own error message, and an enum value not listed shows its name.
        /// </summary>
        private string GetEditorStateDescStr(EditorEventArgs e)
        {
            switch (e.State)
            {
                case enumEditorState.Unknown:
                    return "";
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
                default:
                    return e.State.ToString();
            }
        }

        /// <summary>
        /// "MP3" is accepted at once. Any other value must match an entry of Editor.ExportFormats
        /// exactly; the comparison is case-sensitive, so a value differing only in case counts as
        /// unsupported. An unsupported value is rewritten to "MP3" in AppConfig.
        /// </summary>
        private string GetExportFormat()
        {
            if (AppConfig.EditorOutputFormat == "MP3")
            {
                return AppConfig.EditorOutputFormat;
            }

            bool needCorrect = true;
            foreach (string format in Zenvitor.AudioEditor.Editor.ExportFormats)
            {
                if (format == AppConfig.EditorOutputFormat)
                {
                    needCorrect = false;
                    break;
                }
            }
            if (needCorrect)
            {
                AppConfig.EditorOutputFormat = "MP3";
            }
            return AppConfig.EditorOutputFormat;
        }

        /// <summary>
        /// Maps the Standard, High and Low settings to the medium, best and low qualities. Any
        /// other value, including null, is reset to Standard and yields medium.
        /// </summary>
        private enumExportQuality GetExportQuality()
        {
            if (AppConfig.EditorOutputQuality == "Standard")
            {
                return enumExportQuality.medium;
            }
            else if (AppConfig.EditorOutputQuality == "High")
            {
                return enumExportQuality.best;
            }
            else if (AppConfig.EditorOutputQuality == "Low")
            {
                return enumExportQuality.low;
            }

            AppConfig.EditorOutputQuality = "Standard";
            return enumExportQuality.medium;
        }

        /// <summary>
        /// Play selection also needs a positive selection, so enabling after a load with no
        /// selection still leaves it off.
        /// </summary>
        private void EnableItemsWhenFileLoaded(bool enabled)
        {
            this.btnLoadFile.Enabled = enabled;
            this.pnlMiddle.Enabled = enabled;
            this.btnPlayAll.Enabled = enabled;
            this.btnPlaySelection.Enabled = enabled && this.SelectionDuration > 0;
        }

        /// <summary>
        /// Depends on btnPlayAll.Enabled, so the selection controls stay off while no file is
        /// loaded. With no selection, the full export range is checked again.
        /// </summary>
        private void EnableItemsWhenSelectionChanged(bool enable)
        {
            this.btnPlaySelection.Enabled = this.btnPlayAll.Enabled && enable;
            this.rbtnExportSelection.Enabled = this.btnPlaySelection.Enabled && enable;
            if (this.SelectionDuration <= 0)
            {
                this.rbtnExportFull.Checked = true;
            }
        }

        /// <summary>
        /// Puts both play buttons back to their play images, clears the three flags and disables
        /// stop. Play selection is enabled only when hasSelection is true.
        /// </summary>
        private void ResetPlaybackItems(bool hasSelection)
        {
            this.playerPaused = this.playerPlayingAll = this.playerPlayingSel = false;
            this.btnPlayAll.SetImages(
                ResMgr.Table.EditorPlayAllNormal,
                ResMgr.Table.EditorPlayAllHover,
                ResMgr.Table.EditorPlayAllDown);
            this.btnPlaySelection.SetImages(
                ResMgr.Table.EditorPlaySelNormal,
                ResMgr.Table.EditorPlaySelHover,
                ResMgr.Table.EditorPlaySelDown);
            this.btnPlaySelection.Enabled = hasSelection;
            this.btnStop.Enabled = false;
        }

        /// <summary>
        /// Shows the exported path as a link with a tooltip and starts the roughly five-second
        /// display timer. Layout is suspended while the link and icon are moved.
        /// </summary>
        private void NotifyFileExported()
        {
            if (this.FileObj != null)
            {
                this.lnkFileExported.Text = this.FileObj.FullPath;
                this.lnkFileExported.Enabled = true;
                toolTip.SetToolTip(this.lnkFileExported, this.FileObj.FullPath);

                this.SuspendLayout();
                var sx = DpiProcessor.GetScaledValue(8, ScaleXY.X);
                // Right-aligns the link with a scaled 8-pixel margin and puts the icon just to its
                // left. For example, a panel width of 888, a margin of 8 and a link width of 200
                // give a link Left of 680 and an icon Left of 664.
                lnkFileExported.Left = this.pnlBottom.ClientRectangle.Width - sx - this.lnkFileExported.Width;
                this.picExported.Left = lnkFileExported.Left - this.picExported.Width;
                this.picExported.Visible = this.lnkFileExported.Visible = true;

                this.notifyTimerTickCount = 0;
                this.timerNotify.Start();
                this.ResumeLayout();
            }
        }

        /// <summary>
        /// Puts a zero time of the form hh:mm:ss.fff into every duration badge before any file is
        /// loaded.
        /// </summary>
        private void ResetDurationText()
        {
            this.lblSelectionBegin.Text = this.lblSelectionEnd.Text = this.lblSelectionDuration.Text = "00:00:00.000";
            this.lblRangeBegin.Text = this.lblRangeEnd.Text = this.lblRangeDuration.Text = "00:00:00.000";
            this.lblTotalDuration.Text = this.lblRangeDuration.Text = "00:00:00.000";
            this.lblExportAllDuration.Text = this.lblExportSelDuration.Text = "00:00:00.000";
        }

        /// <summary>
        /// Configures the loading dialog, starts the action, then blocks in the modal ShowDialog. A
        /// call that completes synchronously finishes before the dialog appears. Any exception from
        /// the action or the dialog is logged with desc and the current file path and is not
        /// rethrown. fo replaces FileObj as the dialog's file when given.
        /// </summary>
        private void EditorActionWithLoadingForm(Action act, bool canCancel, string desc, FileRelatedObject fo = null)
        {
            using (AudioLoadingForm form = new AudioLoadingForm())
            {
                try
                {
                    form.FileObject = fo != null ? fo : this.FileObj;
                    form.RelatedEditor = editor;
                    form.EnableCancel = canCancel;
                    act.Invoke();
                    form.ShowDialog(this);
                }
                catch (Exception e)
                {
                    this.log.ErrorFormat("Error in {0}: {1}, {2}.", desc, this.FileObj?.FullPath, e.Message);
                }
            }
        }

        private void LoadVisualStyles()
        {
            this.lblPlayerPosition.Font = Fonts.Font14;
            this.BackColor = ResMgr.Table.MainWinHeaderBackColor;
            this.ForeColor = ResMgr.Table.ContentForeColor;

            this.pnlTop.BackColor = ResMgr.Table.ContentHighlightColor;
            // Runs from the constructor, before OnInitialize calls editor.Init, so the editor has
            // its scroll bar margins before it is bound to picWave.
            this.editor.ScrollbarBottomMargin = this.editor.ScrollbarTopMargin = DpiProcessor.GetScaledValue(16, ScaleXY.Y);

            this.lnkFileExported.VisitedLinkColor = this.lnkFileExported.LinkColor = ResMgr.Table.LinkNormalColor;
            this.lnkFileExported.ActiveLinkColor = ResMgr.Table.LinkHoverColor;

            this.picExported.Image = ResMgr.Table.AudioExported;
            this.btnLoadFile.Image = ResMgr.Table.EditorLoadFile;
            this.btnEdit.Image = ResMgr.Table.EditorEdit;
            this.btnTools.Image = ResMgr.Table.EditorTool;
            this.btnZoom.Image = ResMgr.Table.EditorZoom;

            this.rbtnExportFull.ForeColor = this.rbtnExportSelection.ForeColor = ResMgr.Table.ContentForeColor;

            this.btnZoomIn.SetImages(
                ResMgr.Table.EditorZoomInNormal,
                ResMgr.Table.EditorZoomInHover,
                ResMgr.Table.EditorZoomInDown);
            this.btnZoomOut.SetImages(
                ResMgr.Table.EditorZoomOutNormal,
                ResMgr.Table.EditorZoomOutHover,
                ResMgr.Table.EditorZoomOutDown);

            this.picPlayTime.Image = ResMgr.Table.EditorPlayTime;
            this.btnPlayAll.SetImages(
                ResMgr.Table.EditorPlayAllNormal,
                ResMgr.Table.EditorPlayAllHover,
                ResMgr.Table.EditorPlayAllDown,
                ResMgr.Table.EditorPlayAllDisabled);
            this.btnPlaySelection.SetImages(
                ResMgr.Table.EditorPlaySelNormal,
                ResMgr.Table.EditorPlaySelHover,
                ResMgr.Table.EditorPlaySelDown,
                ResMgr.Table.EditorPlaySelDisabled);
            this.btnStop.SetImages(
                ResMgr.Table.EditorStopNormal,
                ResMgr.Table.EditorStopHover,
                ResMgr.Table.EditorStopDown,
                ResMgr.Table.EditorStopDisabled);
            this.btnExport.SetImages(
                ResMgr.Table.EditorExportNormal,
                ResMgr.Table.EditorExportHover,
                ResMgr.Table.EditorExportHover,
                ResMgr.Table.EditorExportDisabled);

            // The three menus share one renderer instance.
            this.editMenu.Renderer = this.zoomMenu.Renderer = this.toolsMenu.Renderer = new ContentMenuRender();
        }

        /// <summary>
        /// Re-positions DPI-scaled controls after a resize or a language change, with layout
        /// suspended so each move does not trigger its own layout pass.
        /// </summary>
        private void UpdateLayout()
        {
            this.SuspendLayout();

            // left-bottom section
            this.lblFileDuration.Size = this.lblRange.Size = this.lblVisibleRange.Size = this.lblSelections.Size = DpiProcessor.GetScaledSize(92, 24);

            this.lblTotalDuration.Size = this.lblBegin.Size = this.lblEnd.Size =
                this.lblDuration.Size = this.lblSelectionBegin.Size = this.lblSelectionEnd.Size =
                this.lblSelectionDuration.Size = this.lblRangeBegin.Size = this.lblRangeEnd.Size =
                this.lblRangeDuration.Size = this.lblExportAllDuration.Size = this.lblExportSelDuration.Size =
                DpiProcessor.GetScaledSize(108, 22);

            // top section
            var sx = DpiProcessor.GetScaledValue(4, ScaleXY.X);
            // The top buttons are laid out right to left from the panel width minus a scaled 16
            // pixels, with 4-pixel gaps: Zoom rightmost, then Tools, Edit and Load file. For
            // example, if scaling leaves values unchanged, a width of 888 and button widths of 89
            // put Zoom at Left 783 and Tools at 690.
            var sumWi = this.pnlTop.ClientRectangle.Width - DpiProcessor.GetScaledValue(16, ScaleXY.X);

            var buttons = new RoundButton[] { this.btnZoom, this.btnTools, this.btnEdit, this.btnLoadFile };
            foreach (var button in buttons)
            {
                button.HPadding = DpiProcessor.GetScaledValue(12, ScaleXY.X);
                // The width is recomputed from the current text before positioning, so translated
                // labels of any length fit.
                button.UpdateWidth();
                button.Left = sumWi - button.Width;
                sumWi -= sx + button.Width;
            }

            // bottom section
            this.lblPlayerPosition.Size = DpiProcessor.GetScaledSize(92, 24);
            this.lnkFileExported.MaximumSize = DpiProcessor.GetScaledSize(400, 24);
            // The gap between the playback buttons grows with the control width relative to 880.
            // For example, a width of 1760 doubles the scaled 16 to 32; integer truncation
            // applies.
            sx = (int)(DpiProcessor.GetScaledValue(16, ScaleXY.X) * (float)this.Width / 880);
            // Play all is centred. Play selection sits one gap to its left, and stop and export
            // follow one gap apart to its right.
            this.btnPlayAll.Left = (this.Width - this.btnPlayAll.Width) / 2;
            this.btnPlaySelection.Left = this.btnPlayAll.Left - sx - this.btnPlaySelection.Width;
            this.btnStop.Left = this.btnPlayAll.Right + sx;
            this.btnExport.Left = this.btnStop.Right + sx;

            // The position label sits two gaps left of play selection and is centred vertically on
            // the clock icon, which is then placed directly left of it.
            this.lblPlayerPosition.Location = new Point(
                this.btnPlaySelection.Left - sx * 2 - this.lblPlayerPosition.Width,
                this.picPlayTime.Top + (this.picPlayTime.Height - this.lblPlayerPosition.Height) / 2);

            this.picPlayTime.Left = this.lblPlayerPosition.Left - this.picPlayTime.Width;

            this.ResumeLayout();
        }

        /// <summary>
        /// Applies translated texts to labels, buttons, tooltips and menu items. It ends with
        /// UpdateLayout because new texts change the widths of the top buttons.
        /// </summary>
        private void OnLanguageChanged()
        {
            this.Text = Lang.Get("EditorTitle");
            this.btnLoadFile.CustomText = Lang.Get("EditorLoadAudioFile");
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
            // The export tooltip template's file-name placeholder is replaced by "..." because no
            // file name is known yet.
            this.btnExport.TooltipText = Lang.Get("EditorSoundExportedTo").Replace("[#FileName#]", "...");

            this.tsmiCut.Text = Lang.Get("Cut");
            this.tsmiCopy.Text = Lang.Get("Copy");
            this.tsmiPasteAppend.Text = Lang.Get("EditormenuAppend");
            this.tsmiPasteInsert.Text = Lang.Get("EditormenuInsert");
            this.tsmiPasteMix.Text = Lang.Get("EditormenuMix");
            this.tsmiDeleteSel.Text = Lang.Get("EditormenuDelete");
            this.tsmiReduceToSel.Text = Lang.Get("EditormenuReduce");
            this.tsmiSelectAll.Text = Lang.Get("SelectAll");
            this.tsmiInvertSel.Text = Lang.Get("EditormenuInvertSelection");

            this.tsmiInsertSilence.Text = Lang.Get("EditormenuInsertSilence");
            this.tsmiAppendSoundFile.Text = Lang.Get("EditormenuAppendSound");
            this.tsmiInsertSoundFile.Text = Lang.Get("EditormenuInsertSound");
            this.tsmiMixSoundFile.Text = Lang.Get("EditormenuMixSound");
            this.tsmiOverwriteSoundFile.Text = Lang.Get("EditormenuOverwrite");

            this.tsmiZoomToSel.Text = Lang.Get("EditormenuZoomToSelection");
            this.tsmiZoomToFull.Text = Lang.Get("EditormenuZoomToFull");
            this.tsmiZoomIn.Text = Lang.Get("EditormenuZoomIn");
            this.tsmiZoomOut.Text = Lang.Get("EditormenuZoomOut");

            UpdateLayout();
        }

        #region Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components holds the three menus, the timer and the tooltip, so disposing it
            // releases them together with the control.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlTop = new Controls.PanelEx();
            this.lblTitle = new System.Windows.Forms.Label();
            this.btnEdit = new Controls.RoundButton();
            this.btnTools = new Controls.RoundButton();
            this.btnZoom = new Controls.RoundButton();
            this.btnLoadFile = new Controls.RoundButton();
            this.pnlWave = new Controls.PanelEx();
            this.picWave = new System.Windows.Forms.PictureBox();
            this.pnlBottom = new Controls.PanelEx();
            this.picPlayTime = new System.Windows.Forms.PictureBox();
            this.picExported = new System.Windows.Forms.PictureBox();
            this.lnkFileExported = new System.Windows.Forms.LinkLabel();
            this.lblStatusProcess = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.btnExport = new Controls.ImageButton();
            this.lblPlayerPosition = new System.Windows.Forms.Label();
            this.btnPlayAll = new Controls.ImageButton();
            this.btnPlaySelection = new Controls.ImageButton();
            this.btnStop = new Controls.ImageButton();
            this.pnlMiddle = new Controls.PanelEx();
            this.pnlMiddleRight = new System.Windows.Forms.Panel();
            this.lblExport = new System.Windows.Forms.Label();
            this.chkExportDetail = new System.Windows.Forms.CheckBox();
            this.lblExportSelDuration = new Controls.RoundLabel();
            this.lblExportAllDuration = new Controls.RoundLabel();
            this.lblRange = new System.Windows.Forms.Label();
            this.rbtnExportFull = new System.Windows.Forms.RadioButton();
            this.rbtnExportSelection = new System.Windows.Forms.RadioButton();
            this.pnlMiddleLeft = new System.Windows.Forms.Panel();
            this.lblPosition = new System.Windows.Forms.Label();
            this.lblEnd = new System.Windows.Forms.Label();
            this.btnZoomOut = new Controls.ImageButton();
            this.lblFileDuration = new System.Windows.Forms.Label();
            this.btnZoomIn = new Controls.ImageButton();
            this.lblDuration = new System.Windows.Forms.Label();
            this.lblBegin = new System.Windows.Forms.Label();
            this.lblTotalDuration = new Controls.RoundLabel();
            this.lblRangeDuration = new Controls.RoundLabel();
            this.lblRangeEnd = new Controls.RoundLabel();
            this.lblRangeBegin = new Controls.RoundLabel();
            this.lblSelectionDuration = new Controls.RoundLabel();
            this.lblSelectionEnd = new Controls.RoundLabel();
            this.lblSelectionBegin = new Controls.RoundLabel();
            this.lblVisibleRange = new System.Windows.Forms.Label();
            this.lblSelections = new System.Windows.Forms.Label();
            this.editMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiCut = new Controls.ToolStripMenuItemEx();
            this.tsmiCopy = new Controls.ToolStripMenuItemEx();
            this.tsmiPasteAppend = new Controls.ToolStripMenuItemEx();
            this.tsmiPasteInsert = new Controls.ToolStripMenuItemEx();
            this.tsmiPasteMix = new Controls.ToolStripMenuItemEx();
            this.tsmiDeleteSel = new Controls.ToolStripMenuItemEx();
            this.tsmiReduceToSel = new Controls.ToolStripMenuItemEx();
            this.tsmiSelectAll = new Controls.ToolStripMenuItemEx();
            this.tsmiInvertSel = new Controls.ToolStripMenuItemEx();
            this.toolsMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiInsertSilence = new Controls.ToolStripMenuItemEx();
            this.tsmiAppendSoundFile = new Controls.ToolStripMenuItemEx();
            this.tsmiInsertSoundFile = new Controls.ToolStripMenuItemEx();
            this.tsmiMixSoundFile = new Controls.ToolStripMenuItemEx();
            this.tsmiOverwriteSoundFile = new Controls.ToolStripMenuItemEx();
            this.zoomMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiZoomToSel = new Controls.ToolStripMenuItemEx();
            this.tsmiZoomToFull = new Controls.ToolStripMenuItemEx();
            this.tsmiZoomIn = new Controls.ToolStripMenuItemEx();
            this.tsmiZoomOut = new Controls.ToolStripMenuItemEx();
            this.timerNotify = new System.Windows.Forms.Timer(this.components);
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.pnlTop.SuspendLayout();
            this.pnlWave.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picWave)).BeginInit();
            this.pnlBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPlayTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picExported)).BeginInit();
            this.pnlMiddle.SuspendLayout();
            this.pnlMiddleRight.SuspendLayout();
            this.pnlMiddleLeft.SuspendLayout();
            this.editMenu.SuspendLayout();
            this.toolsMenu.SuspendLayout();
            this.zoomMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTop
            // 
            this.pnlTop.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(191)))), ((int)(((byte)(213)))));
            this.pnlTop.Controls.Add(this.lblTitle);
            this.pnlTop.Controls.Add(this.btnEdit);
            this.pnlTop.Controls.Add(this.btnTools);
            this.pnlTop.Controls.Add(this.btnZoom);
            this.pnlTop.Controls.Add(this.btnLoadFile);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(888, 36);
            this.pnlTop.TabIndex = 1;
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.ForeColor = System.Drawing.Color.White;
            this.lblTitle.Location = new System.Drawing.Point(12, 10);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(120, 17);
            this.lblTitle.TabIndex = 5;
            this.lblTitle.Text = "Load a file to edit...";
            // 
            // btnEdit
            // 
            this.btnEdit.AutoWidth = false;
            this.btnEdit.BackColor = System.Drawing.Color.Transparent;
            this.btnEdit.CheckedBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnEdit.CustomText = "Edit";
            this.btnEdit.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnEdit.HoverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnEdit.HoverChecked = false;
            this.btnEdit.HPadding = 12;
            this.btnEdit.Image = null;
            this.btnEdit.Location = new System.Drawing.Point(598, 7);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnEdit.Size = new System.Drawing.Size(89, 22);
            this.btnEdit.TabIndex = 4;
            this.btnEdit.RegionClick += new System.EventHandler(this.btnEdit_RegionClick);
            // 
            // btnTools
            // 
            this.btnTools.AutoWidth = false;
            this.btnTools.BackColor = System.Drawing.Color.Transparent;
            this.btnTools.CheckedBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnTools.CustomText = "Tools";
            this.btnTools.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnTools.HoverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnTools.HoverChecked = false;
            this.btnTools.HPadding = 12;
            this.btnTools.Image = null;
            this.btnTools.Location = new System.Drawing.Point(695, 7);
            this.btnTools.Name = "btnTools";
            this.btnTools.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnTools.Size = new System.Drawing.Size(89, 22);
            this.btnTools.TabIndex = 3;
            this.btnTools.RegionClick += new System.EventHandler(this.btnTools_RegionClick);
            // 
            // btnZoom
            // 
            this.btnZoom.AutoWidth = false;
            this.btnZoom.BackColor = System.Drawing.Color.Transparent;
            this.btnZoom.CheckedBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnZoom.CustomText = "Zoom";
            this.btnZoom.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnZoom.HoverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnZoom.HoverChecked = false;
            this.btnZoom.HPadding = 12;
            this.btnZoom.Image = null;
            this.btnZoom.Location = new System.Drawing.Point(792, 7);
            this.btnZoom.Name = "btnZoom";
            this.btnZoom.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnZoom.Size = new System.Drawing.Size(89, 22);
            this.btnZoom.TabIndex = 1;
            this.btnZoom.RegionClick += new System.EventHandler(this.btnZoom_RegionClick);
            // 
            // btnLoadFile
            // 
            this.btnLoadFile.AutoWidth = false;
            this.btnLoadFile.BackColor = System.Drawing.Color.Transparent;
            this.btnLoadFile.CheckedBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnLoadFile.CustomText = "Load file";
            this.btnLoadFile.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnLoadFile.HoverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnLoadFile.HoverChecked = false;
            this.btnLoadFile.HPadding = 20;
            this.btnLoadFile.Image = null;
            this.btnLoadFile.Location = new System.Drawing.Point(468, 7);
            this.btnLoadFile.Name = "btnLoadFile";
            this.btnLoadFile.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnLoadFile.Size = new System.Drawing.Size(120, 22);
            this.btnLoadFile.TabIndex = 0;
            this.btnLoadFile.RegionClick += new System.EventHandler(this.btnLoadFile_RegionClick);
            // 
            // pnlWave
            // 
            this.pnlWave.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(55)))), ((int)(((byte)(55)))), ((int)(((byte)(56)))));
            this.pnlWave.Controls.Add(this.picWave);
            this.pnlWave.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlWave.Location = new System.Drawing.Point(0, 36);
            this.pnlWave.Name = "pnlWave";
            this.pnlWave.Size = new System.Drawing.Size(888, 296);
            this.pnlWave.TabIndex = 4;
            // 
            // picWave
            // 
            this.picWave.BackColor = System.Drawing.Color.Black;
            this.picWave.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picWave.Enabled = false;
            this.picWave.Location = new System.Drawing.Point(0, 0);
            this.picWave.Name = "picWave";
            this.picWave.Size = new System.Drawing.Size(888, 296);
            this.picWave.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picWave.TabIndex = 0;
            this.picWave.TabStop = false;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.picPlayTime);
            this.pnlBottom.Controls.Add(this.picExported);
            this.pnlBottom.Controls.Add(this.lnkFileExported);
            this.pnlBottom.Controls.Add(this.lblStatusProcess);
            this.pnlBottom.Controls.Add(this.lblStatus);
            this.pnlBottom.Controls.Add(this.btnExport);
            this.pnlBottom.Controls.Add(this.lblPlayerPosition);
            this.pnlBottom.Controls.Add(this.btnPlayAll);
            this.pnlBottom.Controls.Add(this.btnPlaySelection);
            this.pnlBottom.Controls.Add(this.btnStop);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 532);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(888, 96);
            this.pnlBottom.TabIndex = 5;
            this.pnlBottom.Paint += new System.Windows.Forms.PaintEventHandler(this.pnlBottom_Paint);
            // 
            // picPlayTime
            // 
            this.picPlayTime.Location = new System.Drawing.Point(211, 41);
            this.picPlayTime.Name = "picPlayTime";
            this.picPlayTime.Size = new System.Drawing.Size(16, 16);
            this.picPlayTime.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picPlayTime.TabIndex = 149;
            this.picPlayTime.TabStop = false;
            // 
            // picExported
            // 
            this.picExported.Location = new System.Drawing.Point(748, 74);
            this.picExported.Name = "picExported";
            this.picExported.Size = new System.Drawing.Size(16, 16);
            this.picExported.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picExported.TabIndex = 4;
            this.picExported.TabStop = false;
            this.picExported.Visible = false;
            // 
            // lnkFileExported
            // 
            this.lnkFileExported.AutoEllipsis = true;
            this.lnkFileExported.AutoSize = true;
            this.lnkFileExported.Location = new System.Drawing.Point(770, 73);
            this.lnkFileExported.Name = "lnkFileExported";
            this.lnkFileExported.Size = new System.Drawing.Size(84, 17);
            this.lnkFileExported.TabIndex = 3;
            this.lnkFileExported.TabStop = true;
            this.lnkFileExported.Text = "File exported";
            this.lnkFileExported.Visible = false;
            this.lnkFileExported.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFileExported_LinkClicked);
            this.lnkFileExported.MouseEnter += new System.EventHandler(this.lnkFileExported_MouseEnter);
            this.lnkFileExported.MouseLeave += new System.EventHandler(this.lnkFileExported_MouseLeave);
            // 
            // lblStatusProcess
            // 
            this.lblStatusProcess.AutoSize = true;
            this.lblStatusProcess.Location = new System.Drawing.Point(53, 73);
            this.lblStatusProcess.Name = "lblStatusProcess";
            this.lblStatusProcess.Size = new System.Drawing.Size(26, 17);
            this.lblStatusProcess.TabIndex = 2;
            this.lblStatusProcess.Text = "0%";
            this.lblStatusProcess.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(3, 73);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(44, 17);
            this.lblStatus.TabIndex = 0;
            this.lblStatus.Text = "Ready";
            this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblStatus.SizeChanged += new System.EventHandler(this.lblStatus_SizeChanged);
            // 
            // btnExport
            // 
            this.btnExport.BackColor = System.Drawing.Color.Transparent;
            this.btnExport.DisabledImage = null;
            this.btnExport.DownImage = null;
            this.btnExport.Enabled = false;
            this.btnExport.HoverImage = null;
            this.btnExport.Location = new System.Drawing.Point(517, 24);
            this.btnExport.Name = "btnExport";
            this.btnExport.NormalImage = null;
            this.btnExport.Size = new System.Drawing.Size(46, 46);
            this.btnExport.TabIndex = 146;
            this.btnExport.TooltipText = "";
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // lblPlayerPosition
            // 
            this.lblPlayerPosition.AutoSize = true;
            this.lblPlayerPosition.Location = new System.Drawing.Point(227, 36);
            this.lblPlayerPosition.Name = "lblPlayerPosition";
            this.lblPlayerPosition.Size = new System.Drawing.Size(63, 17);
            this.lblPlayerPosition.TabIndex = 7;
            this.lblPlayerPosition.Text = "00:00.000";
            this.lblPlayerPosition.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnPlayAll
            // 
            this.btnPlayAll.BackColor = System.Drawing.Color.Transparent;
            this.btnPlayAll.DisabledImage = null;
            this.btnPlayAll.DownImage = null;
            this.btnPlayAll.Enabled = false;
            this.btnPlayAll.HoverImage = null;
            this.btnPlayAll.Location = new System.Drawing.Point(383, 18);
            this.btnPlayAll.Name = "btnPlayAll";
            this.btnPlayAll.NormalImage = null;
            this.btnPlayAll.Size = new System.Drawing.Size(58, 58);
            this.btnPlayAll.TabIndex = 4;
            this.btnPlayAll.TooltipText = "";
            this.btnPlayAll.Click += new System.EventHandler(this.btnPlayAll_Click);
            // 
            // btnPlaySelection
            // 
            this.btnPlaySelection.BackColor = System.Drawing.Color.Transparent;
            this.btnPlaySelection.DisabledImage = null;
            this.btnPlaySelection.DownImage = null;
            this.btnPlaySelection.Enabled = false;
            this.btnPlaySelection.HoverImage = null;
            this.btnPlaySelection.Location = new System.Drawing.Point(322, 24);
            this.btnPlaySelection.Name = "btnPlaySelection";
            this.btnPlaySelection.NormalImage = null;
            this.btnPlaySelection.Size = new System.Drawing.Size(46, 46);
            this.btnPlaySelection.TabIndex = 7;
            this.btnPlaySelection.TooltipText = "";
            this.btnPlaySelection.Click += new System.EventHandler(this.btnPlaySelection_Click);
            // 
            // btnStop
            // 
            this.btnStop.BackColor = System.Drawing.Color.Transparent;
            this.btnStop.DisabledImage = null;
            this.btnStop.DownImage = null;
            this.btnStop.Enabled = false;
            this.btnStop.HoverImage = null;
            this.btnStop.Location = new System.Drawing.Point(456, 24);
            this.btnStop.Name = "btnStop";
            this.btnStop.NormalImage = null;
            this.btnStop.Size = new System.Drawing.Size(46, 46);
            this.btnStop.TabIndex = 6;
            this.btnStop.TooltipText = "";
            this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
            // 
            // pnlMiddle
            // 
            this.pnlMiddle.Controls.Add(this.pnlMiddleRight);
            this.pnlMiddle.Controls.Add(this.pnlMiddleLeft);
            this.pnlMiddle.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlMiddle.Location = new System.Drawing.Point(0, 332);
            this.pnlMiddle.Name = "pnlMiddle";
            this.pnlMiddle.Size = new System.Drawing.Size(888, 200);
            this.pnlMiddle.TabIndex = 6;
            this.pnlMiddle.SizeChanged += new System.EventHandler(this.pnlMiddle_SizeChanged);
            this.pnlMiddle.Paint += new System.Windows.Forms.PaintEventHandler(this.pnlMiddle_Paint);
            // 
            // pnlMiddleRight
            // 
            this.pnlMiddleRight.BackColor = System.Drawing.Color.Transparent;
            this.pnlMiddleRight.Controls.Add(this.lblExport);
            this.pnlMiddleRight.Controls.Add(this.chkExportDetail);
            this.pnlMiddleRight.Controls.Add(this.lblExportSelDuration);
            this.pnlMiddleRight.Controls.Add(this.lblExportAllDuration);
            this.pnlMiddleRight.Controls.Add(this.lblRange);
            this.pnlMiddleRight.Controls.Add(this.rbtnExportFull);
            this.pnlMiddleRight.Controls.Add(this.rbtnExportSelection);
            this.pnlMiddleRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMiddleRight.Location = new System.Drawing.Point(534, 0);
            this.pnlMiddleRight.Name = "pnlMiddleRight";
            this.pnlMiddleRight.Size = new System.Drawing.Size(354, 200);
            this.pnlMiddleRight.TabIndex = 155;
            // 
            // lblExport
            // 
            this.lblExport.AutoSize = true;
            this.lblExport.Location = new System.Drawing.Point(14, 29);
            this.lblExport.Name = "lblExport";
            this.lblExport.Size = new System.Drawing.Size(49, 17);
            this.lblExport.TabIndex = 160;
            this.lblExport.Text = "Export:";
            // 
            // chkExportDetail
            // 
            this.chkExportDetail.AutoSize = true;
            this.chkExportDetail.Checked = true;
            this.chkExportDetail.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkExportDetail.Location = new System.Drawing.Point(114, 151);
            this.chkExportDetail.Name = "chkExportDetail";
            this.chkExportDetail.Size = new System.Drawing.Size(100, 21);
            this.chkExportDetail.TabIndex = 159;
            this.chkExportDetail.Text = "Show details";
            this.chkExportDetail.UseVisualStyleBackColor = true;
            // 
            // lblExportSelDuration
            // 
            this.lblExportSelDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblExportSelDuration.Enabled = false;
            this.lblExportSelDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblExportSelDuration.Location = new System.Drawing.Point(233, 109);
            this.lblExportSelDuration.Name = "lblExportSelDuration";
            this.lblExportSelDuration.Size = new System.Drawing.Size(108, 22);
            this.lblExportSelDuration.TabIndex = 158;
            // 
            // lblExportAllDuration
            // 
            this.lblExportAllDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblExportAllDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblExportAllDuration.Location = new System.Drawing.Point(233, 67);
            this.lblExportAllDuration.Name = "lblExportAllDuration";
            this.lblExportAllDuration.Size = new System.Drawing.Size(108, 22);
            this.lblExportAllDuration.TabIndex = 157;
            // 
            // lblRange
            // 
            this.lblRange.AutoSize = true;
            this.lblRange.Location = new System.Drawing.Point(14, 67);
            this.lblRange.Name = "lblRange";
            this.lblRange.Size = new System.Drawing.Size(48, 17);
            this.lblRange.TabIndex = 156;
            this.lblRange.Text = "Range:";
            this.lblRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // rbtnExportFull
            // 
            this.rbtnExportFull.AutoSize = true;
            this.rbtnExportFull.BackColor = System.Drawing.Color.Transparent;
            this.rbtnExportFull.Checked = true;
            this.rbtnExportFull.Cursor = System.Windows.Forms.Cursors.Default;
            this.rbtnExportFull.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbtnExportFull.Location = new System.Drawing.Point(114, 67);
            this.rbtnExportFull.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.rbtnExportFull.Name = "rbtnExportFull";
            this.rbtnExportFull.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.rbtnExportFull.Size = new System.Drawing.Size(40, 21);
            this.rbtnExportFull.TabIndex = 154;
            this.rbtnExportFull.TabStop = true;
            this.rbtnExportFull.Text = "All";
            this.rbtnExportFull.UseVisualStyleBackColor = false;
            // 
            // rbtnExportSelection
            // 
            this.rbtnExportSelection.AutoSize = true;
            this.rbtnExportSelection.BackColor = System.Drawing.Color.Transparent;
            this.rbtnExportSelection.Cursor = System.Windows.Forms.Cursors.Default;
            this.rbtnExportSelection.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbtnExportSelection.Location = new System.Drawing.Point(114, 109);
            this.rbtnExportSelection.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.rbtnExportSelection.Name = "rbtnExportSelection";
            this.rbtnExportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.rbtnExportSelection.Size = new System.Drawing.Size(78, 21);
            this.rbtnExportSelection.TabIndex = 155;
            this.rbtnExportSelection.Text = "Selection";
            this.rbtnExportSelection.UseVisualStyleBackColor = false;
            // 
            // pnlMiddleLeft
            // 
            this.pnlMiddleLeft.BackColor = System.Drawing.Color.Transparent;
            this.pnlMiddleLeft.Controls.Add(this.lblPosition);
            this.pnlMiddleLeft.Controls.Add(this.lblEnd);
            this.pnlMiddleLeft.Controls.Add(this.btnZoomOut);
            this.pnlMiddleLeft.Controls.Add(this.lblFileDuration);
            this.pnlMiddleLeft.Controls.Add(this.btnZoomIn);
            this.pnlMiddleLeft.Controls.Add(this.lblDuration);
            this.pnlMiddleLeft.Controls.Add(this.lblBegin);
            this.pnlMiddleLeft.Controls.Add(this.lblTotalDuration);
            this.pnlMiddleLeft.Controls.Add(this.lblRangeDuration);
            this.pnlMiddleLeft.Controls.Add(this.lblRangeEnd);
            this.pnlMiddleLeft.Controls.Add(this.lblRangeBegin);
            this.pnlMiddleLeft.Controls.Add(this.lblSelectionDuration);
            this.pnlMiddleLeft.Controls.Add(this.lblSelectionEnd);
            this.pnlMiddleLeft.Controls.Add(this.lblSelectionBegin);
            this.pnlMiddleLeft.Controls.Add(this.lblVisibleRange);
            this.pnlMiddleLeft.Controls.Add(this.lblSelections);
            this.pnlMiddleLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlMiddleLeft.Location = new System.Drawing.Point(0, 0);
            this.pnlMiddleLeft.Name = "pnlMiddleLeft";
            this.pnlMiddleLeft.Size = new System.Drawing.Size(534, 200);
            this.pnlMiddleLeft.TabIndex = 154;
            // 
            // lblPosition
            // 
            this.lblPosition.AutoSize = true;
            this.lblPosition.Location = new System.Drawing.Point(31, 19);
            this.lblPosition.Name = "lblPosition";
            this.lblPosition.Size = new System.Drawing.Size(57, 17);
            this.lblPosition.TabIndex = 166;
            this.lblPosition.Text = "Position:";
            // 
            // lblEnd
            // 
            this.lblEnd.AutoSize = true;
            this.lblEnd.Location = new System.Drawing.Point(245, 91);
            this.lblEnd.Name = "lblEnd";
            this.lblEnd.Size = new System.Drawing.Size(30, 17);
            this.lblEnd.TabIndex = 165;
            this.lblEnd.Text = "End";
            this.lblEnd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnZoomOut
            // 
            this.btnZoomOut.BackColor = System.Drawing.Color.Transparent;
            this.btnZoomOut.DisabledImage = null;
            this.btnZoomOut.DownImage = null;
            this.btnZoomOut.HoverImage = null;
            this.btnZoomOut.Location = new System.Drawing.Point(485, 160);
            this.btnZoomOut.Name = "btnZoomOut";
            this.btnZoomOut.NormalImage = null;
            this.btnZoomOut.Size = new System.Drawing.Size(18, 18);
            this.btnZoomOut.TabIndex = 163;
            this.btnZoomOut.TooltipText = "";
            this.btnZoomOut.Click += new System.EventHandler(this.btnZoomOut_Click);
            // 
            // lblFileDuration
            // 
            this.lblFileDuration.AutoSize = true;
            this.lblFileDuration.Location = new System.Drawing.Point(31, 57);
            this.lblFileDuration.Name = "lblFileDuration";
            this.lblFileDuration.Size = new System.Drawing.Size(83, 17);
            this.lblFileDuration.TabIndex = 164;
            this.lblFileDuration.Text = "File duration:";
            this.lblFileDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnZoomIn
            // 
            this.btnZoomIn.BackColor = System.Drawing.Color.Transparent;
            this.btnZoomIn.DisabledImage = null;
            this.btnZoomIn.DownImage = null;
            this.btnZoomIn.HoverImage = null;
            this.btnZoomIn.Location = new System.Drawing.Point(485, 126);
            this.btnZoomIn.Name = "btnZoomIn";
            this.btnZoomIn.NormalImage = null;
            this.btnZoomIn.Size = new System.Drawing.Size(18, 18);
            this.btnZoomIn.TabIndex = 162;
            this.btnZoomIn.TooltipText = "";
            this.btnZoomIn.Click += new System.EventHandler(this.btnZoomIn_Click);
            // 
            // lblDuration
            // 
            this.lblDuration.AutoSize = true;
            this.lblDuration.Location = new System.Drawing.Point(369, 91);
            this.lblDuration.Name = "lblDuration";
            this.lblDuration.Size = new System.Drawing.Size(58, 17);
            this.lblDuration.TabIndex = 161;
            this.lblDuration.Text = "Duration";
            this.lblDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblBegin
            // 
            this.lblBegin.AutoSize = true;
            this.lblBegin.Location = new System.Drawing.Point(121, 91);
            this.lblBegin.Name = "lblBegin";
            this.lblBegin.Size = new System.Drawing.Size(41, 17);
            this.lblBegin.TabIndex = 159;
            this.lblBegin.Text = "Begin";
            this.lblBegin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblTotalDuration
            // 
            this.lblTotalDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblTotalDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblTotalDuration.Location = new System.Drawing.Point(121, 57);
            this.lblTotalDuration.Name = "lblTotalDuration";
            this.lblTotalDuration.Size = new System.Drawing.Size(108, 22);
            this.lblTotalDuration.TabIndex = 160;
            // 
            // lblRangeDuration
            // 
            this.lblRangeDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblRangeDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblRangeDuration.Location = new System.Drawing.Point(369, 159);
            this.lblRangeDuration.Name = "lblRangeDuration";
            this.lblRangeDuration.Size = new System.Drawing.Size(108, 22);
            this.lblRangeDuration.TabIndex = 158;
            // 
            // lblRangeEnd
            // 
            this.lblRangeEnd.BackColor = System.Drawing.Color.Transparent;
            this.lblRangeEnd.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblRangeEnd.Location = new System.Drawing.Point(245, 159);
            this.lblRangeEnd.Name = "lblRangeEnd";
            this.lblRangeEnd.Size = new System.Drawing.Size(108, 22);
            this.lblRangeEnd.TabIndex = 157;
            // 
            // lblRangeBegin
            // 
            this.lblRangeBegin.BackColor = System.Drawing.Color.Transparent;
            this.lblRangeBegin.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblRangeBegin.Location = new System.Drawing.Point(121, 159);
            this.lblRangeBegin.Name = "lblRangeBegin";
            this.lblRangeBegin.Size = new System.Drawing.Size(108, 22);
            this.lblRangeBegin.TabIndex = 156;
            // 
            // lblSelectionDuration
            // 
            this.lblSelectionDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectionDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblSelectionDuration.Location = new System.Drawing.Point(369, 125);
            this.lblSelectionDuration.Name = "lblSelectionDuration";
            this.lblSelectionDuration.Size = new System.Drawing.Size(108, 22);
            this.lblSelectionDuration.TabIndex = 155;
            // 
            // lblSelectionEnd
            // 
            this.lblSelectionEnd.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectionEnd.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblSelectionEnd.Location = new System.Drawing.Point(245, 125);
            this.lblSelectionEnd.Name = "lblSelectionEnd";
            this.lblSelectionEnd.Size = new System.Drawing.Size(108, 22);
            this.lblSelectionEnd.TabIndex = 154;
            // 
            // lblSelectionBegin
            // 
            this.lblSelectionBegin.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectionBegin.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblSelectionBegin.Location = new System.Drawing.Point(121, 125);
            this.lblSelectionBegin.Name = "lblSelectionBegin";
            this.lblSelectionBegin.Size = new System.Drawing.Size(108, 22);
            this.lblSelectionBegin.TabIndex = 153;
            // 
            // lblVisibleRange
            // 
            this.lblVisibleRange.AutoSize = true;
            this.lblVisibleRange.Location = new System.Drawing.Point(31, 159);
            this.lblVisibleRange.Name = "lblVisibleRange";
            this.lblVisibleRange.Size = new System.Drawing.Size(87, 17);
            this.lblVisibleRange.TabIndex = 152;
            this.lblVisibleRange.Text = "Visible range:";
            this.lblVisibleRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSelections
            // 
            this.lblSelections.AutoSize = true;
            this.lblSelections.Location = new System.Drawing.Point(31, 125);
            this.lblSelections.Name = "lblSelections";
            this.lblSelections.Size = new System.Drawing.Size(69, 17);
            this.lblSelections.TabIndex = 151;
            this.lblSelections.Text = "Selections:";
            this.lblSelections.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // editMenu
            // 
            this.editMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiCut,
            this.tsmiCopy,
            this.tsmiPasteAppend,
            this.tsmiPasteInsert,
            this.tsmiPasteMix,
            this.tsmiDeleteSel,
            this.tsmiReduceToSel,
            this.tsmiSelectAll,
            this.tsmiInvertSel});
            this.editMenu.Name = "mainMenuStrip";
            this.editMenu.Size = new System.Drawing.Size(203, 292);
            this.editMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.editMenu_Closed);
            this.editMenu.Opened += new System.EventHandler(this.editMenu_Opened);
            // 
            // tsmiCut
            // 
            this.tsmiCut.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiCut.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCut.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiCut.HoverImage = null;
            this.tsmiCut.Name = "tsmiCut";
            this.tsmiCut.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCut.NormalImage = null;
            this.tsmiCut.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiCut.Size = new System.Drawing.Size(202, 32);
            this.tsmiCut.Text = "Cut";
            this.tsmiCut.Click += new System.EventHandler(this.tsmiCut_Click);
            // 
            // tsmiCopy
            // 
            this.tsmiCopy.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiCopy.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCopy.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiCopy.HoverImage = null;
            this.tsmiCopy.Name = "tsmiCopy";
            this.tsmiCopy.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiCopy.NormalImage = null;
            this.tsmiCopy.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiCopy.Size = new System.Drawing.Size(202, 32);
            this.tsmiCopy.Text = "Copy";
            this.tsmiCopy.Click += new System.EventHandler(this.tsmiCopy_Click);
            // 
            // tsmiPasteAppend
            // 
            this.tsmiPasteAppend.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiPasteAppend.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiPasteAppend.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiPasteAppend.HoverImage = null;
            this.tsmiPasteAppend.Name = "tsmiPasteAppend";
            this.tsmiPasteAppend.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiPasteAppend.NormalImage = null;
            this.tsmiPasteAppend.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiPasteAppend.Size = new System.Drawing.Size(202, 32);
            this.tsmiPasteAppend.Text = "Paste in \'Append\' mode";
            this.tsmiPasteAppend.Click += new System.EventHandler(this.tsmiPasteAppend_Click);
            // 
            // tsmiPasteInsert
            // 
            this.tsmiPasteInsert.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiPasteInsert.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiPasteInsert.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiPasteInsert.HoverImage = null;
            this.tsmiPasteInsert.Name = "tsmiPasteInsert";
            this.tsmiPasteInsert.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiPasteInsert.NormalImage = null;
            this.tsmiPasteInsert.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiPasteInsert.Size = new System.Drawing.Size(202, 32);
            this.tsmiPasteInsert.Text = "Paste in \'Insert\' mode";
            this.tsmiPasteInsert.Click += new System.EventHandler(this.tsmiPasteInsert_Click);
            // 
            // tsmiPasteMix
            // 
            this.tsmiPasteMix.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiPasteMix.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiPasteMix.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiPasteMix.HoverImage = null;
            this.tsmiPasteMix.Name = "tsmiPasteMix";
            this.tsmiPasteMix.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiPasteMix.NormalImage = null;
            this.tsmiPasteMix.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiPasteMix.Size = new System.Drawing.Size(202, 32);
            this.tsmiPasteMix.Text = "Paste in \'Mix\' mode";
            this.tsmiPasteMix.Click += new System.EventHandler(this.tsmiPasteMix_Click);
            // 
            // tsmiDeleteSel
            // 
            this.tsmiDeleteSel.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiDeleteSel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiDeleteSel.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiDeleteSel.HoverImage = null;
            this.tsmiDeleteSel.Name = "tsmiDeleteSel";
            this.tsmiDeleteSel.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiDeleteSel.NormalImage = null;
            this.tsmiDeleteSel.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiDeleteSel.Size = new System.Drawing.Size(202, 32);
            this.tsmiDeleteSel.Text = "Delete selection";
            this.tsmiDeleteSel.Click += new System.EventHandler(this.tsmiDeleteSel_Click);
            // 
            // tsmiReduceToSel
            // 
            this.tsmiReduceToSel.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiReduceToSel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiReduceToSel.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiReduceToSel.HoverImage = null;
            this.tsmiReduceToSel.Name = "tsmiReduceToSel";
            this.tsmiReduceToSel.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiReduceToSel.NormalImage = null;
            this.tsmiReduceToSel.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiReduceToSel.Size = new System.Drawing.Size(202, 32);
            this.tsmiReduceToSel.Text = "Reduce to selection";
            this.tsmiReduceToSel.Click += new System.EventHandler(this.tsmiReduceToSel_Click);
            // 
            // tsmiSelectAll
            // 
            this.tsmiSelectAll.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiSelectAll.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiSelectAll.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiSelectAll.HoverImage = null;
            this.tsmiSelectAll.Name = "tsmiSelectAll";
            this.tsmiSelectAll.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiSelectAll.NormalImage = null;
            this.tsmiSelectAll.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiSelectAll.Size = new System.Drawing.Size(202, 32);
            this.tsmiSelectAll.Text = "Select all";
            this.tsmiSelectAll.Click += new System.EventHandler(this.tsmiSelectAll_Click);
            // 
            // tsmiInvertSel
            // 
            this.tsmiInvertSel.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiInvertSel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiInvertSel.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiInvertSel.HoverImage = null;
            this.tsmiInvertSel.Name = "tsmiInvertSel";
            this.tsmiInvertSel.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiInvertSel.NormalImage = null;
            this.tsmiInvertSel.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiInvertSel.Size = new System.Drawing.Size(202, 32);
            this.tsmiInvertSel.Text = "Invert selection";
            this.tsmiInvertSel.Click += new System.EventHandler(this.tsmiInvertSel_Click);
            // 
            // toolsMenu
            // 
            this.toolsMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiInsertSilence,
            this.tsmiAppendSoundFile,
            this.tsmiInsertSoundFile,
            this.tsmiMixSoundFile,
            this.tsmiOverwriteSoundFile});
            this.toolsMenu.Name = "mainMenuStrip";
            this.toolsMenu.Size = new System.Drawing.Size(221, 164);
            this.toolsMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.toolsMenu_Closed);
            this.toolsMenu.Opened += new System.EventHandler(this.toolsMenu_Opened);
            // 
            // tsmiInsertSilence
            // 
            this.tsmiInsertSilence.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiInsertSilence.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiInsertSilence.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiInsertSilence.HoverImage = null;
            this.tsmiInsertSilence.Name = "tsmiInsertSilence";
            this.tsmiInsertSilence.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiInsertSilence.NormalImage = null;
            this.tsmiInsertSilence.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiInsertSilence.Size = new System.Drawing.Size(220, 32);
            this.tsmiInsertSilence.Text = "Insert silence";
            this.tsmiInsertSilence.Click += new System.EventHandler(this.tsmiInsertSilence_Click);
            // 
            // tsmiAppendSoundFile
            // 
            this.tsmiAppendSoundFile.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiAppendSoundFile.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiAppendSoundFile.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiAppendSoundFile.HoverImage = null;
            this.tsmiAppendSoundFile.Name = "tsmiAppendSoundFile";
            this.tsmiAppendSoundFile.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiAppendSoundFile.NormalImage = null;
            this.tsmiAppendSoundFile.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiAppendSoundFile.Size = new System.Drawing.Size(220, 32);
            this.tsmiAppendSoundFile.Text = "Append sound file";
            this.tsmiAppendSoundFile.Click += new System.EventHandler(this.tsmiAppendSoundFile_Click);
            // 
            // tsmiInsertSoundFile
            // 
            this.tsmiInsertSoundFile.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiInsertSoundFile.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiInsertSoundFile.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiInsertSoundFile.HoverImage = null;
            this.tsmiInsertSoundFile.Name = "tsmiInsertSoundFile";
            this.tsmiInsertSoundFile.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiInsertSoundFile.NormalImage = null;
            this.tsmiInsertSoundFile.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiInsertSoundFile.Size = new System.Drawing.Size(220, 32);
            this.tsmiInsertSoundFile.Text = "Insert sound file";
            this.tsmiInsertSoundFile.Click += new System.EventHandler(this.tsmiInsertSoundFile_Click);
            // 
            // tsmiMixSoundFile
            // 
            this.tsmiMixSoundFile.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiMixSoundFile.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiMixSoundFile.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiMixSoundFile.HoverImage = null;
            this.tsmiMixSoundFile.Name = "tsmiMixSoundFile";
            this.tsmiMixSoundFile.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiMixSoundFile.NormalImage = null;
            this.tsmiMixSoundFile.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiMixSoundFile.Size = new System.Drawing.Size(220, 32);
            this.tsmiMixSoundFile.Text = "Mix sound file";
            this.tsmiMixSoundFile.Click += new System.EventHandler(this.tsmiMixSoundFile_Click);
            // 
            // tsmiOverwriteSoundFile
            // 
            this.tsmiOverwriteSoundFile.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiOverwriteSoundFile.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiOverwriteSoundFile.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiOverwriteSoundFile.HoverImage = null;
            this.tsmiOverwriteSoundFile.Name = "tsmiOverwriteSoundFile";
            this.tsmiOverwriteSoundFile.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiOverwriteSoundFile.NormalImage = null;
            this.tsmiOverwriteSoundFile.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiOverwriteSoundFile.Size = new System.Drawing.Size(220, 32);
            this.tsmiOverwriteSoundFile.Text = "Overwrite with sound file";
            this.tsmiOverwriteSoundFile.Click += new System.EventHandler(this.tsmiOverwriteSoundFile_Click);
            // 
            // zoomMenu
            // 
            this.zoomMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiZoomToSel,
            this.tsmiZoomToFull,
            this.tsmiZoomIn,
            this.tsmiZoomOut});
            this.zoomMenu.Name = "mainMenuStrip";
            this.zoomMenu.Size = new System.Drawing.Size(172, 132);
            this.zoomMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.zoomMenu_Closed);
            this.zoomMenu.Opened += new System.EventHandler(this.zoomMenu_Opened);
            // 
            // tsmiZoomToSel
            // 
            this.tsmiZoomToSel.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiZoomToSel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomToSel.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiZoomToSel.HoverImage = null;
            this.tsmiZoomToSel.Name = "tsmiZoomToSel";
            this.tsmiZoomToSel.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomToSel.NormalImage = null;
            this.tsmiZoomToSel.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiZoomToSel.Size = new System.Drawing.Size(171, 32);
            this.tsmiZoomToSel.Text = "Zoom to selection";
            this.tsmiZoomToSel.Click += new System.EventHandler(this.tsmiZoomToSel_Click);
            // 
            // tsmiZoomToFull
            // 
            this.tsmiZoomToFull.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiZoomToFull.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomToFull.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiZoomToFull.HoverImage = null;
            this.tsmiZoomToFull.Name = "tsmiZoomToFull";
            this.tsmiZoomToFull.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomToFull.NormalImage = null;
            this.tsmiZoomToFull.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiZoomToFull.Size = new System.Drawing.Size(171, 32);
            this.tsmiZoomToFull.Text = "Zoom to full wave";
            this.tsmiZoomToFull.Click += new System.EventHandler(this.tsmiZoomToFull_Click);
            // 
            // tsmiZoomIn
            // 
            this.tsmiZoomIn.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.tsmiZoomIn.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomIn.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiZoomIn.HoverImage = null;
            this.tsmiZoomIn.Name = "tsmiZoomIn";
            this.tsmiZoomIn.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomIn.NormalImage = null;
            this.tsmiZoomIn.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiZoomIn.Size = new System.Drawing.Size(171, 32);
            this.tsmiZoomIn.Text = "Zoom in";
            this.tsmiZoomIn.Click += new System.EventHandler(this.tsmiZoomIn_Click);
            // 
            // tsmiZoomOut
            // 
            this.tsmiZoomOut.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.tsmiZoomOut.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomOut.HoverForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(190)))), ((int)(((byte)(212)))));
            this.tsmiZoomOut.HoverImage = null;
            this.tsmiZoomOut.Name = "tsmiZoomOut";
            this.tsmiZoomOut.NormalForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(123)))), ((int)(((byte)(123)))));
            this.tsmiZoomOut.NormalImage = null;
            this.tsmiZoomOut.Padding = new System.Windows.Forms.Padding(0, 6, 0, 6);
            this.tsmiZoomOut.Size = new System.Drawing.Size(171, 32);
            this.tsmiZoomOut.Text = "Zoom out";
            this.tsmiZoomOut.Click += new System.EventHandler(this.tsmiZoomOut_Click);
            // 
            // timerNotify
            // 
            this.timerNotify.Interval = 1000;
            this.timerNotify.Tick += new System.EventHandler(this.timerNotify_Tick);
            // 
            // EditContent
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.pnlWave);
            this.Controls.Add(this.pnlMiddle);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.pnlTop);
            this.Name = "EditContent";
            this.Size = new System.Drawing.Size(888, 628);
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.pnlWave.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picWave)).EndInit();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPlayTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picExported)).EndInit();
            this.pnlMiddle.ResumeLayout(false);
            this.pnlMiddleRight.ResumeLayout(false);
            this.pnlMiddleRight.PerformLayout();
            this.pnlMiddleLeft.ResumeLayout(false);
            this.pnlMiddleLeft.PerformLayout();
            this.editMenu.ResumeLayout(false);
            this.toolsMenu.ResumeLayout(false);
            this.zoomMenu.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
