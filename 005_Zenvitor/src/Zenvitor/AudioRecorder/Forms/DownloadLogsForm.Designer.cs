using System;
using System.Windows.Forms;
using System.Drawing;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class DownloadLogsForm : PopupFrameForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private RoundButton2 btnCopy;
        private RoundButton2 btnOK;
        private TextBox textBox;

        /// <summary>
        /// Show log window with log data.
        /// </summary>
        public static void Show(Form owner, string logText)
        {
            using (DownloadLogsForm downloadLogsForm = new DownloadLogsForm())
            {
                downloadLogsForm.Owner = owner;
                if (downloadLogsForm.Owner == null ||
                    downloadLogsForm.Owner.WindowState == FormWindowState.Minimized ||
                    !downloadLogsForm.Owner.Visible)
                {
                    downloadLogsForm.StartPosition = FormStartPosition.CenterScreen;
                }
                else
                {
                    downloadLogsForm.StartPosition = FormStartPosition.CenterParent;
                }
                downloadLogsForm.textBox.Text = logText;
                downloadLogsForm.ShowDialog();
            }
        }

        /// <summary>
        /// Constructor, called in Show.
        /// </summary>
        private DownloadLogsForm()
        {
            InitializeComponent();
            LoadVisualStyle();
            OnLanguageChanged();
        }

        /// <summary>
        /// Enables or disables <c>btnCopy</c> 
        /// depending on whether <c>textBox</c> is empty.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            btnCopy.Enabled = !string.IsNullOrEmpty(textBox.Text);
        }

        /// <summary>
        /// Close window on clicking OK.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Copy log text to clipboard and display a message box.
        /// </summary>
        private void btnCopy_Click(object sender, EventArgs e)
        {
            textBox.SelectAll();
            textBox.Copy();
            if (AppConfig.DownShowLogCopyTip)
            {
                bool notShowAgain = true;
                MessageBoxForm.Show(this, Lang.Get("CopiedToClipboard"), Text,
                    MessageBoxButtons.OK, MessageBoxIcon.Information, true, ref notShowAgain);
                AppConfig.DownShowLogCopyTip = !notShowAgain;
            }
        }

        /// <summary>
        /// Loads the visual style/theme of the log form.
        /// </summary>
        private void LoadVisualStyle()
        {
            btnCopy.ColorStyle = RoundButton2.ColorStyles.Blue;
        }

        /// <summary>
        /// Updates the layout of all controls.
        /// The layout needs to be adjusted because the text may have changed.
        /// </summary>
        private void UpdateLayout()
        {
            textBox.Size = DpiProcessor.GetScaledSize(500, 372);
        }

        /// <summary>
        /// Updates any text on the UI if the language has been changed.
        /// </summary>
        private void OnLanguageChanged()
        {
            Text = Lang.Get("DownloadLogs");
            btnCopy.CustomText = Lang.Get("CopyToClipboard");
            btnOK.CustomText = Lang.Get("OK");
            UpdateLayout();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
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
            this.btnCopy = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnOK = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.textBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnCopy
            // 
            this.btnCopy.AutoWidth = false;
            this.btnCopy.CustomText = "Copy to clipboard";
            this.btnCopy.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnCopy.HoverImage = null;
            this.btnCopy.Location = new System.Drawing.Point(16, 440);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.NormalImage = null;
            this.btnCopy.Size = new System.Drawing.Size(158, 24);
            this.btnCopy.TabIndex = 1;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // btnOK
            // 
            this.btnOK.AutoWidth = false;
            this.btnOK.CustomText = "OK";
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnOK.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnOK.HoverImage = null;
            this.btnOK.Location = new System.Drawing.Point(404, 440);
            this.btnOK.Name = "btnOK";
            this.btnOK.NormalImage = null;
            this.btnOK.Size = new System.Drawing.Size(112, 24);
            this.btnOK.TabIndex = 2;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // textBox
            // 
            this.textBox.Location = new System.Drawing.Point(16, 52);
            this.textBox.Multiline = true;
            this.textBox.Name = "textBox";
            this.textBox.ReadOnly = true;
            this.textBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.textBox.Size = new System.Drawing.Size(500, 372);
            this.textBox.TabIndex = 3;
            // 
            // DownloadLogsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnOK;
            this.ClientSize = new System.Drawing.Size(532, 480);
            this.Controls.Add(this.textBox);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCopy);
            this.Name = "DownloadLogsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "DownloadLogsForm";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
