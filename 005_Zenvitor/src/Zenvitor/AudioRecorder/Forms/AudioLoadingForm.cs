/*
 * Shows progress while an Editor loads a file and analyses its waveform, and lets the user cancel.
 * The caller sets RelatedEditor, which subscribes the form to the editor's progress and state
 * events, and FileObject, which sets the title text. Each event stores or applies its value inside
 * a callback passed to SafeInvokeCallback, which updates the progress bar and the status text. The
 * form ends with OK when the editor reports Stopped or Analyzed, and clearing RelatedEditor while
 * closing removes the subscriptions.
 */
using System;
using System.Windows.Forms;

using Zenvitor.CommUtilities;
using Zenvitor.AudioEditor;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Data;

using log4net;

namespace Zenvitor.AudioRecorder.Forms
{
    public class AudioLoadingForm : PopupFrameForm
    {
        private Editor relatedEditor;
        private FileRelatedObject fileObject;
        /// <summary>
        /// The last state reported by the editor; UpdateProcess reads it to choose the status text
        /// prefix.
        /// </summary>
        private enumEditorState editorState;
        private ILog log = LogManager.GetLogger(typeof(AudioLoadingForm));

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.Label lblProcess;
        private CustomProgressBar progressBar;
        private System.Windows.Forms.PictureBox picWait;
        private RoundButton2 btnCancel;

        /// <summary>
        /// Changing the editor moves the event subscriptions from the old one to the new one;
        /// setting the same instance again does nothing.
        /// </summary>
        public Editor RelatedEditor
        {
            get
            {
                return relatedEditor;
            }
            set
            {
                if (relatedEditor != value)
                {
                    Editor oldValue = relatedEditor;
                    relatedEditor = value;
                    OnRelatedEditorChanged(oldValue, relatedEditor);
                }
            }
        }

        /// <summary>
        /// False keeps Cancel disabled for the whole run, e.g. for an export.
        /// </summary>
        public bool EnableCancel { get; set; } = true;

        public FileRelatedObject FileObject
        {
            get
            {
                return fileObject;
            }
            set
            {
                if (fileObject != value)
                {
                    fileObject = value;
                    OnFileObjectChanged();
                }
            }
        }

        /// <summary>
        /// The title starts empty and at its default size so the first UpdateLayout centres against
        /// a known width.
        /// </summary>
        public AudioLoadingForm()
        {
            InitializeComponent();

            lblTitle.Text = "";
            lblTitle.Size = DpiProcessor.GetScaledSize(312, 32);
            LoadVisualStyle();
            OnLanguageChanged();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Re-centres the title once the form is loading, after FileObject has normally set its
            // text.
            this.UpdateTitleShow();
        }

        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            base.OnClosing(e);

            // Setting null unsubscribes from the editor's events, so a closed form no longer
            // receives progress or state changes.
            RelatedEditor = null;
        }

        /// <summary>
        /// Only asks the editor to cancel and logs the outcome; the form itself is not closed here,
        /// and a failure is logged, not rethrown.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (RelatedEditor != null && FileObject != null)
            {
                try
                {
                    RelatedEditor.CancelLoadFile();
                    log.InfoFormat("Loading file canceled, {0}.", FileObject.FullPath);
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Failed to cancel loading file, {0}, {1}.", FileObject.FullPath, ex.Message);
                }
            }
        }

        private void OnFileObjectChanged()
        {
            lblTitle.Text = fileObject != null ? fileObject.FileName : "";

            this.UpdateLayout();
        }

        private void OnRelatedEditorChanged(Editor oldEditor, Editor newEditor)
        {
            if (oldEditor != null)
            {
                oldEditor.onProcessChanged -= new Editor.onProcessChangedEventHandler(OnEditorProcessChanged);
                oldEditor.onStateChanged -= new Editor.onStateChangedEventHandler(OnEditorStateChanged);
            }
            if (newEditor != null)
            {
                newEditor.onProcessChanged += new Editor.onProcessChangedEventHandler(OnEditorProcessChanged);
                newEditor.onStateChanged += new Editor.onStateChangedEventHandler(OnEditorStateChanged);
            }
        }

        /// <summary>
        /// No sender check here, unlike the state handler; the value goes straight into the
        /// progress bar.
        /// </summary>
        private void OnEditorProcessChanged(Editor sender, int e)
        {
            SafeCallback callback = delegate
            {
                progressBar.Value = e;
                this.UpdateProcess();
            };
            this.SafeInvokeCallback(callback);
        }

        private void OnEditorStateChanged(Editor sender, EditorEventArgs e)
        {
            // Events from any editor other than the current one are ignored.
            if (sender != relatedEditor)
            {
                return;
            }
            // The state is stored before the callback so that UpdateProcess, run inside it, shows
            // the new state's text.
            this.editorState = e.State;

            SafeCallback callback = delegate
            {
                // The end states close a modal form by setting DialogResult to OK.
                if (e.State == enumEditorState.Idle || e.State == enumEditorState.Loaded || e.State == enumEditorState.Failed)
                {
                    this.DialogResult = System.Windows.Forms.DialogResult.OK;
                }
                else if (e.State == enumEditorState.Loading)
                {
                    this.progressBar.Value = 0;
                    this.UpdateProcess();
                }
                else if (e.State == enumEditorState.Decoding)
                {
                    this.progressBar.Value = 0;
                    this.UpdateProcess();
                    // Cancel starts disabled in the designer and is only enabled once analysis
                    // starts.
                    btnCancel.Enabled = EnableCancel;
                }
            };
            this.SafeInvokeCallback(callback);
        }

        private void UpdateProcess()
        {
            if (this.RelatedEditor != null)
            {
                // Example: state Refreshing with the bar at 40 gives the "Loading" text followed
                // by "... 40%"; any other state leaves only " 40%".
                this.lblProcess.Text = string.Format("{0} {1}%", GetStateDescStr(this.editorState), this.progressBar.Value);
            }
        }

        private string GetStateDescStr(enumEditorState state)
        {
            switch (state)
            {
                case enumEditorState.Loading:
                    return Lang.Get("Loading") + "...";
                case enumEditorState.Decoding:
                    return Lang.Get("EditorAnalyzingWaveform") + "...";
                default:
                    return "";
            }
        }

        private void LoadVisualStyle()
        {
            lblTitle.Font = Fonts.Font14Bold;

            picWait.Image = ResMgr.Table.AudioFileProcessing;
        }

        private void UpdateTitleShow()
        {
            // Widens the title to its text plus a scaled 24-pixel margin, centres it, and places
            // the icon just left of it: a 200-pixel title in a 484-pixel client starts at 142, and
            // the 16-pixel icon starts at 126.
            lblTitle.Width = lblTitle.PreferredWidth + DpiProcessor.GetScaledValue(24, ScaleXY.X);

            lblTitle.Left = this.ClientRectangle.Left + (this.ClientRectangle.Width - lblTitle.Width) / 2;
            picWait.Left = lblTitle.Left - picWait.Width;
            picWait.Top = lblTitle.Top + (lblTitle.Height - picWait.Height) / 2;
        }

        private void UpdateLayout()
        {
            this.SuspendLayout();

            // Places the icon where a centred icon-plus-title pair would start, aligned to the
            // title's preferred height; the title itself is not moved.
            int totalWidth = lblTitle.Width + picWait.Width;
            picWait.Left = this.ClientRectangle.Left + (this.ClientRectangle.Width - totalWidth) / 2;
            picWait.Top = lblTitle.Top + (lblTitle.PreferredHeight - picWait.Height) / 2;

            lblProcess.Size = DpiProcessor.GetScaledSize(300, 24);

            this.ResumeLayout();
        }

        private void OnLanguageChanged()
        {
            this.Text = Lang.Get("EditorTitle");
            this.btnCancel.CustomText = Lang.Get("Cancel");

            this.UpdateLayout();
        }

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
            this.btnCancel = new RoundButton2();
            this.picWait = new System.Windows.Forms.PictureBox();
            this.progressBar = new CustomProgressBar();
            this.lblProcess = new System.Windows.Forms.Label();
            this.lblTitle = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.picWait)).BeginInit();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.AutoWidth = false;
            this.btnCancel.CustomText = "Cancel";
            this.btnCancel.Enabled = false;
            this.btnCancel.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnCancel.HoverImage = null;
            this.btnCancel.Location = new System.Drawing.Point(186, 172);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.NormalImage = null;
            this.btnCancel.Size = new System.Drawing.Size(112, 24);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // picWait
            // 
            this.picWait.Location = new System.Drawing.Point(68, 64);
            this.picWait.Name = "picWait";
            this.picWait.Size = new System.Drawing.Size(16, 16);
            this.picWait.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picWait.TabIndex = 3;
            this.picWait.TabStop = false;
            // 
            // progressBar
            // 
            this.progressBar.Location = new System.Drawing.Point(82, 132);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(320, 16);
            this.progressBar.TabIndex = 2;
            // 
            // lblProcess
            // 
            this.lblProcess.Location = new System.Drawing.Point(92, 96);
            this.lblProcess.Name = "lblProcess";
            this.lblProcess.Size = new System.Drawing.Size(300, 24);
            this.lblProcess.TabIndex = 1;
            this.lblProcess.Text = "Preparing...";
            this.lblProcess.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblTitle
            // 
            this.lblTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblTitle.Location = new System.Drawing.Point(118, 56);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(312, 32);
            this.lblTitle.TabIndex = 0;
            this.lblTitle.Text = "File title";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // AudioLoadingForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(484, 216);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.picWait);
            this.Controls.Add(this.progressBar);
            this.Controls.Add(this.lblProcess);
            this.Controls.Add(this.lblTitle);
            this.Name = "AudioLoadingForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "";
            this.TitleAlign = FrameForm.TextAlign.Center;
            ((System.ComponentModel.ISupportInitialize)(this.picWait)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
