/*
 * Turns typed or pasted text into an audio file, using either a local voice or a cloud service. On
 * load it applies the current language, follows changes to the output-directory setting, and sets
 * the character limit based on whether a local voice exists. Clicking Convert builds a converter
 * and stores it in the convert button's Tag so the cancel button can reach it. The converter then
 * runs on a background task, and the control-restoring and result-showing code is handed to
 * SafeInvokeCallback. Before a cloud conversion, the account's remaining seconds are shown and the
 * user must confirm or buy. The static textLimit drives the input box's MaxLength, the trimming of
 * its text and the remaining-count label.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Forms;
using Zenvitor.AudioConverter;
using Zenvitor.AudioRecorder.AudioText;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;
using Zenvitor.CommUtilities.Native.Passport;
using Zenvitor.ScreenCaptureImage;

namespace Zenvitor.AudioRecorder.Controls
{
    public class TextAudioContent : BaseContent
    {
        /// <summary>
        /// Logs which path, local or cloud, each conversion takes.
        /// </summary>
        log4net.ILog log = log4net.LogManager.GetLogger(typeof(TextAudioContent));
        public TextAudioContent()
        {
            InitializeComponent();
            LoadVisualStyles();
            // Runs in the constructor, before OnLoad, so the output box shows a directory from the
            // start.
            UpdateOutput();
        }
        public override void OnInitialize()
        {
            base.OnInitialize();
        }
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Applies the current language once before subscribing, so the texts are right even if
            // no change event ever fires.
            OnLanguageChanged();
            LanguageProcessor.LanguageChanged += OnLanguageChanged;

            AppConfig.PropertyChanged += propertyName =>
            {
                // Only the output-directory setting matters here. Its change replaces the output
                // box text with the directory, which drops any file path shown there.
                if (propertyName == "TextToAudioOutputDir")
                {
                    UpdateOutput();
                }
            };
            SizeChanged += (c, g) => UpdateLayout();
            // Runs after OnLanguageChanged and sets the limit again based on voice availability,
            // recounting with the right value.
            CheckLocalValid();
        }
        private void btnConvertTextToAudio_Click(object sender, EventArgs e)
        {
            string text = txtTextToAudio.Text;
            // The check uses the untrimmed text, so text made only of spaces gets past it.
            if (string.IsNullOrEmpty(text))
            {
                MessageBoxForm.Show(FindForm(), Lang.Get("PleaseInputText"), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            ITextToAudioConverter converter = null;
            // The local path needs both a valid voice and the cloud box unchecked. With no voice
            // the checkbox is hidden and the cloud path is always used.
            if (TextToAudioLocalConverter.HasValidVoice && !chkUseCloud.IsChecked)
            {
                // use local
                converter = new TextToAudioLocalConverter(text)
                {
                    OutputDir = AppConfig.TextToAudioOutputDir,
                    OutputFileName = FileNameProcessor.GenerateFileName(FileNameRule.Datetime)
                };
                log.Info("Use local convert.");
            }
            else
            {
                // use cloud
                text = txtTextToAudio.Text.TrimStart().TrimEnd();
                // Estimates 0.36 seconds per character, so 500 characters become 180 seconds. The
                // result is only tested for being positive, and the converter still gets the full
                // text.
                var tipLimit = AudioTextConvertlimit(text.Length * 0.36);
                // Zero means there is no balance, the user chose to buy, or the user cancelled.
                if (tipLimit <= 0)
                {
                    return;
                }

                converter = new TextToAudioCloudConverter(text)
                {
                    OutputDir = AppConfig.TextToAudioOutputDir,
                    OutputFileName = FileNameProcessor.GenerateFileName(FileNameRule.Datetime)
                };
                log.Info("Use cloud convert.");
            }

            // Holds the running converter for btnCancelTextToAudio_Click. It is cleared again when
            // the run ends.
            btnConvertTextToAudio.Tag = converter;
            // While converting, Convert is disabled, Cancel is enabled and the input is locked.
            // The callback below undoes all four changes.
            btnConvertTextToAudio.Enabled = false;
            btnCancelTextToAudio.Enabled = true;
            lblTextToAudioProgress.Visible = true;
            txtTextToAudio.ReadOnly = true;
            Task.Factory.StartNew(() =>
            {
                bool VipCheck;
                // Blocks this background task until the conversion ends. A null path counts as
                // failure.
                string outputFile = converter.StartConvert(out VipCheck);
                // Every control change after the conversion is made inside this callback, not on
                // the task's own code path.
                SafeInvokeCallback((MethodInvoker)(() =>
                {
                    btnConvertTextToAudio.Tag = null;
                    btnConvertTextToAudio.Enabled = true;
                    btnCancelTextToAudio.Enabled = false;
                    lblTextToAudioProgress.Visible = false;
                    txtTextToAudio.ReadOnly = false;
                    if (outputFile == null)
                    {
                        MessageBoxForm.Show(FindForm(), Lang.Get("ConvertFailed"), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        // Clearing the box raises txtAudioCreated_TextChanged, which disables Play
                        // and the folder button.
                        txtAudioCreated.Text = "";
                    }
                    else
                    {
                        // A real file path enables Play through txtAudioCreated_TextChanged.
                        txtAudioCreated.Text = outputFile;
                        FileDirectoryProcessor.OpenDirectoryForFile(outputFile);
                    }
                    // update remain times when finished.
                    Task.Factory.StartNew(() =>
                    {
                        // Refreshes the account after every run, whether it failed or succeeded.
                        Passport.Instance.RefreshVipInfoFromServer();
                    });
                }), false);
            });
        }

        /// <summary>
        /// Returns how many seconds to allow, capped at the account's Duration, or 0 to stop. The
        /// Duration read does not wait for the refresh started just before it. For example, asking
        /// for 180 seconds with 100 left returns 100 if the user confirms.
        /// </summary>
        private double AudioTextConvertlimit(double seconds)
        {
            var limitSeconds = seconds;

            //update remain times with server
            Task.Factory.StartNew(() =>
            {
                Passport.Instance.RefreshVipInfoFromServer();
            });

            var accountSeconds = Passport.Instance.Duration;
            if (seconds > accountSeconds)
            {
                limitSeconds = accountSeconds;
            }
            // Splits the balance into minutes and seconds for the message. For example, 125 fills
            // {0} with 2 and {1} with 5.
            var tipStr = Lang.Get("convert_times_tip_2").Replace("{0}", (accountSeconds > 0 ? Math.Floor(accountSeconds / 60d) : 0).ToString()).Replace("{1}", (accountSeconds % 60).ToString());
            // With no balance only Buy or Cancel is offered, and both return 0. Buy also opens the
            // purchase view.
            if (accountSeconds <= 0)
            {
                if (MessageBox2Form.Show(FindForm(), tipStr, Lang.Get("popupTips"), ButtonsForConvert.BuyAndCancel) == DialogResult.Yes)
                {
                    Account.DisplayPurchase("VipForTextAudioConvert");
                    return 0;
                }
                return 0;
            }
            else
            {
                // With a balance, Yes opens the purchase view and stops, and Cancel stops. Any
                // other result, the confirm button, lets the conversion go ahead with the capped
                // seconds.
                var result2 = MessageBox2Form.Show(FindForm(), tipStr, Lang.Get("popupTips"), ButtonsForConvert.BuyAndSure);
                if (result2 == DialogResult.Yes)
                {
                    Account.DisplayPurchase("VipForTextAudioConvert");
                    return 0;
                }
                else if (result2 == DialogResult.Cancel)
                {
                    return 0;
                }
                else
                {
                    return limitSeconds;
                }
            }
        }

        private void btnCancelTextToAudio_Click(object sender, EventArgs e)
        {
            // Reads the converter that btnConvertTextToAudio_Click put in the Tag. The cancel
            // button is enabled only between that assignment and the end callback.
            var converter = btnConvertTextToAudio.Tag as ITextToAudioConverter;
            converter.StopConvert();
        }
        private void lnkAudioToText_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            AudioRecorderForm.ShowContent(ContentType.AudioText, -1);
        }
        private void btnFeedback_RegionClick(object sender, EventArgs e)
        {
            AudioRecorderForm.Instance.ShowFeedback();
        }
        private void btnTextToAudioClear_Click(object sender, EventArgs e)
        {
            // Clearing raises TextChanged, so the remaining-count label resets to the full limit.
            txtTextToAudio.Text = "";
        }
        private void btnTextToAudioPaste_Click(object sender, EventArgs e)
        {
            // Replaces the whole input only when the clipboard holds text. SetText then cuts the
            // text to the current limit.
            string str = ClipboardHelper.GetString();
            if (!string.IsNullOrEmpty(str))
            {
                txtTextToAudio.Text = str;
            }
        }

        /// <summary>
        /// The output box holds either a file or a directory. When empty, the configured directory
        /// opens. An existing file goes in as the second argument. Anything else is treated as a
        /// directory.
        /// </summary>
        private void btnTextToAudioOpenFolder_Click(object sender, EventArgs e)
        {
            string path = txtAudioCreated.Text;
            if (string.IsNullOrEmpty(path))
            {
                FileDirectoryProcessor.OpenDirectory(AppConfig.TextToAudioOutputDir, "");
                return;
            }
            if (File.Exists(path))
            {
                FileDirectoryProcessor.OpenDirectory("", path);
            }
            else
            {
                FileDirectoryProcessor.OpenDirectory(path, "");
            }
        }
        private void btnTextToAudioPlay_Click(object sender, EventArgs e)
        {
            // Hands the output box text to FileManager.OpenUrl. Play is enabled only when that
            // text names an existing file.
            FileManager.OpenUrl(txtAudioCreated.Text);
        }
        private void txtTextToAudio_TextChanged(object sender, EventArgs e)
        {
            UpdateLeftCharsCount();
        }

        /// <summary>
        /// The character cap for cloud mode. It is also inserted into the checkbox tooltip.
        /// </summary>
        private const int cloudTextLimit = 500;
        /// <summary>
        /// Trims the input to the current textLimit and shows how many remain. For example, 1800
        /// characters under a 2000 limit show 200. Setting Text here raises TextChanged again. That
        /// second pass finds exactly textLimit characters and changes nothing.
        /// </summary>
        private void SetText()
        {
            int unit = textLimit;
            txtTextToAudio.MaxLength = unit;
            var txtLen = unit - txtTextToAudio.Text.Length;
            if (txtLen < 0) // to prevent double input
            {
                txtTextToAudio.Text = txtTextToAudio.Text.Substring(0, unit);
            }
            // Fills the localized template with the remaining count, computed after any trim.
            lblInputTextLimit.Text = string.Format(Lang.Get("TextToAudioInputLimit"), unit - txtTextToAudio.Text.Length);
        }

        private void txtAudioCreated_TextChanged(object sender, EventArgs e)
        {
            // Play needs an existing file. The folder button also accepts an existing directory,
            // so the default output directory enables only the folder button.
            btnTextToAudioPlay.Enabled = File.Exists(txtAudioCreated.Text);
            btnTextToAudioDir.Enabled = btnTextToAudioPlay.Enabled || Directory.Exists(txtAudioCreated.Text);
        }

        private void btnBrowse_RegionClick(object sender, EventArgs e)
        {
            // Opens at the configured directory if it exists. Saving a choice sets the setting
            // that OnLoad's PropertyChanged handler watches.
            using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog())
            {
                folderBrowserDialog.Description = Lang.Get("SelectFolder");
                folderBrowserDialog.ShowNewFolderButton = true;
                folderBrowserDialog.RootFolder = Environment.SpecialFolder.Desktop;
                if (Directory.Exists(AppConfig.TextToAudioOutputDir))
                {
                    folderBrowserDialog.SelectedPath = AppConfig.TextToAudioOutputDir;
                }
                if (folderBrowserDialog.ShowDialog() == DialogResult.OK && !string.IsNullOrEmpty(folderBrowserDialog.SelectedPath))
                {
                    AppConfig.TextToAudioOutputDir = folderBrowserDialog.SelectedPath;
                }
            }
        }

        private void btnOpenFolder_RegionClick(object sender, EventArgs e)
        {
            // Uses the same file-or-directory rules as btnTextToAudioOpenFolder_Click.
            string path = txtAudioCreated.Text;
            if (string.IsNullOrEmpty(path))
            {
                FileDirectoryProcessor.OpenDirectory(AppConfig.TextToAudioOutputDir, "");
                return;
            }
            if (File.Exists(path))
            {
                FileDirectoryProcessor.OpenDirectory("", path);
            }
            else
            {
                FileDirectoryProcessor.OpenDirectory(path, "");
            }
        }

        /// <summary>
        /// One static pen shared by both paint handlers and all instances, never disposed here.
        /// </summary>
        static Pen borderPen = new Pen(Color.FromArgb(243, 243, 243));
        private void gpbInputText_Paint(object sender, PaintEventArgs e)
        {
            // The border sits 4 scaled pixels outside the input box on the left, top and right,
            // and ends 12 scaled pixels below the limit label. At scale 1 with the box at left 20,
            // the border starts at 16.
            int shiftOffsetX = DpiProcessor.GetScaledValue(4, ScaleXY.X);
            int startX = txtTextToAudio.Left - shiftOffsetX;
            int startY = txtTextToAudio.Top - shiftOffsetX;
            int endX = txtTextToAudio.Right + shiftOffsetX;
            int endY = lblInputTextLimit.Bottom + 3 * shiftOffsetX;
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            e.Graphics.DrawPath(borderPen, RoundedRectangle.Create(startX, startY, endX - startX, endY - startY, DpiProcessor.GetScaledValue(4, ScaleXY.X)));
        }

        private void gpbOutputAudio_Paint(object sender, PaintEventArgs e)
        {
            // The border starts 4 scaled pixels left of and 8 above the output box. It ends 12
            // scaled pixels right of the open-folder button and 8 below the box.
            int shiftOffsetX = DpiProcessor.GetScaledValue(4, ScaleXY.X);
            int startX = txtAudioCreated.Left - shiftOffsetX;
            int startY = txtAudioCreated.Top - 2 * shiftOffsetX;
            int endX = btnOpenFolder.Right + shiftOffsetX + 2 * shiftOffsetX;
            int endY = txtAudioCreated.Bottom + 2 * shiftOffsetX;
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            e.Graphics.DrawPath(borderPen, RoundedRectangle.Create(startX, startY, endX - startX, endY - startY, DpiProcessor.GetScaledValue(4, ScaleXY.X)));
        }
        private void gpbInputText_SizeChanged(object sender, EventArgs e)
        {
            //some bad code here, if you want layout beautiful, change the layout to code.
            txtTextToAudio.Height = gpbInputText.ClientSize.Height - DpiProcessor.GetScaledValue(40, ScaleXY.X) - txtTextToAudio.Top;

            lblInputTextLimit.Top = txtTextToAudio.Bottom;
            // Right-aligns the limit label 24 scaled pixels from the panel edge, just under the
            // text box.
            lblInputTextLimit.Left = gpbInputText.Width - DpiProcessor.GetScaledValue(24, ScaleXY.X) - lblInputTextLimit.Width;

            // Centers both title labels vertically on the Clear button. The hint label follows the
            // title with a 4-pixel gap.
            lblInputTitle.Top = btnTextToAudioClear.Top + (btnTextToAudioClear.Height - lblInputTitle.Height) / 2;
            lblInputTextToAudio.Top = btnTextToAudioClear.Top + (btnTextToAudioClear.Height - lblInputTextToAudio.Height) / 2;
            lblInputTextToAudio.Left = lblInputTitle.Right + DpiProcessor.GetScaledValue(4, ScaleXY.X);
        }

        private void gpbOutputAudio_SizeChanged(object sender, EventArgs e)
        {
            //some bad code here, if you want layout beautiful, change the layout to code.
            txtAudioCreated.Width = btnOpenFolder.Left - DpiProcessor.GetScaledValue(12, ScaleXY.X);
            txtAudioCreated.Top = btnOpenFolder.Top + (btnOpenFolder.Height - txtAudioCreated.Height) / 2;

            lblOutputTitle.Top = btnTextToAudioPlay.Top + (btnTextToAudioPlay.Height - lblOutputTitle.Height) / 2;
            lblTextToAudioProgress.Top = btnTextToAudioPlay.Top + (btnTextToAudioPlay.Height - lblTextToAudioProgress.Height) / 2;
            lblTextToAudioProgress.Left = lblOutputTitle.Right + DpiProcessor.GetScaledValue(4, ScaleXY.X);
            // Repaints the parent so the rounded border follows the moved controls.
            pnlTextToAudio.Invalidate();
        }

        private void chkUseCloud_IsCheckedChanged(object sender, EventArgs e)
        {
            // Cloud allows 500 characters and local allows 2000. Switching to cloud trims longer
            // text through SetText.
            SetLengthLimit(chkUseCloud.IsChecked ? cloudTextLimit : 2000);
        }

        private void UpdateOutput()
        {
            // Falls back to the default directory when the configured one is missing, and stores
            // that default in AppConfig.
            if (!Directory.Exists(AppConfig.TextToAudioOutputDir))
            {
                AppConfig.TextToAudioOutputDir = FileDirectoryProcessor.DefaultTextToAudioOutputDir;
            }
            txtAudioCreated.Text = AppConfig.TextToAudioOutputDir;
        }

        private void CheckLocalValid()
        {
            // Without a local voice the checkbox is hidden and the limit is 500. This matches the
            // convert handler, which then always goes to the cloud.
            if (TextToAudioLocalConverter.HasValidVoice)
            {
                //support local
                chkUseCloud.Visible = true;
                SetLengthLimit(2000);
            }
            else
            {
                chkUseCloud.Visible = false;
                SetLengthLimit(cloudTextLimit);
            }
        }
        /// <summary>
        /// Static, so one instance's SetLengthLimit changes the limit every instance uses on its
        /// next recount.
        /// </summary>
        private static int textLimit = 2000;
        private void SetLengthLimit(int limit)
        {
            // Stores the limit and then recounts at once, so MaxLength, trimming and the label all
            // take the new value.
            textLimit = limit;
            UpdateLeftCharsCount();
        }

        private void LoadVisualStyles()
        {
            lblTitle.Font = Fonts.Font14Bold;
            lblInputTitle.Font = lblOutputTitle.Font = Fonts.Font12Bold;
            lblInputTitle.ForeColor = lblOutputTitle.ForeColor = Color.FromArgb(65, 65, 65);

            // Sizes the folder icon for the current DPI before setting its normal, hover and
            // pressed images.
            btnOpenFolder.ImageSize = DpiProcessor.GetScaledSize(20, 20);
            btnOpenFolder.SetImages(ResMgr.Table.OpenFolderBtnNormal, ResMgr.Table.OpenFolderBtnHover, ResMgr.Table.OpenFolderBtnDown);
        }

        private void UpdateLayout()
        {
            // Suspends layout so the header and checkbox moves apply as one batch.
            this.SuspendLayout();
            lblTitle.Top = (pnlTop.Height - lblTitle.Height) / 2;
            // Widths are updated before positioning because each position depends on the new
            // width. Feedback is right-aligned 16 scaled pixels from the edge.
            btnFeedback.UpdateWidth();
            btnFeedback.Left = pnlTop.Width - DpiProcessor.GetScaledValue(16, ScaleXY.X) - btnFeedback.Width;

            chkUseCloud.UpdateWidth();
            // Places the checkbox 8 scaled pixels right of the link, centered on it vertically.
            chkUseCloud.Location = new Point(lnkAudioToText.Right + DpiProcessor.GetScaledValue(8, ScaleXY.X), lnkAudioToText.Top + (lnkAudioToText.Height - chkUseCloud.Height) / 2);

            this.ResumeLayout();
        }
        private void OnLanguageChanged()
        {
            // Reapplies every localized text, then recounts and lays out again, since new text
            // changes label and button widths.
            btnFeedback.CustomText = Lang.Get("Feedback");
            lblTitle.Text = string.Format("{0}", Lang.Get("TextToAudio"));
            lnkAudioToText.Text = Lang.Get("AudioToText");
            lblInputTitle.Text = Lang.Get("Input"); lblOutputTitle.Text = Lang.Get("Output");
            lblTextToAudioProgress.Text = Lang.Get("Converting");
            lblInputTextToAudio.Text = Lang.Get("InputTextToAudio"); btnConvertTextToAudio.CustomText = Lang.Get("Convert");
            btnCancelTextToAudio.CustomText = Lang.Get("Cancel");
            btnTextToAudioClear.CustomText = Lang.Get("ClearAll");
            btnTextToAudioPaste.CustomText = Lang.Get("PasteFromClipboard");
            btnTextToAudioDir.CustomText = Lang.Get("OpenFolder");
            btnOpenFolder.ToolTipText = Lang.Get("OpenFolder"); btnTextToAudioPlay.CustomText = Lang.Get("Play");
            chkUseCloud.CustomText = Lang.Get("UseCloudTextToAudio");
            // Replaces the placeholder in the tooltip with the cloud limit, 500.
            chkUseCloud.TooltipText = Lang.Get("ChartersLimited").Replace("[#Num#]", cloudTextLimit.ToString());

            UpdateLeftCharsCount();
            UpdateLayout();
        }
        private void UpdateLeftCharsCount()
        {
            // SetText is the single place that applies the limit and updates the count.
            SetText();
        }
        #region Designer controls
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        private ToolTip toolTip;
        private PanelEx pnlTop;
        private Label lblTitle;
        private PanelEx pnlTextToAudio;
        private RoundButton2 btnTextToAudioPlay;
        private RoundButton2 btnTextToAudioDir;
        private TextBox txtAudioCreated;
        private Label lblInputTextToAudio;
        private TextBox txtTextToAudio;
        private RoundButton2 btnCancelTextToAudio;
        private RoundButton2 btnConvertTextToAudio;
        private LinkLabel lnkAudioToText;
        private RoundButton btnFeedback;
        private Panel gpbOutputAudio;
        private Panel gpbInputText;
        private RoundButton2 btnTextToAudioClear;
        private RoundButton2 btnTextToAudioPaste;
        private Label lblInputTextLimit;
        private Label lblTextToAudioProgress;
        private Label lblOutputTitle;
        private Label lblInputTitle;
        private CircleButton btnOpenFolder;
        private CustomCheckBox chkUseCloud;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the components container, which owns the tooltip, before the base control's
            // disposal.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.pnlTop = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.btnFeedback = new Zenvitor.AudioRecorder.Controls.RoundButton();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlTextToAudio = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.chkUseCloud = new Zenvitor.AudioRecorder.Controls.CustomCheckBox();
            this.gpbOutputAudio = new System.Windows.Forms.Panel();
            this.btnOpenFolder = new Zenvitor.AudioRecorder.Controls.CircleButton();
            this.lblOutputTitle = new System.Windows.Forms.Label();
            this.lblTextToAudioProgress = new System.Windows.Forms.Label();
            this.txtAudioCreated = new System.Windows.Forms.TextBox();
            this.btnTextToAudioDir = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnTextToAudioPlay = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.gpbInputText = new System.Windows.Forms.Panel();
            this.lblInputTitle = new System.Windows.Forms.Label();
            this.lblInputTextLimit = new System.Windows.Forms.Label();
            this.btnTextToAudioClear = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnTextToAudioPaste = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.txtTextToAudio = new System.Windows.Forms.TextBox();
            this.lblInputTextToAudio = new System.Windows.Forms.Label();
            this.lnkAudioToText = new System.Windows.Forms.LinkLabel();
            this.btnCancelTextToAudio = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnConvertTextToAudio = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.pnlTop.SuspendLayout();
            this.pnlTextToAudio.SuspendLayout();
            this.gpbOutputAudio.SuspendLayout();
            this.gpbInputText.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTop
            // 
            this.pnlTop.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(114)))), ((int)(((byte)(191)))), ((int)(((byte)(213)))));
            this.pnlTop.Controls.Add(this.btnFeedback);
            this.pnlTop.Controls.Add(this.lblTitle);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Margin = new System.Windows.Forms.Padding(4);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(1110, 45);
            this.pnlTop.TabIndex = 2;
            // 
            // btnFeedback
            // 
            this.btnFeedback.AutoWidth = false;
            this.btnFeedback.BackColor = System.Drawing.Color.Transparent;
            this.btnFeedback.CheckedBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnFeedback.CustomText = "Feedback";
            this.btnFeedback.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnFeedback.HoverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(61)))), ((int)(((byte)(142)))), ((int)(((byte)(166)))));
            this.btnFeedback.HoverChecked = false;
            this.btnFeedback.HPadding = 12;
            this.btnFeedback.Image = null;
            this.btnFeedback.Location = new System.Drawing.Point(976, 9);
            this.btnFeedback.Margin = new System.Windows.Forms.Padding(6);
            this.btnFeedback.Name = "btnFeedback";
            this.btnFeedback.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnFeedback.Size = new System.Drawing.Size(111, 28);
            this.btnFeedback.TabIndex = 6;
            this.btnFeedback.RegionClick += new System.EventHandler(this.btnFeedback_RegionClick);
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.ForeColor = System.Drawing.Color.White;
            this.lblTitle.Location = new System.Drawing.Point(30, 10);
            this.lblTitle.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(165, 20);
            this.lblTitle.TabIndex = 5;
            this.lblTitle.Text = "Convert audio to text";
            // 
            // pnlTextToAudio
            // 
            this.pnlTextToAudio.Controls.Add(this.chkUseCloud);
            this.pnlTextToAudio.Controls.Add(this.gpbOutputAudio);
            this.pnlTextToAudio.Controls.Add(this.gpbInputText);
            this.pnlTextToAudio.Controls.Add(this.lnkAudioToText);
            this.pnlTextToAudio.Controls.Add(this.btnCancelTextToAudio);
            this.pnlTextToAudio.Controls.Add(this.btnConvertTextToAudio);
            this.pnlTextToAudio.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlTextToAudio.Location = new System.Drawing.Point(0, 45);
            this.pnlTextToAudio.Margin = new System.Windows.Forms.Padding(4);
            this.pnlTextToAudio.Name = "pnlTextToAudio";
            this.pnlTextToAudio.Size = new System.Drawing.Size(1110, 655);
            this.pnlTextToAudio.TabIndex = 6;
            // 
            // chkUseCloud
            // 
            this.chkUseCloud.BackColor = System.Drawing.Color.Transparent;
            this.chkUseCloud.Cursor = System.Windows.Forms.Cursors.Hand;
            this.chkUseCloud.CustomText = "Use cloud to convert";
            this.chkUseCloud.IsChecked = false;
            this.chkUseCloud.Location = new System.Drawing.Point(159, 608);
            this.chkUseCloud.Margin = new System.Windows.Forms.Padding(5);
            this.chkUseCloud.Name = "chkUseCloud";
            this.chkUseCloud.Size = new System.Drawing.Size(220, 30);
            this.chkUseCloud.TabIndex = 21;
            this.chkUseCloud.TooltipText = "";
            this.chkUseCloud.IsCheckedChanged += new System.EventHandler(this.chkUseCloud_IsCheckedChanged);
            // 
            // gpbOutputAudio
            // 
            this.gpbOutputAudio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gpbOutputAudio.Controls.Add(this.btnOpenFolder);
            this.gpbOutputAudio.Controls.Add(this.lblOutputTitle);
            this.gpbOutputAudio.Controls.Add(this.lblTextToAudioProgress);
            this.gpbOutputAudio.Controls.Add(this.txtAudioCreated);
            this.gpbOutputAudio.Controls.Add(this.btnTextToAudioDir);
            this.gpbOutputAudio.Controls.Add(this.btnTextToAudioPlay);
            this.gpbOutputAudio.Location = new System.Drawing.Point(25, 445);
            this.gpbOutputAudio.Margin = new System.Windows.Forms.Padding(4);
            this.gpbOutputAudio.Name = "gpbOutputAudio";
            this.gpbOutputAudio.Size = new System.Drawing.Size(1060, 115);
            this.gpbOutputAudio.TabIndex = 20;
            this.gpbOutputAudio.Text = "Output";
            this.gpbOutputAudio.SizeChanged += new System.EventHandler(this.gpbOutputAudio_SizeChanged);
            this.gpbOutputAudio.Paint += gpbOutputAudio_Paint;
            // 
            // btnOpenFolder
            // 
            this.btnOpenFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOpenFolder.BackColor = System.Drawing.Color.Transparent;
            this.btnOpenFolder.DownImage = null;
            this.btnOpenFolder.HoverImage = null;
            this.btnOpenFolder.ImageSize = new System.Drawing.Size(21, 21);
            this.btnOpenFolder.Location = new System.Drawing.Point(1004, 60);
            this.btnOpenFolder.Margin = new System.Windows.Forms.Padding(5, 6, 5, 6);
            this.btnOpenFolder.Name = "btnOpenFolder";
            this.btnOpenFolder.NormalImage = null;
            this.btnOpenFolder.Size = new System.Drawing.Size(25, 25);
            this.btnOpenFolder.TabIndex = 25;
            this.btnOpenFolder.ToolTipText = "";
            this.btnOpenFolder.RegionClick += new System.EventHandler(this.btnOpenFolder_RegionClick);
            // 
            // lblOutputTitle
            // 
            this.lblOutputTitle.AutoSize = true;
            this.lblOutputTitle.Location = new System.Drawing.Point(8, 0);
            this.lblOutputTitle.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblOutputTitle.Name = "lblOutputTitle";
            this.lblOutputTitle.Size = new System.Drawing.Size(61, 20);
            this.lblOutputTitle.TabIndex = 24;
            this.lblOutputTitle.Text = "Output";
            // 
            // lblTextToAudioProgress
            // 
            this.lblTextToAudioProgress.AutoSize = true;
            this.lblTextToAudioProgress.Location = new System.Drawing.Point(55, 0);
            this.lblTextToAudioProgress.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblTextToAudioProgress.Name = "lblTextToAudioProgress";
            this.lblTextToAudioProgress.Size = new System.Drawing.Size(31, 20);
            this.lblTextToAudioProgress.TabIndex = 22;
            this.lblTextToAudioProgress.Text = "0%";
            this.lblTextToAudioProgress.Visible = false;
            // 
            // txtAudioCreated
            // 
            this.txtAudioCreated.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtAudioCreated.BackColor = System.Drawing.Color.White;
            this.txtAudioCreated.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtAudioCreated.Location = new System.Drawing.Point(20, 62);
            this.txtAudioCreated.Margin = new System.Windows.Forms.Padding(4);
            this.txtAudioCreated.Name = "txtAudioCreated";
            this.txtAudioCreated.ReadOnly = true;
            this.txtAudioCreated.Size = new System.Drawing.Size(975, 20);
            this.txtAudioCreated.TabIndex = 9;
            this.txtAudioCreated.TextChanged += new System.EventHandler(this.txtAudioCreated_TextChanged);
            // 
            // btnTextToAudioDir
            // 
            this.btnTextToAudioDir.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnTextToAudioDir.AutoWidth = false;
            this.btnTextToAudioDir.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;
            this.btnTextToAudioDir.CustomText = "Choose folder";
            this.btnTextToAudioDir.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnTextToAudioDir.HoverImage = null;
            this.btnTextToAudioDir.Location = new System.Drawing.Point(778, 0);
            this.btnTextToAudioDir.Margin = new System.Windows.Forms.Padding(6);
            this.btnTextToAudioDir.Name = "btnTextToAudioDir";
            this.btnTextToAudioDir.NormalImage = null;
            this.btnTextToAudioDir.Size = new System.Drawing.Size(125, 30);
            this.btnTextToAudioDir.TabIndex = 10;
            this.btnTextToAudioDir.RegionClick += new System.EventHandler(this.btnBrowse_RegionClick);
            this.btnTextToAudioDir.Click += new System.EventHandler(this.btnBrowse_RegionClick);
            // 
            // btnTextToAudioPlay
            // 
            this.btnTextToAudioPlay.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnTextToAudioPlay.AutoWidth = false;
            this.btnTextToAudioPlay.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;
            this.btnTextToAudioPlay.CustomText = "Play";
            this.btnTextToAudioPlay.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnTextToAudioPlay.HoverImage = null;
            this.btnTextToAudioPlay.Location = new System.Drawing.Point(915, 0);
            this.btnTextToAudioPlay.Margin = new System.Windows.Forms.Padding(6);
            this.btnTextToAudioPlay.Name = "btnTextToAudioPlay";
            this.btnTextToAudioPlay.NormalImage = null;
            this.btnTextToAudioPlay.Size = new System.Drawing.Size(125, 30);
            this.btnTextToAudioPlay.Solid = true;
            this.btnTextToAudioPlay.TabIndex = 11;
            this.btnTextToAudioPlay.Click += new System.EventHandler(this.btnTextToAudioPlay_Click);
            // 
            // gpbInputText
            // 
            this.gpbInputText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gpbInputText.Controls.Add(this.lblInputTitle);
            this.gpbInputText.Controls.Add(this.lblInputTextLimit);
            this.gpbInputText.Controls.Add(this.btnTextToAudioClear);
            this.gpbInputText.Controls.Add(this.btnTextToAudioPaste);
            this.gpbInputText.Controls.Add(this.txtTextToAudio);
            this.gpbInputText.Controls.Add(this.lblInputTextToAudio);
            this.gpbInputText.Location = new System.Drawing.Point(25, 15);
            this.gpbInputText.Margin = new System.Windows.Forms.Padding(4);
            this.gpbInputText.Name = "gpbInputText";
            this.gpbInputText.Size = new System.Drawing.Size(1060, 392);
            this.gpbInputText.TabIndex = 16;
            this.gpbInputText.Text = "Input";
            this.gpbInputText.SizeChanged += new System.EventHandler(this.gpbInputText_SizeChanged);
            this.gpbInputText.Paint += gpbInputText_Paint;
            // 
            // lblInputTitle
            // 
            this.lblInputTitle.AutoSize = true;
            this.lblInputTitle.Location = new System.Drawing.Point(8, 0);
            this.lblInputTitle.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblInputTitle.Name = "lblInputTitle";
            this.lblInputTitle.Size = new System.Drawing.Size(47, 20);
            this.lblInputTitle.TabIndex = 21;
            this.lblInputTitle.Text = "Input";
            // 
            // lblInputTextLimit
            // 
            this.lblInputTextLimit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblInputTextLimit.AutoSize = true;
            this.lblInputTextLimit.Location = new System.Drawing.Point(854, 324);
            this.lblInputTextLimit.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblInputTextLimit.Name = "lblInputTextLimit";
            this.lblInputTextLimit.Size = new System.Drawing.Size(152, 20);
            this.lblInputTextLimit.TabIndex = 20;
            this.lblInputTextLimit.Text = " words can be input";
            // 
            // btnTextToAudioClear
            // 
            this.btnTextToAudioClear.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnTextToAudioClear.AutoWidth = false;
            this.btnTextToAudioClear.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;
            this.btnTextToAudioClear.CustomText = "Clear";
            this.btnTextToAudioClear.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnTextToAudioClear.HoverImage = null;
            this.btnTextToAudioClear.Location = new System.Drawing.Point(778, 0);
            this.btnTextToAudioClear.Margin = new System.Windows.Forms.Padding(6);
            this.btnTextToAudioClear.Name = "btnTextToAudioClear";
            this.btnTextToAudioClear.NormalImage = null;
            this.btnTextToAudioClear.Size = new System.Drawing.Size(125, 30);
            this.btnTextToAudioClear.TabIndex = 19;
            this.btnTextToAudioClear.Click += new System.EventHandler(this.btnTextToAudioClear_Click);
            // 
            // btnTextToAudioPaste
            // 
            this.btnTextToAudioPaste.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnTextToAudioPaste.AutoWidth = false;
            this.btnTextToAudioPaste.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.CobaltBlue;
            this.btnTextToAudioPaste.CustomText = "Paste from clipboard";
            this.btnTextToAudioPaste.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnTextToAudioPaste.HoverImage = null;
            this.btnTextToAudioPaste.Location = new System.Drawing.Point(915, 0);
            this.btnTextToAudioPaste.Margin = new System.Windows.Forms.Padding(6);
            this.btnTextToAudioPaste.Name = "btnTextToAudioPaste";
            this.btnTextToAudioPaste.NormalImage = null;
            this.btnTextToAudioPaste.Size = new System.Drawing.Size(125, 30);
            this.btnTextToAudioPaste.Solid = true;
            this.btnTextToAudioPaste.TabIndex = 18;
            this.btnTextToAudioPaste.Click += new System.EventHandler(this.btnTextToAudioPaste_Click);
            // 
            // txtTextToAudio
            // 
            this.txtTextToAudio.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtTextToAudio.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtTextToAudio.Location = new System.Drawing.Point(20, 55);
            this.txtTextToAudio.Margin = new System.Windows.Forms.Padding(4);
            this.txtTextToAudio.MaxLength = 2000;
            this.txtTextToAudio.Multiline = true;
            this.txtTextToAudio.Name = "txtTextToAudio";
            this.txtTextToAudio.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtTextToAudio.Size = new System.Drawing.Size(1015, 265);
            this.txtTextToAudio.TabIndex = 7;
            this.txtTextToAudio.TextChanged += new System.EventHandler(this.txtTextToAudio_TextChanged);
            // 
            // lblInputTextToAudio
            // 
            this.lblInputTextToAudio.AutoSize = true;
            this.lblInputTextToAudio.Location = new System.Drawing.Point(55, 0);
            this.lblInputTextToAudio.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblInputTextToAudio.Name = "lblInputTextToAudio";
            this.lblInputTextToAudio.Size = new System.Drawing.Size(130, 20);
            this.lblInputTextToAudio.TabIndex = 8;
            this.lblInputTextToAudio.Text = "Please input text";
            // 
            // lnkAudioToText
            // 
            this.lnkAudioToText.ActiveLinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(52)))), ((int)(((byte)(153)))), ((int)(((byte)(219)))));
            this.lnkAudioToText.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lnkAudioToText.AutoSize = true;
            this.lnkAudioToText.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lnkAudioToText.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(52)))), ((int)(((byte)(153)))), ((int)(((byte)(219)))));
            this.lnkAudioToText.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline;
            this.lnkAudioToText.LinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(52)))), ((int)(((byte)(153)))), ((int)(((byte)(219)))));
            this.lnkAudioToText.Location = new System.Drawing.Point(25, 608);
            this.lnkAudioToText.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lnkAudioToText.Name = "lnkAudioToText";
            this.lnkAudioToText.Size = new System.Drawing.Size(106, 20);
            this.lnkAudioToText.TabIndex = 15;
            this.lnkAudioToText.TabStop = true;
            this.lnkAudioToText.Text = "Audio to text";
            this.lnkAudioToText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lnkAudioToText.VisitedLinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(52)))), ((int)(((byte)(153)))), ((int)(((byte)(219)))));
            this.lnkAudioToText.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkAudioToText_LinkClicked);
            // 
            // btnCancelTextToAudio
            // 
            this.btnCancelTextToAudio.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancelTextToAudio.AutoWidth = false;
            this.btnCancelTextToAudio.CustomText = "Cancel";
            this.btnCancelTextToAudio.Enabled = false;
            this.btnCancelTextToAudio.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnCancelTextToAudio.HoverImage = null;
            this.btnCancelTextToAudio.Location = new System.Drawing.Point(962, 595);
            this.btnCancelTextToAudio.Margin = new System.Windows.Forms.Padding(6);
            this.btnCancelTextToAudio.Name = "btnCancelTextToAudio";
            this.btnCancelTextToAudio.NormalImage = null;
            this.btnCancelTextToAudio.Size = new System.Drawing.Size(125, 30);
            this.btnCancelTextToAudio.Solid = true;
            this.btnCancelTextToAudio.TabIndex = 3;
            this.btnCancelTextToAudio.Click += new System.EventHandler(this.btnCancelTextToAudio_Click);
            // 
            // btnConvertTextToAudio
            // 
            this.btnConvertTextToAudio.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnConvertTextToAudio.AutoWidth = false;
            this.btnConvertTextToAudio.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;
            this.btnConvertTextToAudio.CustomText = "Convert";
            this.btnConvertTextToAudio.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnConvertTextToAudio.HoverImage = null;
            this.btnConvertTextToAudio.Location = new System.Drawing.Point(818, 595);
            this.btnConvertTextToAudio.Margin = new System.Windows.Forms.Padding(6);
            this.btnConvertTextToAudio.Name = "btnConvertTextToAudio";
            this.btnConvertTextToAudio.NormalImage = null;
            this.btnConvertTextToAudio.Size = new System.Drawing.Size(125, 30);
            this.btnConvertTextToAudio.Solid = true;
            this.btnConvertTextToAudio.TabIndex = 2;
            this.btnConvertTextToAudio.Click += new System.EventHandler(this.btnConvertTextToAudio_Click);
            // 
            // TextAudioContent
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(120F, 120F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.pnlTextToAudio);
            this.Controls.Add(this.pnlTop);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "TextAudioContent";
            this.Size = new System.Drawing.Size(1110, 700);
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.pnlTextToAudio.ResumeLayout(false);
            this.pnlTextToAudio.PerformLayout();
            this.gpbOutputAudio.ResumeLayout(false);
            this.gpbOutputAudio.PerformLayout();
            this.gpbInputText.ResumeLayout(false);
            this.gpbInputText.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        #endregion
    }
}
