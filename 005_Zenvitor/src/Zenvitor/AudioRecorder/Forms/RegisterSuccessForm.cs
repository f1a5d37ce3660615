/*
 * Shows the thank-you dialog that appears after registration. The constructor builds the designer
 * controls, applies fonts, images and colours from the resource table, then fills every label with
 * localized text, putting the registered e-mail into the "RegistredFor" template. When the form is
 * resized, the separator keeps equal side margins. The bottom panel draws a one-pixel top border,
 * and OK closes the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.CommUtilities;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class RegisterSuccessForm : PopupFrameForm
    {
        /// <summary>
        /// Set only after InitializeComponent, so any resize raised while the designer code sets
        /// ClientSize is ignored.
        /// </summary>
        bool componentInitialize;
        public RegisterSuccessForm()
        {
            InitializeComponent();
            componentInitialize = true;
            this.TopMost = true;
            this.Font = Fonts.Font12;
            this.lblRemid.Font = Fonts.Font24Bold;
            this.lblRegEmail.Font = Fonts.Font14;
            this.lblBenefitTitle.Font = Fonts.Font14Bold;

            LoadVisualStyles();

            OnLanguageChanged();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);

            if (componentInitialize == true)
            {
                // Example: with Left 12 and client width 592, the width becomes 592 - 24 = 568,
                // leaving a 12-pixel margin on each side.
                lblSeperator.Width = this.ClientSize.Width - lblSeperator.Left * 2;
                lblSeperator.Height = 1;
            }
        }

        private void OnLanguageChanged()
        {
            this.Text = Lang.Get("ThankYou");

            lblRemid.Text = Lang.Get("ThankYou");
            // The placeholder token is replaced literally, so a localized string without the token
            // shows no e-mail.
            lblRegEmail.Text = Lang.Get("RegistredFor").Replace("[#email@email.com#]", RegisterMgr.GetRegisteredEmail());
            lblBenefitTitle.Text = Lang.Get("Benefits");
            lblBenefit1.Text = Lang.Get("Benefits1");
            lblBenefit2.Text = Lang.Get("Benefits2");
            lblBenefit3.Text = Lang.Get("Benefits3");
            lblBenefit4.Text = Lang.Get("Benefits4");
            lblBenefit5.Text = Lang.Get("Benefits5");
            btnOK.CustomText = Lang.Get("OK");
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // btnOK is also AcceptButton and CancelButton, so Enter and Escape close the form too.
            this.Close();
        }

        private void pnlBottom_Paint(object sender, PaintEventArgs e)
        {
            using (Pen pen = new Pen(ResMgr.Table.ContentSeperatorColor))
            {
                // The line runs along y = 0, separating the button strip from the content above.
                e.Graphics.DrawLine(pen, 0, 0, pnlBottom.ClientRectangle.Width, 0);
            }
        }

        private void LoadVisualStyles()
        {
            // All five rows share one tick image.
            picTick1.Image = picTick2.Image = picTick3.Image = picTick4.Image = picTick5.Image = ResMgr.Table.Tick;
            
            this.lblBenefitTitle.ForeColor = ResMgr.Table.RegisterBenifitTitleColor;

            this.btnOK.ColorStyle = RoundButton2.ColorStyles.Blue;
        }
    }
}
