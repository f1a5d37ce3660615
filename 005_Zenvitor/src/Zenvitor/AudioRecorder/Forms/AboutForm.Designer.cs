using System;
using System.Windows.Forms;
using System.Drawing;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class AboutForm : PopupFrameForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// The currently showing form instance.
        /// </summary>
        private static AboutForm showingInstance = null;

        private PictureBox picLogo;

        private Label lblName;
        private Label lblVersion;
        private Label lblCopyright;
        private Label lblReg;
        private LinkLabel lnkHomePage;

        private RoundButton2 btnOK;
        private RoundButton2 btnRegister;

        /// <summary>
        /// Shows the about form in the form of dialog.
        /// </summary>
        public static void ShowForm(IWin32Window owner)
        {
            if (showingInstance != null)
            {
                showingInstance.BringToFront();
                return;
            }
            try
            {
                showingInstance = new AboutForm();

                showingInstance.Owner = owner as Form;
                if (showingInstance.Owner == null ||
                    !showingInstance.Owner.Visible ||
                    showingInstance.Owner.WindowState == FormWindowState.Minimized)
                {
                    showingInstance.StartPosition = FormStartPosition.CenterScreen;
                    showingInstance.ShowDialog();
                }
                else
                {
                    showingInstance.StartPosition = FormStartPosition.CenterParent;
                    showingInstance.ShowDialog(owner);
                }
            }
            catch { }
            finally
            {
                showingInstance = null;
            }
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        private AboutForm()
        {
            InitializeComponent();
            LoadVisualStyle();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            btnRegister.Visible = !RegisterMgr.IsRegistered;

            OnLanguageChanged();
            Processors.LanguageProcessor.LanguageChanged += OnLanguageChanged;
            FormClosed += (sender, args) => Processors.LanguageProcessor.LanguageChanged -= OnLanguageChanged;
        }

        private void ShowRegInfo()
        {
            if (RegisterMgr.IsRegistered)
            {
                lblReg.Text = Lang.Get("RegistredFor").Replace("[#email@email.com#]", RegisterMgr.GetRegisteredEmail());
            }
            else
            {
                lblReg.Text = Lang.Get("Unregistered");
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        private void btnRegister_Click(object sender, EventArgs e)
        {
            RegisterForm.ShowForm(null);
        }

        private void lnkHomePage_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            FileManager.OpenUrl(Url.HomePage);
        }

        private void LoadVisualStyle()
        {
            lblName.Font = Fonts.Font18Bold;
            lnkHomePage.Font = Fonts.Font12Italic;
            btnRegister.Font = Fonts.Font12;

            lnkHomePage.LinkColor =
                lnkHomePage.VisitedLinkColor =
                lnkHomePage.ActiveLinkColor =
                lnkHomePage.ForeColor = ResMgr.Table.ContentHighlightColor;
            picLogo.Image = ResMgr.Table.AboutLogo;
        }

        private void UpdateLayout()
        {
            SuspendLayout();

            picLogo.Size = DpiProcessor.GetScaledSize(154, 124);
            int hInterval = DpiProcessor.GetScaledValue(8, ScaleXY.Y);
            lblName.Top = picLogo.Top;
            lblVersion.Top = lblName.Bottom + hInterval;
            lblCopyright.Top = lblVersion.Bottom + hInterval * 3 / 2;

            lnkHomePage.Top = lblCopyright.Bottom + hInterval;
            lblReg.Top = lnkHomePage.Bottom + hInterval;

            ResumeLayout();
        }

        private void OnLanguageChanged()
        {
            Text = Lang.Get("About");
            lblName.Text = App.Name;
            lblVersion.Text = App.Version;
            lblCopyright.Text = App.Copyright;
            lnkHomePage.Text = Url.HomePage;

            btnRegister.CustomText = Lang.Get("Register");
            btnOK.CustomText = Lang.Get("OK");

            ShowRegInfo();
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
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.lblName = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.lblCopyright = new System.Windows.Forms.Label();
            this.lblReg = new System.Windows.Forms.Label();
            this.lnkHomePage = new System.Windows.Forms.LinkLabel();
            this.btnOK = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnRegister = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // picLogo
            // 
            this.picLogo.Location = new System.Drawing.Point(50, 64);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(154, 124);
            this.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picLogo.TabIndex = 0;
            this.picLogo.TabStop = false;
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(234, 64);
            this.lblName.MaximumSize = new System.Drawing.Size(380, 300);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(163, 17);
            this.lblName.TabIndex = 1;
            this.lblName.Text = "Streaming Audio Recorder";
            // 
            // lblVersion
            // 
            this.lblVersion.AutoSize = true;
            this.lblVersion.Location = new System.Drawing.Point(236, 90);
            this.lblVersion.MaximumSize = new System.Drawing.Size(380, 300);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(43, 17);
            this.lblVersion.TabIndex = 2;
            this.lblVersion.Text = "V4.0.0";
            // 
            // lblCopyright
            // 
            this.lblCopyright.AutoSize = true;
            this.lblCopyright.Location = new System.Drawing.Point(236, 116);
            this.lblCopyright.MaximumSize = new System.Drawing.Size(380, 300);
            this.lblCopyright.Name = "lblCopyright";
            this.lblCopyright.Size = new System.Drawing.Size(65, 17);
            this.lblCopyright.TabIndex = 3;
            this.lblCopyright.Text = "Copyright";
            // 
            // lblReg
            // 
            this.lblReg.AutoSize = true;
            this.lblReg.Location = new System.Drawing.Point(236, 168);
            this.lblReg.MaximumSize = new System.Drawing.Size(380, 300);
            this.lblReg.Name = "lblReg";
            this.lblReg.Size = new System.Drawing.Size(65, 17);
            this.lblReg.TabIndex = 4;
            this.lblReg.Text = "Copyright";
            // 
            // lnkHomePage
            // 
            this.lnkHomePage.AutoSize = true;
            this.lnkHomePage.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
            this.lnkHomePage.Location = new System.Drawing.Point(236, 142);
            this.lnkHomePage.MaximumSize = new System.Drawing.Size(380, 300);
            this.lnkHomePage.Name = "lnkHomePage";
            this.lnkHomePage.Size = new System.Drawing.Size(77, 17);
            this.lnkHomePage.TabIndex = 5;
            this.lnkHomePage.TabStop = true;
            this.lnkHomePage.Text = "Home page";
            this.lnkHomePage.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkHomePage_LinkClicked);
            //
            // btnOK
            // 
            this.btnOK.AutoWidth = false;
            this.btnOK.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;
            this.btnOK.CustomText = "OK";
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnOK.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnOK.HoverImage = null;
            this.btnOK.Location = new System.Drawing.Point(436, 228);
            this.btnOK.Name = "btnOK";
            this.btnOK.NormalImage = null;
            this.btnOK.Size = new System.Drawing.Size(136, 24);
            this.btnOK.TabIndex = 6;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnRegister
            // 
            this.btnRegister.AutoWidth = false;
            this.btnRegister.BackColor = System.Drawing.Color.Transparent;
            this.btnRegister.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.CobaltBlue;
            this.btnRegister.CustomText = "Register";
            this.btnRegister.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnRegister.HoverImage = null;
            this.btnRegister.Location = new System.Drawing.Point(236, 228);
            this.btnRegister.Name = "btnRegister";
            this.btnRegister.NormalImage = null;
            this.btnRegister.Size = new System.Drawing.Size(136, 24);
            this.btnRegister.Solid = true;
            this.btnRegister.TabIndex = 7;
            this.btnRegister.Click += new System.EventHandler(this.btnRegister_Click);
            // 
            // AboutForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnOK;
            this.ClientSize = new System.Drawing.Size(624, 276);
            this.Controls.Add(this.btnRegister);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lnkHomePage);
            this.Controls.Add(this.lblReg);
            this.Controls.Add(this.lblCopyright);
            this.Controls.Add(this.lblVersion);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.picLogo);
            this.Name = "AboutForm";
            this.Text = "About";
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
