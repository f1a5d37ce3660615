/*
 * Borderless popup window that paints its own header: it supplies the header colours, places the
 * close, maximise and minimise buttons from the right edge inward, leaving out any that are turned
 * off, and narrows the title area to make room for them. Sizes and spacing are scaled through
 * DpiProcessor. While open, the popup follows its owner's visibility, subscribing in OnLoad and
 * unsubscribing in OnClosed.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Forms
{
    public class PopupFrameForm : FrameForm
    {
        private IContainer components;

        /// <summary>
        /// Static, so one brush and pen serve every popup; the colours are read from ResMgr.Table
        /// once, when the class is first used.
        /// </summary>
        private static Brush winHeaderBrush = new SolidBrush(ResMgr.Table.MainWinHeaderBackColor);
        private static Brush winTitleBrush = new SolidBrush(ResMgr.Table.MainWinHeaderForeColor);
        private static Pen winHeaderBottomPen = new Pen(ResMgr.Table.MainWinHeaderBackColor);

        /// <summary>
        /// Unscaled, buttons are 21 x 21 with an 8 px right margin and 4 px between them;
        /// DpiProcessor scales these for the current DPI.
        /// </summary>
        private static Size buttonSize = DpiProcessor.GetScaledSize(21, 21);

        private static readonly int topButtonRightMargin = DpiProcessor.GetScaledValue(8, ScaleXY.X);
        private static readonly int topButtonInnerSpacing = DpiProcessor.GetScaledValue(4, ScaleXY.X);

        protected override Brush WinHeaderBrush
        {
            get { return winHeaderBrush; }
        }

        protected override Brush WinTitleBrush
        {
            get { return winTitleBrush; }
        }

        protected override Pen WinHeaderBottomPen
        {
            get { return winHeaderBottomPen; }
        }

        public PopupFrameForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Each button picks its pressed image over its hover image over its normal one. The
        /// maximise button shows the restore images while the window is maximised, and buttons
        /// whose box is off are not drawn.
        /// </summary>
        protected override void DrawButtons(Graphics graphics)
        {
            Image btnCloseImage = MouseDownBtnClose ? ResMgr.Table.HeaderCloseBtnDown :
                                  MouseHoverBtnClose ? ResMgr.Table.HeaderCloseBtnHover : ResMgr.Table.HeaderCloseBtnNormal;
            graphics.DrawImage(btnCloseImage, GetCloseButtonRect());

            if (MaximizeBox)
            {
                bool maximized = WindowState == FormWindowState.Maximized;
                Image btnMaxImage = maximized ? ResMgr.Table.HeaderRestoreBtnNormal : ResMgr.Table.HeaderMaxBtnNormal;
                if (MouseDownBtnMax)
                {
                    btnMaxImage = maximized ? ResMgr.Table.HeaderRestoreBtnDown : ResMgr.Table.HeaderMaxBtnDown;
                }
                else if (MouseHoverBtnMax)
                {
                    btnMaxImage = maximized ? ResMgr.Table.HeaderRestoreBtnHover : ResMgr.Table.HeaderMaxBtnHover;
                }
                graphics.DrawImage(btnMaxImage, GetMaxButtonRect());
            }


            if (MinimizeBox)
            {

                Image btnMinImage = MouseDownBtnMin ? ResMgr.Table.HeaderMinBtnDown :
                                      MouseHoverBtnMin ? ResMgr.Table.HeaderMinBtnHover : ResMgr.Table.HeaderMinBtnNormal;
                graphics.DrawImage(btnMinImage, GetMinButtonRect());
            }

        }

        /// <summary>
        /// Buttons are centred vertically in the header and moved down one pixel. Unscaled, at
        /// Width 284 the close button's x is 284 - 8 - 21 = 255.
        /// </summary>
        protected override Rectangle GetCloseButtonRect()
        {
            return new Rectangle(Width - topButtonRightMargin - buttonSize.Width,
                                                (HEADER_HEIGHT - buttonSize.Height) / 2 + 1, buttonSize.Width, buttonSize.Height);
        }

        /// <summary>
        /// Sits one spacing left of close: 255 - 4 - 21 = 230 at Width 284; empty when there is no
        /// maximise box.
        /// </summary>
        protected override Rectangle GetMaxButtonRect()
        {
            if (!MaximizeBox)
            {
                return Rectangle.Empty;
            }

            return new Rectangle(Width - topButtonRightMargin - buttonSize.Width - topButtonInnerSpacing - buttonSize.Width,
                                                (HEADER_HEIGHT - buttonSize.Height) / 2 + 1, buttonSize.Width, buttonSize.Height);
        }

        /// <summary>
        /// Takes the maximise slot (x 230) when there is no maximise box, otherwise the third slot:
        /// 284 - 8 - 21 - 8 - 42 = 205.
        /// </summary>
        protected override Rectangle GetMinButtonRect()
        {
            if (!MinimizeBox)
            {
                return Rectangle.Empty;
            }

            if (!MaximizeBox)
            {
                return new Rectangle(Width - topButtonRightMargin - buttonSize.Width - topButtonInnerSpacing - buttonSize.Width,
                                                (HEADER_HEIGHT - buttonSize.Height) / 2 + 1, buttonSize.Width, buttonSize.Height);
            }

            return new Rectangle(Width - topButtonRightMargin - buttonSize.Width - topButtonInnerSpacing * 2 - buttonSize.Width * 2,
                                                (HEADER_HEIGHT - buttonSize.Height) / 2 + 1, buttonSize.Width, buttonSize.Height);
        }

        /// <summary>
        /// Title text starts after a scaled 10 px margin, the icon and 4 px of spacing, and ends 4
        /// px before the leftmost visible button. With both boxes on and Width 284 unscaled, the
        /// buttons start at 284 - 8 - 21 - 25 - 25 = 205, so the title ends at 201. It spans the
        /// header height less one pixel at the top and bottom.
        /// </summary>
        protected override Rectangle GetTitleRect()
        {
            int left = DpiProcessor.GetScaledValue(10, ScaleXY.X);
            int titleTextLeft = left + IconSize.Width;
            int titleTextRight = Width - topButtonRightMargin - buttonSize.Width;
            if (MaximizeBox)
            {
                titleTextRight -= (buttonSize.Width + topButtonInnerSpacing);
            }
            if (MinimizeBox)
            {
                titleTextRight -= (topButtonInnerSpacing + buttonSize.Width);
            }
            int space = DpiProcessor.GetScaledValue(4, ScaleXY.X);

            return Rectangle.FromLTRB(titleTextLeft + space, 1, titleTextRight - space, HEADER_HEIGHT - 1);
        }

        /// <summary>
        /// Owner must already be set when the form loads; an owner assigned later is not followed.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            if (Owner != null)
            {
                Owner.VisibleChanged += OnOwnerVisibleChanged;
            }
        }

        /// <summary>
        /// Unsubscribing stops the owner's event from holding and calling a closed popup.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);

            if (Owner != null)
            {
                Owner.VisibleChanged -= OnOwnerVisibleChanged;
            }
        }

        /// <summary>
        /// Mirrors the owner, so hiding the owner hides the popup and showing it again shows the
        /// popup.
        /// </summary>
        void OnOwnerVisibleChanged(object sender, EventArgs e)
        {
            if (Owner != null)
            {
                Visible = Owner.Visible;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Maximise and minimise are off by default, so only the close button is drawn and the
        /// title runs up to it; the window has no system border and no taskbar entry.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(284, 261);
            DoubleBuffered = true;
            FormBorderStyle = FormBorderStyle.None;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "PopupFrameForm";
            ShowInTaskbar = false;
            Text = "PopupFrameForm";
            ResumeLayout(false);
        }
    }
}
