/*
 * Draws a frame-only window that sits behind the volume pop-up. It copies the top, left, right and
 * bottom border strips of a background image into a new 32-bit ARGB bitmap, so the untouched
 * middle stays transparent. The strip sizes come from ToOwnerPadding, which VerticalVolumeTip also
 * uses to offset this window around itself, so that form fills the hole. The frame is redrawn each
 * time the window becomes visible.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.BaseForms;

namespace Zenvitor.AudioRecorder.Forms
{
    /// <summary>
    /// Background of vertical volume tip.
    /// </summary>
    public class VerticalVolumeTipBkg : LayeredForm
    {
        /// <summary>
        /// Thickness of each border strip and how far this window reaches past the owner on each
        /// side; the 34 × 118 size below equals the owner's 26 × 102 plus 4 + 4 across and 4 + 12
        /// down.
        /// </summary>
        public readonly static Padding ToOwnerPadding = DpiProcessor.GetScaledPadding(4, 4, 4, 12);

        private System.ComponentModel.IContainer components;

        public VerticalVolumeTipBkg()
        {
            InitializeComponent();
            // Manual positioning keeps the Location that the owner sets instead of letting Windows
            // choose one.
            this.StartPosition = FormStartPosition.Manual;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            this.Size = DpiProcessor.GetScaledSize(34, 118);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // Only showing triggers a draw; hiding leaves the last bitmap in place.
            if (this.Visible) { Draw(); }
        }

        private void Draw()
        {
            using (Bitmap bmp = new Bitmap(this.Width, this.Height))
            {
                using (Graphics graph = Graphics.FromImage(bmp))
                {
                    Image bkgImage = ResMgr.Table.PlayerVolumeBackground;

                    //position: top
                    Rectangle popTopRect = new Rectangle(0, 0, this.Width, ToOwnerPadding.Top);
                    // The same rectangle is used as source and destination in pixel units, so each
                    // strip copies the image 1:1 from the same position with no stretching.
                    graph.DrawImage(bkgImage, popTopRect, popTopRect, GraphicsUnit.Pixel);

                    //position: left
                    Rectangle popLeftRect = new Rectangle(0, ToOwnerPadding.Top, ToOwnerPadding.Left, this.Height - ToOwnerPadding.Top - ToOwnerPadding.Bottom);
                    // The left and right strips cover only the height between the top and bottom
                    // strips, so the corners come from the full-width top and bottom strips and
                    // are not drawn twice.
                    graph.DrawImage(bkgImage, popLeftRect, popLeftRect, GraphicsUnit.Pixel);

                    //position: right
                    Rectangle popRightRect = new Rectangle(this.Width - ToOwnerPadding.Right, ToOwnerPadding.Top, ToOwnerPadding.Right, this.Height - ToOwnerPadding.Top - ToOwnerPadding.Bottom);
                    graph.DrawImage(bkgImage, popRightRect, popRightRect, GraphicsUnit.Pixel);

                    //position: bottom
                    Rectangle popBottomRect = new Rectangle(0, this.Height - ToOwnerPadding.Bottom, this.Width, ToOwnerPadding.Bottom);
                    graph.DrawImage(bkgImage, popBottomRect, popBottomRect, GraphicsUnit.Pixel);
                }

                UpdateLayeredWindow(bmp);
            }
        }

        /// <summary>
        /// 释放所有正在使用的资源。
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

        #region 组件设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // VerticalVolumeTipBkg
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(284, 261);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "VerticalVolumeTipBkg";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "VerticalVolumeTipBkg";
            this.ResumeLayout(false);

        }

        #endregion
    }
}
