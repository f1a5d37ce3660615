/*
 * Volume pop-up with a vertical trackbar and a mute button, shown inside a VerticalVolumeTipBkg
 * frame window that it creates and owns. Trackbar changes are forwarded as VolumeValueChanged, and
 * mute toggles as VolumeMutedChanged. Moving, showing or hiding this form moves, shows or hides
 * the frame in step, offset by ToOwnerPadding so the frame surrounds it. When the form loses
 * activation it hides itself, which also hides the frame.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Forms
{
    /// <summary>
    /// Tip form for vertical volume trackbar.
    /// </summary>
    public class VerticalVolumeTip : System.Windows.Forms.Form
    {
        /// <summary>
        /// Bounds used to clamp values written to VolumeValue.
        /// </summary>
        private const int MIN_VOLUME = 0;
        private const int MAX_VOLUME = 100;

        /// <summary>
        /// 实例化VerticalVolumeTip
        /// </summary>
        public VerticalVolumeTip()
        {
            InitializeComponent();
            this.Visible = false;
            // Makes the frame an owned form; owned forms stay in front of their owner and close
            // with it, and the frame's transparent middle leaves this form's controls visible.
            bkgForm.Owner = this;
        }

        #region events

        /// <summary>
        /// Starts with an empty delegate so it can be raised with no null check.
        /// </summary>
        EventHandler volumeValueChanged = delegate { };
        /// <summary>
        /// Raised on volume value changed.
        /// </summary>
        public event EventHandler VolumeValueChanged { add { volumeValueChanged += value; } remove { volumeValueChanged -= value; } }

        EventHandler volumeMutedChanged = delegate { };
        /// <summary>
        /// Raised on volume muted changed.
        /// </summary>
        public event EventHandler VolumeMutedChanged { add { volumeMutedChanged += value; } remove { volumeMutedChanged -= value; } }

        #endregion

        #region properties

        /// <summary>
        /// Its location and visibility are driven only by the overrides below.
        /// </summary>
        VerticalVolumeTipBkg bkgForm = new VerticalVolumeTipBkg();

        /// <summary>
        /// Sets or gets volume value.
        /// </summary>
        public int VolumeValue
        {
            get { return this.trackbar.Value; }
            set
            {
                // Clamps out-of-range input: 150 becomes 100 and -5 becomes 0.
                int value2 = value < MIN_VOLUME ? MIN_VOLUME : value > MAX_VOLUME ? MAX_VOLUME : value;
                trackbar.Value = value2;
            }
        }

        bool muted = false;
        /// <summary>
        /// Sets or gets volume muted.
        /// </summary>
        [System.ComponentModel.DefaultValue(false)]
        public bool Muted
        {
            get { return muted; }
            set
            {
                // Only a real change updates the button images and raises VolumeMutedChanged, so
                // assigning the same value twice raises nothing.
                if (muted != value)
                {
                    muted = value;
                    SetMuteButtonStyle(muted);
                    volumeMutedChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Gets or sets the size.
        /// </summary>
        public new Size Size
        {
            get { return base.Size; }
            // Ignores the assigned value and always uses the scaled 26 × 102 size.
            set { base.Size = DpiProcessor.GetScaledSize(26, 102); }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Sets the location of form related to bottom center point of the owner.
        /// </summary>
        /// <param name="bottomCenter"></param>
        public void SetLocation(Point bottomCenter)
        {
            // Also subtracts the frame's bottom padding, so the frame rather than this form ends
            // at the point; with width 26, height 102 and padding 12, point (200, 600) gives (187,
            // 486), the frame goes to (183, 482) and its 118-pixel height ends at 600.
            this.Location = new Point(bottomCenter.X - this.Width / 2, bottomCenter.Y - VerticalVolumeTipBkg.ToOwnerPadding.Bottom - this.Height);
        }

        #endregion

        #region overrided methods
        
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            this.Size = DpiProcessor.GetScaledSize(26, 102);
            // Matches the button images to the initial muted value of false.
            SetMuteButtonStyle(false);
        }

        protected override void OnLocationChanged(EventArgs e)
        {
            base.OnLocationChanged(e);
            // Places the frame up and left by the padding so its border strips surround this form.
            bkgForm.Location = new Point(this.Location.X - VerticalVolumeTipBkg.ToOwnerPadding.Left, this.Location.Y - VerticalVolumeTipBkg.ToOwnerPadding.Top);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // Showing the frame also triggers its redraw.
            bkgForm.Visible = this.Visible;
        }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            // Hides the pop-up when the user activates another window.
            this.Hide();
        }

        #endregion

        #region UI events

        private void trackbar_ValueChanged(object sender, EventArgs e)
        {
            // Listeners read the new level from VolumeValue.
            volumeValueChanged(this, EventArgs.Empty);
        }

        private void btnMute_Click(object sender, EventArgs e)
        {
            // Goes through the Muted setter so the images and the event follow the toggle.
            Muted = !Muted;
        }

        #endregion

        #region private methods

        private void SetMuteButtonStyle(bool muted)
        {
            if (muted)
            {
                btnMute.SetImages(ResMgr.Table.PlayerVolumeMuteNormal,
                                    ResMgr.Table.PlayerVolumeMuteHover,
                                    ResMgr.Table.PlayerVolumeMuteDown,
                                    null);
            }
            else
            {
                btnMute.SetImages(ResMgr.Table.PlayerVolumeUnmuteNormal,
                                    ResMgr.Table.PlayerVolumeUnmuteHover,
                                    ResMgr.Table.PlayerVolumeUnmuteDown,
                                    null);
            }
        }

        #endregion

        #region Windows Form Designer generated code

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


        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnMute = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.trackbar = new Zenvitor.AudioRecorder.Controls.VerticalTrackBar();
            this.SuspendLayout();
            // 
            // btnMute
            // 
            this.btnMute.BackColor = System.Drawing.Color.Transparent;
            this.btnMute.DisabledImage = null;
            this.btnMute.DownImage = null;
            this.btnMute.HoverImage = null;
            this.btnMute.Location = new System.Drawing.Point(5, 82);
            this.btnMute.Name = "btnMute";
            this.btnMute.NormalImage = null;
            this.btnMute.Size = new System.Drawing.Size(16, 16);
            this.btnMute.TabIndex = 1;
            this.btnMute.TooltipText = "";
            this.btnMute.Click += new System.EventHandler(this.btnMute_Click);
            // 
            // trackbar
            // 
            this.trackbar.BackColor = System.Drawing.Color.Transparent;
            this.trackbar.Cursor = System.Windows.Forms.Cursors.Hand;
            this.trackbar.Location = new System.Drawing.Point(9, 4);
            this.trackbar.Name = "trackbar";
            this.trackbar.Size = new System.Drawing.Size(8, 72);
            this.trackbar.TabIndex = 0;
            this.trackbar.ValueChanged += new System.EventHandler(this.trackbar_ValueChanged);
            // 
            // VerticalVolumeTip
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(26, 102);
            this.Controls.Add(this.btnMute);
            this.Controls.Add(this.trackbar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "VerticalVolumeTip";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "VerticalVolumeTipcs";
            this.ResumeLayout(false);

        }

        private System.ComponentModel.IContainer components;
        private Zenvitor.AudioRecorder.Controls.VerticalTrackBar trackbar;
        private Zenvitor.AudioRecorder.Controls.ImageButton btnMute;
        #endregion
    }
}
