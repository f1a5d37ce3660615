/*
 * Shows a modal message dialog with a localized caption, message, optional icon and one or two
 * buttons, and returns the DialogResult of the button pressed. The static Show overloads handle
 * only OK, OKCancel and YesNo themselves and pass every other button set to the standard system
 * message box. For the handled sets they build the form, whose constructor fills in text, buttons
 * and icon, then choose where it is centred and run it modally with ShowDialog. The message is
 * measured once at construction, and the content panel and form grow taller when the text needs
 * more room than the default layout gives. The don't-ask-again flag is set between construction
 * and showing, applied in OnLoad, and read back by the click handlers.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class MessageBoxForm : PopupFrameForm
    {
        /// <summary>
        /// Set by callers after construction, while the constructor resets it to false, so it takes
        /// effect only through OnLoad.
        /// </summary>
        public bool ShowDontShowAgain { get; set; }

        /// <summary>
        /// True only when the check box was visible and checked at the moment either button was
        /// clicked.
        /// </summary>
        public bool DontShowAgainResult { get; private set; }

        /// <summary>
        /// Remembered so the click handlers can map the two buttons to Yes/No or OK/Cancel results.
        /// </summary>
        MessageBoxButtons showingButtons = MessageBoxButtons.OKCancel;

        Size defaultLabelSize = Size.Empty;

        StringFormat textStrFormat = new StringFormat(StringFormatFlags.NoClip);

        /// <summary>
        /// Button sets other than OK, OKCancel and YesNo never reach the custom form.
        /// </summary>
        public static DialogResult Show(Form owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            if(buttons == MessageBoxButtons.OK || buttons == MessageBoxButtons.OKCancel ||
                buttons == MessageBoxButtons.YesNo)
            {
                MessageBoxForm frm = new MessageBoxForm(text, caption, buttons, icon);
                // A missing, hidden or minimized owner gives no visible parent area, so the dialog
                // is centred on the screen instead.
                if(owner == null || !owner.Visible || owner.WindowState == FormWindowState.Minimized)
                {
                    frm.StartPosition = FormStartPosition.CenterScreen;
                }
                else
                {
                    frm.StartPosition = FormStartPosition.CenterParent;
                }

                using(frm)
                {
                    return frm.ShowDialog(owner);
                }
            }
            else
            {
                return System.Windows.Forms.MessageBox.Show(owner, text, caption, buttons, icon);
            }
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return MessageBoxForm.Show(null, text, caption, buttons, icon);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,
            bool showNotShowAgain, ref bool notShowAgainRet)
        {
            return MessageBoxForm.Show(null, text, caption, buttons, icon, showNotShowAgain, ref notShowAgainRet);
        }

        public static DialogResult Show(Form owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,
            bool showNotShowAgain, ref bool notShowAgainRet)
        {
            if(buttons == MessageBoxButtons.OK || buttons == MessageBoxButtons.OKCancel ||
                buttons == MessageBoxButtons.YesNo)
            {
                MessageBoxForm frm = new MessageBoxForm(text, caption, buttons, icon);
                frm.ShowDontShowAgain = showNotShowAgain;
                if(owner == null || !owner.Visible || owner.WindowState == FormWindowState.Minimized)
                {
                    frm.StartPosition = FormStartPosition.CenterScreen;
                }
                else
                {
                    frm.StartPosition = FormStartPosition.CenterParent;
                }

                DialogResult ret = frm.ShowDialog(owner);
                // notShowAgainRet is written only when the user answers OK or Yes; on Cancel or No
                // the caller's value stays as it was.
                if(ret == DialogResult.OK || ret == DialogResult.Yes)
                {
                    notShowAgainRet = frm.DontShowAgainResult;
                }

                frm.Dispose();
                return ret;
            }
            else
            {
                notShowAgainRet = false;
                return System.Windows.Forms.MessageBox.Show(owner, text, caption, buttons, icon);
            }
        }

        MessageBoxForm(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            InitializeComponent();

            this.Text = caption;
            this.Font = Fonts.Font12;
            this.btnOk.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;

            this.showingButtons = buttons;
            this.defaultLabelSize = this.lblMessage.Size;

            this.ShowDontShowAgain = false;
            this.DontShowAgainResult = false;

            // ShowText runs after the font is set, so the message is measured with the font it is
            // drawn in.
            ShowText(text);
            ShowButtons(buttons);
            ShowTheIcon(icon);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Applied here rather than in the constructor because Show sets ShowDontShowAgain only
            // after the form is built.
            this.chkNotShowAgain.Visible = this.ShowDontShowAgain;
        }

        void ShowText(string text)
        {
            lblMessage.Text = text;
            OnMessageLabelTextChanged();

            this.chkNotShowAgain.CustomText = Lang.Get("DonntAsk", false);            
            // Centres the check box vertically on the OK button; with the designer sizes (button
            // top 8, height 24, box height 26) it lands at 8 + 12 - 13 = 7.
            this.chkNotShowAgain.Top = (this.btnOk.Top + this.btnOk.Height / 2 - this.chkNotShowAgain.Height / 2);
        }

        void ShowButtons(MessageBoxButtons buttons)
        {
            switch(buttons)
            {
                case MessageBoxButtons.OKCancel:
                    this.btnOk.CustomText = Lang.Get("OK", false);
                    this.btnCancel.CustomText = Lang.Get("Cancel", false);
                    break;
                case MessageBoxButtons.YesNo:
                    this.btnOk.CustomText = Lang.Get("Yes", false);
                    this.btnCancel.CustomText = Lang.Get("No", false);
                    break;
                case MessageBoxButtons.OK:
                default:
                    this.btnOk.CustomText = Lang.Get("OK", false);

                    // With a single button, OK takes the Cancel button's place at the right, 326
                    // in the designer layout, and Cancel is hidden.
                    this.btnOk.Left = this.btnCancel.Left;
                    this.btnCancel.Visible = false;
                    break;
            }

        }

        void ShowTheIcon(MessageBoxIcon icon)
        {
            switch(icon)
            {
                case MessageBoxIcon.Error:
                    this.picIcon.Image = Resource.ResMgr.Table.MessageBoxError;
                    break;
                case MessageBoxIcon.Question:
                    this.picIcon.Image = Resource.ResMgr.Table.MessageBoxQuestion;
                    break;
                case MessageBoxIcon.Warning:
                    this.picIcon.Image = Resource.ResMgr.Table.MessageBoxWarn;
                    break;
                case MessageBoxIcon.Information:
                    this.picIcon.Image = Resource.ResMgr.Table.MessageBoxInfo;
                    break;
                default:
                    // Any other icon value, including None, hides the picture box and leaves the
                    // text where the designer put it.
                    this.picIcon.Visible = false;
                    break;
            }
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            // Recorded in both handlers so the flag reflects the box at closing time; setting
            // DialogResult then ends the modal ShowDialog.
            this.DontShowAgainResult = this.chkNotShowAgain.Visible && this.chkNotShowAgain.IsChecked;

            if(this.showingButtons == MessageBoxButtons.YesNo || this.showingButtons == MessageBoxButtons.YesNoCancel)
            {
                this.DialogResult = DialogResult.Yes;
            }
            else
            {
                this.DialogResult = DialogResult.OK;
            }
        }     

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DontShowAgainResult = this.chkNotShowAgain.Visible && this.chkNotShowAgain.IsChecked;

            if(this.showingButtons == MessageBoxButtons.YesNo || this.showingButtons == MessageBoxButtons.YesNoCancel)
            {
                this.DialogResult = DialogResult.No;
            }
            else
            {
                this.DialogResult = DialogResult.Cancel;
            }
        }   
     
        private void pnlButtons_Paint(object sender, PaintEventArgs e)
        {
            // Draws a separator along the top edge of the button panel; the pen is disposed after
            // each paint.
            using(Pen sepPen = new Pen(Resource.ResMgr.Table.ContentSeperatorColor))
            {
                e.Graphics.DrawLine(sepPen, 0, 0, this.pnlButtons.Width, 0);
            }
        }

        void UpdateLabelPos()
        {
            // Centres the label vertically within the content panel's full height.
            lblMessage.Top = this.pnlContent.Height / 2 - lblMessage.Height / 2;
        }

        void OnMessageLabelTextChanged()
        {
            SuspendLayout();

            using(Graphics g = lblMessage.CreateGraphics())
            {
                // Width is fixed to the label's width so the text wraps and only the height
                // varies.
                Size textSize = g.MeasureString(lblMessage.Text, lblMessage.Font, lblMessage.Width, textStrFormat).ToSize();

                // Adds two font lines of slack to the measured height; for example, text 40 px
                // high with a 16 px font gives a 72 px label.
                lblMessage.Height = textSize.Height + lblMessage.Font.Height * 2;
            }

            // Compared with the panel's inner height: the designer's 122 px panel with 18 px
            // padding leaves 86, so a 72 px label fits and nothing moves, while a 132 px label
            // makes the panel 168 px and the form 46 px taller.
            if(lblMessage.Height > pnlContent.Height - pnlContent.Padding.Top - pnlContent.Padding.Bottom)
            {
                int oldContentHeight = pnlContent.Height;

                pnlContent.Height = lblMessage.Height + pnlContent.Padding.Top + pnlContent.Padding.Bottom;
                // The form grows by the same amount so the button panel docked at the bottom keeps
                // its height.
                this.Height += (pnlContent.Height - oldContentHeight);

                UpdateLabelPos();
                // The icon follows the label's new top so both stay aligned.
                picIcon.Top = lblMessage.Top;
            }
            ResumeLayout();
        }
    }
}
