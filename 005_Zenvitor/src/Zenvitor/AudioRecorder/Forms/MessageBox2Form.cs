/*
 * The message box of the text-to-audio balance check. It shows a text with a Buy button and, by
 * ButtonsForConvert, either Cancel or OK: Buy closes it with Yes, Cancel (and the close button)
 * with Cancel, OK with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public enum ButtonsForConvert
    {
        BuyAndCancel,
        BuyAndSure,
    }

    public class MessageBox2Form : PopupFrameForm
    {
        private Label lblText;
        private RoundButton2 btnBuy;
        private RoundButton2 btnSecond;

        /// <summary>
        /// Shows the box modal to owner when owner is shown, else centred on the screen, and
        /// returns Yes, OK or Cancel.
        /// </summary>
        public static DialogResult Show(Form owner, string text, string caption, ButtonsForConvert buttons)
        {
            using (var form = new MessageBox2Form(text, caption, buttons))
            {
                if (owner == null || !owner.Visible || owner.WindowState == FormWindowState.Minimized)
                {
                    form.StartPosition = FormStartPosition.CenterScreen;
                    return form.ShowDialog();
                }
                form.StartPosition = FormStartPosition.CenterParent;
                return form.ShowDialog(owner);
            }
        }

        public MessageBox2Form(string text, string caption, ButtonsForConvert buttons)
        {
            InitializeComponent();
            this.Text = caption;
            this.lblText.Text = text;
            this.btnBuy.CustomText = Lang.Get("OrderNow");
            this.btnSecond.CustomText = Lang.Get(buttons == ButtonsForConvert.BuyAndSure ? "OK" : "Cancel");
            this.btnSecond.Tag = buttons == ButtonsForConvert.BuyAndSure ? DialogResult.OK : DialogResult.Cancel;
            UpdateLayout();
        }

        private void btnBuy_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Yes;
        }

        private void btnSecond_Click(object sender, EventArgs e)
        {
            DialogResult = (DialogResult)this.btnSecond.Tag;
        }

        /// <summary>
        /// The text under the header, the two buttons centred below it, the height fitted to them.
        /// </summary>
        private void UpdateLayout()
        {
            int padding = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            this.lblText.MaximumSize = new Size(ClientSize.Width - padding * 2, 0);
            this.lblText.Location = new Point(padding, this.Padding.Top + padding);
            this.lblText.Size = this.lblText.PreferredSize;
            int top = this.lblText.Bottom + padding;
            int left = (ClientSize.Width - this.btnBuy.Width - this.btnSecond.Width - padding) / 2;
            this.btnBuy.Location = new Point(left, top);
            this.btnSecond.Location = new Point(this.btnBuy.Right + padding, top);
            this.ClientSize = new Size(ClientSize.Width, this.btnBuy.Bottom + padding);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.lblText = new Label() { Name = "lblText", AutoSize = true, Font = Fonts.Font12 };
            this.btnBuy = new RoundButton2() { Name = "btnBuy", AutoWidth = false, Size = DpiProcessor.GetScaledSize(112, 28) };
            this.btnBuy.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnBuy.Click += new EventHandler(this.btnBuy_Click);
            this.btnSecond = new RoundButton2() { Name = "btnSecond", AutoWidth = false, Size = DpiProcessor.GetScaledSize(112, 28) };
            this.btnSecond.Click += new EventHandler(this.btnSecond_Click);
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.btnBuy);
            this.Controls.Add(this.btnSecond);
            this.ClientSize = DpiProcessor.GetScaledSize(420, 200);
            this.Name = "MessageBox2Form";
            this.ResumeLayout(false);
        }
    }
}
