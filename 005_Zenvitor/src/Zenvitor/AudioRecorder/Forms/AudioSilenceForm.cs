/*
 * Dialog that asks for a silence length in milliseconds and hands it back through SilenceLengthMS
 * when the user confirms. The constructor sets localized texts and a wrap width for the prompt.
 * UpdateLayout then stacks the spin box, the buttons and the form height under the prompt, both on
 * load and whenever the prompt is resized. OK copies the spin box value and closes with
 * DialogResult.OK; Cancel closes without touching the property.
 */
using System;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class AudioSilenceForm : PopupFrameForm
    {
        private System.ComponentModel.IContainer components = null;

        private Controls.RoundButton2 btnCancel;
        private Controls.RoundButton2 btnOK;
        private Label lblTip;
        private NumericUpDown nudLength;

        /// <summary>
        /// 静音长度，单位ms
        /// </summary>
        public long SilenceLengthMS { get; set; }

        #region 公开方法

        public AudioSilenceForm()
        {
            InitializeComponent();

            // DPI
            lblTip.MaximumSize = DpiProcessor.GetScaledSize(300, 100);

            btnOK.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;

            // The spin box also starts at 1000 through its designer value, but this assignment
            // does not feed it. SilenceLengthMS only changes again when OK is clicked.
            SilenceLengthMS = 1000;

            // Setting the prompt text can resize the auto-sized label, which raises SizeChanged
            // and runs UpdateLayout before the form has loaded.
            OnLanguageChanged();
        }

        #endregion

        #region 重写方法

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            UpdateLayout();
        }

       #endregion

        #region 事件响应

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The designer limits the value to 1–999999 with no decimal places, so the cast to
            // long keeps the whole number.
            SilenceLengthMS = (long)nudLength.Value;
            DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// The label is AutoSize with a capped width, so a longer translation wraps onto more lines
        /// and pushes the controls below it down.
        /// </summary>
        private void lblTip_SizeChanged(object sender, EventArgs e)
        {
            UpdateLayout();
        }

        #endregion

        /// <summary>
        /// Positions run top to bottom from the label's bottom edge. For example, with Bottom 69,
        /// padding 16 and PreferredHeight 23, the spin box goes at 77, the buttons at 116 and
        /// Height becomes 156.
        /// </summary>
        private void UpdateLayout()
        {
            SuspendLayout();

            int padding = DpiProcessor.GetScaledValue(16, ScaleXY.Y);
            int top = lblTip.Bottom + padding / 2;

            nudLength.Top = top;

            top += nudLength.PreferredHeight + padding;
            btnOK.Top = btnCancel.Top = top;
            top += btnOK.Height + padding;
            Height = top;

            ResumeLayout();
        }

        #region 私有方法

        private void OnLanguageChanged()
        {
            Text = Lang.Get("EditorTitle");

            lblTip.Text = Lang.Get("EditorEnterSilenceLength");

            btnOK.CustomText = Lang.Get("OK");
            btnCancel.CustomText = Lang.Get("Cancel");
        }

        #endregion

        #region 代码生成的

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要修改
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.nudLength = new System.Windows.Forms.NumericUpDown();
            this.lblTip = new System.Windows.Forms.Label();
            this.btnCancel = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnOK = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            ((System.ComponentModel.ISupportInitialize)(this.nudLength)).BeginInit();
            this.SuspendLayout();
            // 
            // nudLength
            // 
            this.nudLength.Location = new System.Drawing.Point(40, 96);
            this.nudLength.Maximum = new decimal(new int[] {
            999999,
            0,
            0,
            0});
            this.nudLength.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudLength.Name = "nudLength";
            this.nudLength.Size = new System.Drawing.Size(288, 23);
            this.nudLength.TabIndex = 165;
            this.nudLength.Value = new decimal(new int[] {
            1000,
            0,
            0,
            0});
            // 
            // lblTip
            // 
            this.lblTip.AutoSize = true;
            this.lblTip.Location = new System.Drawing.Point(34, 52);
            this.lblTip.Name = "lblTip";
            this.lblTip.Size = new System.Drawing.Size(210, 17);
            this.lblTip.TabIndex = 164;
            this.lblTip.Text = "Enter silence length in milliseconds";
            this.lblTip.SizeChanged += new System.EventHandler(this.lblTip_SizeChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.AutoWidth = false;
            this.btnCancel.CustomText = "Cancel";
            this.btnCancel.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnCancel.HoverImage = null;
            this.btnCancel.Location = new System.Drawing.Point(200, 148);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.NormalImage = null;
            this.btnCancel.Size = new System.Drawing.Size(112, 24);
            this.btnCancel.TabIndex = 163;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.AutoWidth = false;
            this.btnOK.CustomText = "OK";
            this.btnOK.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnOK.HoverImage = null;
            this.btnOK.Location = new System.Drawing.Point(52, 148);
            this.btnOK.Name = "btnOK";
            this.btnOK.NormalImage = null;
            this.btnOK.Size = new System.Drawing.Size(112, 24);
            this.btnOK.TabIndex = 162;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // AudioSilenceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(364, 196);
            this.Controls.Add(this.nudLength);
            this.Controls.Add(this.lblTip);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Name = "AudioSilenceForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "AudioSilenceForm";
            ((System.ComponentModel.ISupportInitialize)(this.nudLength)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #endregion
    }
}
