/*
 * Draws a borderless frame with an upward pointer triangle as a layered window that wraps its
 * owner form. The frame tracks the owner: the owner's Load, move and resize events call
 * UpdateLayout, which sizes and places this window around it. The window is repainted only while
 * it is visible, and becoming visible repaints it, so changes made while hidden are drawn on the
 * next show. Draw builds a bitmap from two resource images and passes it to UpdateLayeredWindow.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.BaseForms;
using Zenvitor.AudioRecorder.Properties;

namespace Zenvitor.AudioRecorder.Forms
{
    public class MainMenuBkg : LayeredForm
    {
        /// <summary>
        /// 设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Border thickness around the owner on each side; it is also the slice size used to cut
        /// the border image into corners and edges.
        /// </summary>
        public readonly Padding OwnerPadding = new Padding(8, 8, 8, 9);
        /// <summary>
        /// Size of the pointer triangle, which sits in an extra strip above the top border.
        /// </summary>
        public readonly Size TriSize = new Size(11, 10);

        #region 公开方法

        public MainMenuBkg(Form ownerForm)
        {
            InitializeComponent();

            // Window
            StartPosition = FormStartPosition.Manual;
            ShowIcon = false;
            ShowInTaskbar = false;

            Owner = ownerForm;

            if (ownerForm != null)
            {
                // The handlers read the Owner property when they run, not the ownerForm argument,
                // and they are never detached.
                ownerForm.Load += (s, e) => UpdateLayout(Owner.Location, Owner.Size);
                ownerForm.LocationChanged += (s, e) => UpdateLayout(Owner.Location, Owner.Size);
                ownerForm.SizeChanged += (s, e) => UpdateLayout(Owner.Location, Owner.Size);
            }
        }

        /// <summary>
        /// For example, an owner at (100,200) sized 300×400 gives a window sized 316×427
        /// (400+17+10) placed at (92,182), so the triangle strip and border sit above and around
        /// it.
        /// </summary>
        public void UpdateLayout(Point ownerLocation, Size ownerSize)
        {
            Size = new Size(ownerSize.Width + OwnerPadding.Horizontal,
                ownerSize.Height + OwnerPadding.Vertical + TriSize.Height);
            Location = new Point(ownerLocation.X - OwnerPadding.Left,
                ownerLocation.Y - OwnerPadding.Top - TriSize.Height);

            if (Visible) Draw();
        }

        #endregion

        #region 重写方法

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);

            if (Visible) Draw();
        }

        #endregion

        #region 私有方法

        /// <summary>
        /// Nine-slice drawing without the center piece: the middle of the bitmap is never painted,
        /// and only the border and the triangle end up in the layered image.
        /// </summary>
        private void Draw()
        {
            using (var bmp = new Bitmap(Width, Height))
            {
                using (var g = Graphics.FromImage(bmp))
                {
                    // 绘制三角
                    var triImg = Resources.main_menu_tri;
                    // The triangle is centered horizontally in the top strip; at width 316 it
                    // starts at x=(316-11)/2=152.
                    g.DrawImage(triImg, new Rectangle((bmp.Width - TriSize.Width) / 2, 0, TriSize.Width, TriSize.Height));
                    triImg.Dispose();

                    // 绘制边框
                    var img = Resources.main_menu_bkg;

                    // Top-left corner, copied at its native size just below the triangle strip.
                    g.DrawImage(img, new Rectangle(0, TriSize.Height, OwnerPadding.Left, OwnerPadding.Top),
                        new Rectangle(0, 0, OwnerPadding.Left, OwnerPadding.Top), GraphicsUnit.Pixel);
                    g.DrawImage(img, new Rectangle(bmp.Width - OwnerPadding.Right, TriSize.Height, OwnerPadding.Right, OwnerPadding.Top),
                        new Rectangle(img.Width - OwnerPadding.Right, 0, OwnerPadding.Right, OwnerPadding.Top), GraphicsUnit.Pixel);
                    // The top edge is the middle part of the image's top slice, stretched to fill
                    // the width between the two corners.
                    g.DrawImage(img, new Rectangle(OwnerPadding.Left, TriSize.Height, bmp.Width - OwnerPadding.Horizontal, OwnerPadding.Top),
                        new Rectangle(OwnerPadding.Left, 0, img.Width - OwnerPadding.Horizontal, OwnerPadding.Top), GraphicsUnit.Pixel);

                    // The left and right edges stretch the image's middle rows over the height
                    // between the top and bottom borders.
                    g.DrawImage(img, new Rectangle(0, TriSize.Height + OwnerPadding.Top, OwnerPadding.Left,
                        bmp.Height - OwnerPadding.Vertical - TriSize.Height),
                        new Rectangle(0, OwnerPadding.Top, OwnerPadding.Left, img.Height - OwnerPadding.Vertical), GraphicsUnit.Pixel);
                    g.DrawImage(img, new Rectangle(bmp.Width - OwnerPadding.Right, TriSize.Height + OwnerPadding.Top,
                        OwnerPadding.Right, bmp.Height - OwnerPadding.Vertical - TriSize.Height),
                        new Rectangle(img.Width - OwnerPadding.Right, OwnerPadding.Top, OwnerPadding.Right, img.Height - OwnerPadding.Vertical), GraphicsUnit.Pixel);

                    // The bottom corners and bottom edge are taken from the last
                    // OwnerPadding.Bottom rows of the image, placed against the bitmap's bottom.
                    g.DrawImage(img, new Rectangle(0, bmp.Height - OwnerPadding.Bottom, OwnerPadding.Left, OwnerPadding.Bottom),
                        new Rectangle(0, img.Height - OwnerPadding.Bottom, OwnerPadding.Left, OwnerPadding.Bottom), GraphicsUnit.Pixel);
                    g.DrawImage(img, new Rectangle(bmp.Width - OwnerPadding.Right, bmp.Height - OwnerPadding.Bottom,
                        OwnerPadding.Right, OwnerPadding.Bottom),
                        new Rectangle(img.Width - OwnerPadding.Right, img.Height - OwnerPadding.Bottom, OwnerPadding.Right, OwnerPadding.Bottom), GraphicsUnit.Pixel);
                    g.DrawImage(img, new Rectangle(OwnerPadding.Left, bmp.Height - OwnerPadding.Bottom, bmp.Width - OwnerPadding.Horizontal,
                        OwnerPadding.Bottom),
                        new Rectangle(OwnerPadding.Left, img.Height - OwnerPadding.Bottom, img.Width - OwnerPadding.Horizontal, OwnerPadding.Bottom), GraphicsUnit.Pixel);
                    img.Dispose();
                }

                // The bitmap is handed over while it is still inside its using block and is
                // disposed once this call returns.
                UpdateLayeredWindow(bmp);
            }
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
            this.SuspendLayout();
            // 
            // MainMenuBkg
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(284, 261);
            this.Name = "MainMenuBkg";
            this.Text = "MainMenuBkg";
            this.ResumeLayout(false);

        }

        #endregion

        #endregion
    }
}
