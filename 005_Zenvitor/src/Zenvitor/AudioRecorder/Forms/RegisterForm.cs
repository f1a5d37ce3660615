/*
 * Shows a modal activation dialog with two modes, chosen by the registering flag: an entry mode
 * with email and code fields plus Register and Purchase buttons, and a registered mode that shows
 * the licence owner beside an award picture. ShowForm keeps at most one dialog open and brings an
 * existing one to the front. OnLoad fills the localized texts and applies the current mode. A
 * successful RegisterMgr.Register call shows a success dialog and closes this one with OK, and the
 * change-code link switches back to entry mode.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Properties;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class RegisterForm : PopupFrameForm
    {
        /// <summary>
        /// Set only while ShowForm's modal ShowDialog call is running, so a second call finds it
        /// non-null and reuses the open dialog.
        /// </summary>
        private static RegisterForm showingInstance;

        /// <summary>
        /// True shows the entry fields, false shows the licence owner; the constructor sets it from
        /// RegisterMgr.IsRegistered and lnkChangeCode sets it back to true.
        /// </summary>
        bool registering = true;

        public RegisterForm()
        {
            InitializeComponent();
            LoadVisualStyles();

            // Caps the owner label so a long email wraps, which keeps the PreferredWidth used in
            // UpdateLayout's centering bounded.
            lblRegisteredFor.MaximumSize = DpiProcessor.GetScaledSize(412, 80);

            // Both handlers apply the same rule: Register is enabled only while both boxes are
            // non-empty; text is not trimmed, so a space counts, and the designer starts the
            // button disabled.
            txtEmail.TextChanged += (sender, e) =>
            {
                btnRegister.Enabled = !string.IsNullOrEmpty(txtEmail.Text) && !string.IsNullOrEmpty(txtCode.Text);
            };
            txtCode.TextChanged += (sender, e) =>
            {
                btnRegister.Enabled = !string.IsNullOrEmpty(txtEmail.Text) && !string.IsNullOrEmpty(txtCode.Text);
            };

            registering = !RegisterMgr.IsRegistered;
        }

        /// <summary>
        /// A repeat call while the dialog is open returns at once; otherwise the call blocks until
        /// the dialog closes.
        /// </summary>
        public static void ShowForm(Form owner)
        {
            if (showingInstance != null)
            {
                showingInstance.BringToFront();
                return;
            }

            try
            {
                using (RegisterForm helpForm = new RegisterForm())
                {
                    showingInstance = helpForm;
                    helpForm.Owner = owner;

                    // Centring on a hidden or minimized owner would misplace the dialog, so those
                    // cases centre on the screen.
                    if (helpForm.Owner == null
                        || !helpForm.Owner.Visible
                        || helpForm.Owner.WindowState == FormWindowState.Minimized)
                    {
                        helpForm.StartPosition = FormStartPosition.CenterScreen;
                    }
                    else
                    {
                        helpForm.StartPosition = FormStartPosition.CenterParent;
                    }

                    helpForm.ShowDialog(owner);
                }
            }
            finally
            {
                // Runs even if ShowDialog throws, so a later call always creates a fresh dialog.
                showingInstance = null;
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Fills every text now, before the first paint, and again whenever the language
            // changes.
            OnLanguageChanged();
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
            FormClosed += (sender, args) => LanguageProcessor.LanguageChanged -= OnLanguageChanged;

            UpdateRegisteringStatus();
            UpdateRegisterInfo();
        }

        #region Events

        private void btnRegister_Click(object sender, EventArgs e)
        {
            //verify email
            string email = txtEmail.Text.Trim();
            if (string.IsNullOrEmpty(email) || !email.Contains("@") || !email.Contains("."))
            {
                // The localized text carries a [#NewLine#] token, which is replaced with a real
                // line break.
                MessageBoxForm.Show(Lang.Get("InvalidEmail").Replace("[#NewLine#]", "\n"),
                    Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            //verify code
            string code = txtCode.Text.Trim();
            if (string.IsNullOrEmpty(code))
            {
                MessageBoxForm.Show(Lang.Get("InvalidCode"), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // On success the confirmation dialog is shown first, and only after it closes does
            // setting DialogResult close this form.
            if (RegisterMgr.Register(email, code))
            {
                using (RegisterSuccessForm form = new RegisterSuccessForm())
                {
                    form.ShowDialog();
                }

                this.DialogResult = DialogResult.OK;
            }
            else
            {
                MessageBoxForm.Show(Lang.Get("InvalidCode"), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void btnPurchase_Click(object sender, EventArgs e)
        {
            FileManager.OpenUrl(Url.Purchase);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Only the view changes; the existing registration stays in place until a new code is
        /// registered.
        /// </summary>
        private void lnkChangeCode_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            registering = true;

            UpdateRegisteringStatus();
        }

        /// <summary>
        /// Draws a one-pixel line across the top edge of the bottom panel to separate it from the
        /// content.
        /// </summary>
        private void pnlBottom_Paint(object sender, PaintEventArgs e)
        {
            using (Pen pen = new Pen(ResMgr.Table.ContentSeperatorColor))
                e.Graphics.DrawLine(pen, 0, 0, pnlBottom.ClientRectangle.Width, 0);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The entry controls and the owner controls are always given opposite visibility, so only
        /// one mode shows at a time.
        /// </summary>
        private void UpdateRegisteringStatus()
        {
            lblTip.Text = registering ? Lang.Get("RegisterredNote") : Lang.Get("ThankYou");
            lblEmail.Visible = lblCode.Visible = txtEmail.Visible = txtCode.Visible = registering;
            lnkChangeCode.Visible = !registering;
            lblRegisteredFor.Visible = picAward.Visible = !registering;

            btnRegister.Visible = btnPurchase.Visible = registering;

            // In registered mode the same button reads OK; its designer DialogResult of Cancel
            // still closes the dialog.
            if (registering)
                btnCancel.CustomText = Lang.Get("Cancel");
            else
                btnCancel.CustomText = Lang.Get("OK");
        }

        private void UpdateRegisterInfo()
        {
            lblRegisteredFor.Text = !RegisterMgr.IsRegistered ? "" : Lang.Get("RegistredFor").Replace("[#email@email.com#]", RegisterMgr.GetRegisteredEmail());
        }

        private void LoadVisualStyles()
        {
            lblTip.Font = Fonts.Font14Bold;
            lblRegisteredFor.Font = Fonts.Font16;

            picIcon.Image = ResMgr.Table.RegisterIcon;
            picAward.Image = ResMgr.Table.RegisterAward;
        }

        private void UpdateLayout()
        {
            lblTip.Size = DpiProcessor.GetScaledSize(436, 98);
            // Centres the link vertically on the Cancel button's middle.
            lnkChangeCode.Top = btnCancel.Top + (btnCancel.Height - lnkChangeCode.Height) / 2;
            lblSeperator.Width = ClientSize.Width - lblSeperator.Left * 2;
            lblSeperator.Height = 1;

            lblEmail.Size = lblCode.Size = DpiProcessor.GetScaledSize(500, 24);

            // Centres the award picture and owner label as one group in gpbNote; e.g. a 550x172
            // client area gives a centre of (275, 86), and with a 200-pixel label the width is
            // 23+4+200 = 227, so the picture sits at 162 and the label at 189.
            Rectangle rect = gpbNote.ClientRectangle;
            var pt = new Point(rect.Left + gpbNote.ClientRectangle.Width / 2, gpbNote.ClientRectangle.Top + gpbNote.ClientRectangle.Height / 2);
            int gap = 4;
            int width = picAward.Width + gap + lblRegisteredFor.PreferredWidth;
            picAward.Left = pt.X - width / 2;
            lblRegisteredFor.Left = picAward.Right + gap;
            picAward.Top = pt.Y - picAward.Height / 2;
            lblRegisteredFor.Top = pt.Y - lblRegisteredFor.PreferredHeight / 2;
        }

        #endregion

        #region Language Support

        private void OnLanguageChanged()
        {
            Text = Lang.Get("Register");

            // Repeats UpdateRegisteringStatus's choice of text so a language switch keeps the
            // mode-specific wording.
            lblTip.Text = registering ? Lang.Get("RegisterredNote") : Lang.Get("ThankYou");
            lblNote.Text = Lang.Get("CaseSensitive");
            lblEmail.Text = Lang.Get("EmailAddress");
            lblCode.Text = Lang.Get("RegistrationCode");

            btnRegister.CustomText = Lang.Get("Register");
            btnPurchase.CustomText = Lang.Get("OrderNow");
            lnkChangeCode.Text = Lang.Get("ChangeLicense");

            btnCancel.CustomText = registering ? Lang.Get("Cancel") : Lang.Get("OK");

            UpdateRegisterInfo();
            // Runs after UpdateRegisterInfo so the centring uses the owner label's newly
            // translated width.
            UpdateLayout();
        }

        #endregion

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;
        private Label lblSeperator;
        private PictureBox picIcon;
        private Label lblTip;
        private Label lblNote;
        private RoundButton2 btnCancel;
        private RoundButton2 btnPurchase;
        private RoundButton2 btnRegister;
        private Panel pnlBottom;
        private Panel pnlContent;
        private GroupBox gpbNote;
        private TextBox txtEmail;
        private TextBox txtCode;
        private Label lblCode;
        private Label lblEmail;
        private Label lblRegisteredFor;
        private LinkLabel lnkChangeCode;
        private PictureBox picAward;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// btnRegister starts disabled and is the AcceptButton; btnCancel is the CancelButton and
        /// returns DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblSeperator = new Label();
            this.picIcon = new PictureBox();
            this.lblTip = new Label();
            this.lblNote = new Label();
            this.btnCancel = new RoundButton2();
            this.btnPurchase = new RoundButton2();
            this.btnRegister = new RoundButton2();
            this.pnlBottom = new Panel();
            this.lnkChangeCode = new LinkLabel();
            this.pnlContent = new Panel();
            this.gpbNote = new GroupBox();
            this.txtEmail = new TextBox();
            this.txtCode = new TextBox();
            this.lblCode = new Label();
            this.lblRegisteredFor = new Label();
            this.lblEmail = new Label();
            this.picAward = new PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).BeginInit();
            this.pnlBottom.SuspendLayout();
            this.pnlContent.SuspendLayout();
            this.gpbNote.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picAward)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSeperator
            // 
            this.lblSeperator.BackColor = Color.FromArgb(200, 211, 219);
            this.lblSeperator.Location = new Point(12, 125);
            this.lblSeperator.Name = "lblSeperator";
            this.lblSeperator.Size = new Size(560, 1);
            this.lblSeperator.TabIndex = 5;
            // 
            // picIcon
            // 
            this.picIcon.Location = new Point(16, 12);
            this.picIcon.Name = "picIcon";
            this.picIcon.Size = new Size(98, 98);
            this.picIcon.SizeMode = PictureBoxSizeMode.Zoom;
            this.picIcon.TabIndex = 4;
            this.picIcon.TabStop = false;
            // 
            // lblTip
            // 
            this.lblTip.ForeColor = Color.FromArgb(255, 108, 0);
            this.lblTip.Location = new Point(129, 12);
            this.lblTip.Name = "lblTip";
            this.lblTip.Size = new Size(436, 98);
            this.lblTip.TabIndex = 3;
            this.lblTip.Text = "Tips";
            this.lblTip.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblNote
            // 
            this.lblNote.AutoSize = true;
            this.lblNote.ForeColor = Color.FromArgb(27, 119, 204);
            this.lblNote.Location = new Point(28, 142);
            this.lblNote.Name = "lblNote";
            this.lblNote.Size = new Size(40, 17);
            this.lblNote.TabIndex = 6;
            this.lblNote.Text = "Note:";
            this.lblNote.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // btnCancel
            // 
            this.btnCancel.AutoWidth = false;
            this.btnCancel.CustomText = "Cancel";
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Font = new Font("Microsoft YaHei UI", 9F);
            this.btnCancel.HoverImage = null;
            this.btnCancel.Location = new Point(465, 9);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.NormalImage = null;
            this.btnCancel.Size = new Size(100, 24);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // btnPurchase
            // 
            this.btnPurchase.AutoWidth = false;
            this.btnPurchase.ColorStyle = RoundButton2.ColorStyles.Green;
            this.btnPurchase.CustomText = "Purchase";
            this.btnPurchase.Font = new Font("Microsoft YaHei UI", 9F);
            this.btnPurchase.HoverImage = null;
            this.btnPurchase.Location = new Point(351, 9);
            this.btnPurchase.Name = "btnPurchase";
            this.btnPurchase.NormalImage = null;
            this.btnPurchase.Size = new Size(100, 24);
            this.btnPurchase.Solid = true;
            this.btnPurchase.TabIndex = 3;
            this.btnPurchase.Click += new EventHandler(this.btnPurchase_Click);
            // 
            // btnRegister
            // 
            this.btnRegister.AutoWidth = false;
            this.btnRegister.ColorStyle = RoundButton2.ColorStyles.CobaltBlue;
            this.btnRegister.CustomText = "Register";
            this.btnRegister.Enabled = false;
            this.btnRegister.Font = new Font("Microsoft YaHei UI", 9F);
            this.btnRegister.HoverImage = null;
            this.btnRegister.Location = new Point(237, 9);
            this.btnRegister.Name = "btnRegister";
            this.btnRegister.NormalImage = null;
            this.btnRegister.Size = new Size(100, 24);
            this.btnRegister.Solid = true;
            this.btnRegister.TabIndex = 2;
            this.btnRegister.Click += new EventHandler(this.btnRegister_Click);
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.lnkChangeCode);
            this.pnlBottom.Controls.Add(this.btnRegister);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Controls.Add(this.btnPurchase);
            this.pnlBottom.Dock = DockStyle.Bottom;
            this.pnlBottom.Location = new Point(0, 366);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new Size(584, 42);
            this.pnlBottom.TabIndex = 9;
            this.pnlBottom.Paint += new PaintEventHandler(this.pnlBottom_Paint);
            // 
            // lnkChangeCode
            // 
            this.lnkChangeCode.ActiveLinkColor = Color.FromArgb(52, 153, 219);
            this.lnkChangeCode.AutoSize = true;
            this.lnkChangeCode.ForeColor = Color.FromArgb(52, 153, 219);
            this.lnkChangeCode.LinkBehavior = LinkBehavior.NeverUnderline;
            this.lnkChangeCode.LinkColor = Color.FromArgb(52, 153, 219);
            this.lnkChangeCode.Location = new Point(16, 8);
            this.lnkChangeCode.Name = "lnkChangeCode";
            this.lnkChangeCode.Size = new Size(134, 17);
            this.lnkChangeCode.TabIndex = 5;
            this.lnkChangeCode.TabStop = true;
            this.lnkChangeCode.Text = "Change register code";
            this.lnkChangeCode.TextAlign = ContentAlignment.MiddleLeft;
            this.lnkChangeCode.VisitedLinkColor = Color.FromArgb(52, 153, 219);
            this.lnkChangeCode.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkChangeCode_LinkClicked);
            // 
            // pnlContent
            // 
            this.pnlContent.Controls.Add(this.lblNote);
            this.pnlContent.Controls.Add(this.lblSeperator);
            this.pnlContent.Controls.Add(this.picIcon);
            this.pnlContent.Controls.Add(this.lblTip);
            this.pnlContent.Controls.Add(this.gpbNote);
            this.pnlContent.Dock = DockStyle.Fill;
            this.pnlContent.Location = new Point(0, 36);
            this.pnlContent.Name = "pnlContent";
            this.pnlContent.Size = new Size(584, 330);
            this.pnlContent.TabIndex = 10;
            // 
            // gpbNote
            // 
            this.gpbNote.Controls.Add(this.txtEmail);
            this.gpbNote.Controls.Add(this.txtCode);
            this.gpbNote.Controls.Add(this.lblCode);
            this.gpbNote.Controls.Add(this.lblRegisteredFor);
            this.gpbNote.Controls.Add(this.lblEmail);
            this.gpbNote.Controls.Add(this.picAward);
            this.gpbNote.Location = new Point(16, 144);
            this.gpbNote.Name = "gpbNote";
            this.gpbNote.Size = new Size(550, 172);
            this.gpbNote.TabIndex = 9;
            this.gpbNote.TabStop = false;
            // 
            // txtEmail
            // 
            this.txtEmail.Location = new Point(25, 61);
            this.txtEmail.Name = "txtEmail";
            this.txtEmail.Size = new Size(500, 23);
            this.txtEmail.TabIndex = 9;
            // 
            // txtCode
            // 
            this.txtCode.Location = new Point(25, 124);
            this.txtCode.Name = "txtCode";
            this.txtCode.Size = new Size(500, 23);
            this.txtCode.TabIndex = 10;
            // 
            // lblCode
            // 
            this.lblCode.Location = new Point(25, 93);
            this.lblCode.Name = "lblCode";
            this.lblCode.Size = new Size(500, 24);
            this.lblCode.TabIndex = 12;
            this.lblCode.Text = "Register code:";
            this.lblCode.TextAlign = ContentAlignment.BottomLeft;
            // 
            // lblRegisteredFor
            // 
            this.lblRegisteredFor.AutoSize = true;
            this.lblRegisteredFor.Location = new Point(113, 80);
            this.lblRegisteredFor.Name = "lblRegisteredFor";
            this.lblRegisteredFor.Size = new Size(0, 17);
            this.lblRegisteredFor.TabIndex = 13;
            this.lblRegisteredFor.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblEmail
            // 
            this.lblEmail.Location = new Point(25, 30);
            this.lblEmail.Name = "lblEmail";
            this.lblEmail.Size = new Size(500, 24);
            this.lblEmail.TabIndex = 11;
            this.lblEmail.Text = "Email address:";
            this.lblEmail.TextAlign = ContentAlignment.BottomLeft;
            // 
            // picAward
            // 
            this.picAward.Image = Resources.award;
            this.picAward.Location = new Point(75, 76);
            this.picAward.Name = "picAward";
            this.picAward.Size = new Size(23, 32);
            this.picAward.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picAward.TabIndex = 14;
            this.picAward.TabStop = false;
            // 
            // RegisterForm
            // 
            this.AcceptButton = this.btnRegister;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(584, 408);
            this.Controls.Add(this.pnlContent);
            this.Controls.Add(this.pnlBottom);
            this.ForeColor = Color.FromArgb(33, 33, 33);
            this.Margin = new Padding(9);
            this.MaximumSize = new Size(3240, 2076);
            this.Name = "RegisterForm";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "RegisterForm";
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).EndInit();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.pnlContent.ResumeLayout(false);
            this.pnlContent.PerformLayout();
            this.gpbNote.ResumeLayout(false);
            this.gpbNote.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picAward)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
