/*
 * Draws and operates a borderless, rounded application window whose header bar, icon, title and
 * caption buttons are all painted by the form itself. Subclasses supply the button and title
 * rectangles and the button drawing. This class turns mouse events into hover and pressed flags,
 * and each flag change repaints only that button's rectangle. WndProc answers the system hit test,
 * so the title area drags the window and an optional bottom-right corner resizes it. It also
 * blocks system maximize commands when MaximizeBox is off. Callers on other threads can reach the
 * form through the safe-invoke helpers.
 */
using System;
using Zenvitor.AudioRecorder.BaseForms;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;
using log4net;
using System.Drawing.Drawing2D;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
namespace Zenvitor.AudioRecorder.Forms
{
    public class FrameForm : ShadowedForm, ISafeInvokable
    {
        public enum TextAlign
        {
            Left, Center, Right
        }

        public const int WS_SYSMENU = 0x00080000;
        public const int WS_MINIMIZEBOX = 0x00020000;

        /// <summary>
        /// Height of the painted header strip. It is also used as the form's top Padding, so docked
        /// child controls start below the header.
        /// </summary>
        protected static readonly int HEADER_HEIGHT = DpiProcessor.GetScaledValue(36, ScaleXY.Y);

        private const int WIN32_WM_NCHITTEST = 0x84;
        private const int WIN32_WM_SYSCOMMAND = 0x0112;
        private const int WIN32_HTCAPTION = 0x02;
        private const int WIN32_HTBOTTOMRIGHT = 17;
        private const int WIN32_SC_MAXIMIZE2 = 0xF030;

        /// <summary>
        /// Scaled width of the bottom-right resize grip. WmNcHitTest adds 3 pixels to it.
        /// </summary>
        private readonly int BorderMargin = DpiProcessor.GetScaledValue(8, ScaleXY.X);

        /// <summary>
        /// Alpha 51 of 255 gives a 20% white wash, which OnPaint lays over the whole client area
        /// while the form cannot take focus.
        /// </summary>
        private static Brush disabledMaskingBrush = new SolidBrush(System.Drawing.Color.FromArgb(51, 255, 255, 255));
        private static Image iconImg = ResMgr.Table.HeaderIcon;
        private static Size iconSize = DpiProcessor.GetScaledSize(24, 24);
        protected static Size IconSize
        {
            get
            {
                return iconSize;
            }
        }

        /// <summary>
        /// Takes the low 16 bits and casts them through short, so coordinates left of or above the
        /// primary screen come out negative instead of as large positive values.
        /// </summary>
        private static Int32 LOWORD(Int32 value)
        {
            return (short)(value & 0xffff);
        }
        /// <summary>
        /// The arithmetic shift keeps the sign of the high word. For example, LParam 0xFFF60064
        /// gives LOWORD 100 and HIWORD -10.
        /// </summary>
        private static Int32 HIWORD(Int32 value)
        {
            return value >> 16;
        }
        StringFormat titleTextFormat = new StringFormat(StringFormatFlags.NoWrap |
                StringFormatFlags.NoClip);

        TextAlign titleAlign;
        /// <summary>
        /// Setting this also sets the shared StringFormat: Center maps to Center, Left to Near and
        /// Right to Far, and the title is always centered vertically.
        /// </summary>
        public TextAlign TitleAlign
        {
            get
            {
                return titleAlign;
            }
            set
            {
                this.titleAlign = value;
                titleTextFormat.LineAlignment = StringAlignment.Center;
                titleTextFormat.Alignment = titleAlign == TextAlign.Center ? StringAlignment.Center :
                    titleAlign == TextAlign.Left ? StringAlignment.Near :
                    StringAlignment.Far;
            }
        }

        /// <summary>
        /// When true, WmNcHitTest reports the bottom-right corner as a sizing grip. Otherwise the
        /// window cannot be resized by the mouse.
        /// </summary>
        [System.ComponentModel.DefaultValue(false)]
        public bool CanResize
        {
            get;
            set;
        }

        /// <summary>
        /// 标题栏背景笔刷
        /// </summary>
        protected virtual Brush WinHeaderBrush
        {
            get
            {
                return Brushes.White;
                
            }
        }

        /// <summary>
        /// 标题栏文字颜色
        /// </summary>
        protected virtual Brush WinTitleBrush
        {
            get
            {
                return Brushes.White;
            }
        }

        /// <summary>
        /// 笔刷笔
        /// </summary>
        protected virtual Pen WinHeaderBottomPen
        {
            get
            {
                return Pens.Red;
            }
        }

        //button state

        private bool mouseDownBtnClose;
        /// <summary>
        /// This and the other five flag setters invalidate only their own button rectangle, and
        /// only when the value really changes, so repeated mouse moves cause no repaint.
        /// </summary>
        protected bool MouseDownBtnClose
        {
            get
            {
                return mouseDownBtnClose;
            }
            set
            {
                if (mouseDownBtnClose != value)
                {
                    mouseDownBtnClose = value;
                    Invalidate(GetCloseButtonRect());
                }
            }
        }

        private bool mouseDownBtnMax;
        protected bool MouseDownBtnMax
        {
            get
            {
                return mouseDownBtnMax;
            }
            set
            {
                if (mouseDownBtnMax != value)
                {
                    mouseDownBtnMax = value;
                    Invalidate(GetMaxButtonRect());
                }
            }
        }

        private bool mouseDownBtnMin;
        protected bool MouseDownBtnMin
        {
            get
            {
                return mouseDownBtnMin;
            }
            set
            {
                if (mouseDownBtnMin != value)
                {
                    mouseDownBtnMin = value;
                    Invalidate(GetMinButtonRect());
                }
            }
        }

        private bool mouseHoverBtnClose;
        protected bool MouseHoverBtnClose
        {
            get
            {
                return mouseHoverBtnClose;
            }
            set
            {
                if (mouseHoverBtnClose != value)
                {
                    mouseHoverBtnClose = value;
                    Invalidate(GetCloseButtonRect());
                }
            }
        }

        private bool mouseHoverBtnMax;
        protected bool MouseHoverBtnMax
        {
            get
            {
                return mouseHoverBtnMax;
            }
            set
            {
                if (mouseHoverBtnMax != value)
                {
                    mouseHoverBtnMax = value;
                    Invalidate(GetMaxButtonRect());
                }
            }
        }

        private bool mouseHoverBtnMin;
        protected bool MouseHoverBtnMin
        {
            get
            {
                return mouseHoverBtnMin;
            }
            set
            {
                if (mouseHoverBtnMin != value)
                {
                    mouseHoverBtnMin = value;
                    Invalidate(GetMinButtonRect());
                }
            }
        }

        private System.ComponentModel.IContainer components = null;

        ILog log = LogManager.GetLogger(typeof(FrameForm));
        /// <summary>
        /// The form is borderless and paints its whole frame in OnPaint. The three styles give
        /// double-buffered painting with no separate background erase.
        /// </summary>
        public FrameForm()
            : base()
        {
            InitializeComponent();

            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            UpdateStyles();

            Text = App.Name;
            Icon = ResMgr.Table.AppIcon;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            // A maximized window is capped at the primary screen's working area, so it does not
            // cover the taskbar there.
            MaximumSize = Screen.PrimaryScreen.WorkingArea.Size;
            // Top padding reserves the header for painting. OnLoad sets it again.
            Padding = new Padding(0, HEADER_HEIGHT, 0, 0);
            Font = Fonts.Font12;
            BackColor = Color.White;
            TitleAlign = FrameForm.TextAlign.Left;

            CanResize = false;
            ForeColor = ResMgr.Table.ContentForeColor;

        }

        public void SetTitle(string text)
        {
            Text = text;
        }

        public void SafeSetTitle(string text)
        {
            SafeCallback c = () =>
            {
                SetTitle(text);
            };
            SafeInvokeCallback(c);
        }

        #region ISafeInvokable 成员

        /// <summary>
        /// Marshals the callback synchronously onto the UI thread when called from another thread,
        /// and runs it inline otherwise. Any exception from Invoke or the callback is caught and
        /// discarded, so the caller gets no sign of failure.
        /// </summary>
        public void SafeInvokeCallback(SafeCallback callback)
        {
            try
            {
                if (InvokeRequired)
                {
                    Invoke(callback);
                    return;
                }
                else
                    callback();
            }
            catch
            {

            }
        }

        /// <summary>
        /// Posts the callback asynchronously when called from another thread, but runs it inline on
        /// the UI thread. Exceptions thrown later inside a posted callback happen on the UI thread
        /// and are not caught here.
        /// </summary>
        public void SafeBeginInvokeCallback(SafeCallback callback)
        {
            try
            {
                if (InvokeRequired)
                {
                    BeginInvoke(callback);
                    return;
                }
                else
                    callback();
            }
            catch { }
        }

        #endregion



        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams p = base.CreateParams;
                // Adding WS_MINIMIZEBOX makes the system treat the borderless window as
                // minimizable, for example from the taskbar.
                p.Style |= WS_MINIMIZEBOX;
                return p;
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Applied again after base.OnLoad, so the top padding equals HEADER_HEIGHT when the
            // form is first shown, whatever set it in between.
            this.Padding = new Padding(0, HEADER_HEIGHT, 0, 0);
        }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            // The window region needs a handle and the current Size, so it is first built here and
            // rebuilt on every resize.
            SetReion();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);

            Invalidate(GetTitleRect());
        }

        void SetReion()
        {
            int radius = 4;
            // Builds a rounded-rectangle path over the full form size; radius 4 is passed as
            // diameter 8.
            using (GraphicsPath path = GraphicsPathHelper.CreatePath(new Rectangle(Point.Empty, Size), radius * 2, RoundStyle.All, true))
            {
                Region reg = new Region(path);
                // Widening the outline by a one-pixel pen and unioning it adds the edge pixels the
                // path itself would clip off.
                path.Widen(Pens.White);
                reg.Union(path);
                Region = reg;
            }
        }

        /// <summary>
        /// Only padded edges are invalidated. By default only the top applies, and it repaints the
        /// header strip plus one row so the header and its bottom line are drawn across the new
        /// width.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            
            if (Padding.Top > 0)
            {
                Invalidate(new Rectangle(0, 0, Width, Padding.Top + 1));
            }
            if (Padding.Left > 0)
            {
                Invalidate(new Rectangle(0, 0, Padding.Left + 1, Height));
            }
            if (Padding.Bottom > 0)
            {
                Invalidate(new Rectangle(0, Height - 1 - Padding.Bottom, Width, Padding.Bottom));
            }
            if (Padding.Right > 0)
            {
                Invalidate(new Rectangle(Width - 1 - Padding.Right, 0, Padding.Right, Height));
            }
            SetReion();
        }

        protected virtual void OnCloseButtonClicked()
        {
            DoClose();
        }

        /// <summary>
        /// Hover flags are exclusive, with priority close, then maximize, then minimize. An empty
        /// rectangle never contains a point, so a missing button never gets hovered.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            MouseHoverBtnClose = GetCloseButtonRect().Contains(e.Location);
            MouseHoverBtnMax = !MouseHoverBtnClose && GetMaxButtonRect().Contains(e.Location);
            MouseHoverBtnMin = !MouseHoverBtnClose && !MouseHoverBtnMax && GetMinButtonRect().Contains(e.Location);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            MouseDownBtnClose = GetCloseButtonRect().Contains(e.Location);
            MouseDownBtnMax = !MouseDownBtnClose && GetMaxButtonRect().Contains(e.Location);
            MouseDownBtnMin = !MouseDownBtnClose && !MouseDownBtnMax && GetMinButtonRect().Contains(e.Location);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            MouseHoverBtnClose = MouseHoverBtnMax = MouseHoverBtnMin = false;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            MouseDownBtnClose = false;
            MouseDownBtnMax = false;
            MouseDownBtnMin = false;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            // Hover is recomputed from the live cursor position rather than e.Location, because a
            // click handler may have moved or resized the window.
            var p = PointToClient(Control.MousePosition);
            MouseHoverBtnClose = GetCloseButtonRect().Contains(p);
            MouseHoverBtnMax = !MouseHoverBtnClose && GetMaxButtonRect().Contains(p);
            MouseHoverBtnMin = !MouseHoverBtnClose && !MouseHoverBtnMax && GetMinButtonRect().Contains(p);

            // Only one action runs per click, in the order close, maximize or restore, minimize.
            // Maximize and minimize also require MaximizeBox and MinimizeBox to be on.
            if (GetCloseButtonRect().Contains(e.Location))
            {
                OnCloseButtonClicked();
            }
            else if (MaximizeBox && GetMaxButtonRect().Contains(e.Location))
            {
                // Toggles between Normal and Maximized, so the same button both maximizes and
                // restores.
                var isMax = WindowState == FormWindowState.Maximized;
                WindowState = isMax ? FormWindowState.Normal : FormWindowState.Maximized;
            }
            else if (MinimizeBox && GetMinButtonRect().Contains(e.Location))
            {
                WindowState = FormWindowState.Minimized;
            }
        }

        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);

            Invalidate();
        }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            Invalidate();
        }

        /// <summary>
        /// Messages this form handles itself are not passed to the base; all others are.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            bool handled = false;
            switch (m.Msg)
            {
                case WIN32_WM_NCHITTEST:
                    handled = WmNcHitTest(ref m);
                    break;
                case WIN32_WM_SYSCOMMAND:
                    // When maximizing is disabled, a maximize system command, such as one raised
                    // by double-clicking the caption area, is swallowed here instead of reaching
                    // the base.
                    if ((m.WParam.ToInt64() & 0xFFF0) == WIN32_SC_MAXIMIZE2 && !MaximizeBox)
                    {
                        m.WParam = IntPtr.Zero;
                        handled = true;
                    }
                    break;


            }

            if (!handled)
            {
                base.WndProc(ref m);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Paint order matters. The background is cleared first, then the header fill, its
            // bottom line, icon, title and buttons, so each layer covers the one before. The
            // disabled mask comes last so it covers everything.
            e.Graphics.Clear(BackColor);

            e.Graphics.FillRectangle(WinHeaderBrush, 0, 0, Width, HEADER_HEIGHT);
            e.Graphics.DrawLine(WinHeaderBottomPen, 0, HEADER_HEIGHT - 1, Width - 1, HEADER_HEIGHT - 1);

            e.Graphics.DrawImage(iconImg, GetIconRect());
            if (!String.IsNullOrEmpty(Text))
                e.Graphics.DrawString(Text, Font, WinTitleBrush, GetTitleRect(), titleTextFormat);

            DrawButtons(e.Graphics);

            // The mask is drawn while CanFocus is false, for example while the form is disabled.
            if (!CanFocus)
                e.Graphics.FillRectangle(disabledMaskingBrush, ClientRectangle);
        }

        protected virtual void DrawButtons(Graphics graphics)
        {
        }

        /// <summary>
        /// The base layout has no buttons. Rectangle.Empty never contains a point, so all button
        /// hit tests fail until a subclass overrides these methods.
        /// </summary>
        protected virtual Rectangle GetCloseButtonRect()
        {
            return Rectangle.Empty;
        }

        protected virtual Rectangle GetMaxButtonRect()
        {
            return Rectangle.Empty;
        }

        protected virtual Rectangle GetMinButtonRect()
        {
            return Rectangle.Empty;
        }

        protected virtual Rectangle GetTitleRect()
        {
            return Rectangle.Empty;
        }
        
        Rectangle GetIconRect()
        {
            var margin = DpiProcessor.GetScaledValue(8, ScaleXY.X);
            // The icon sits one margin from the left and is centered vertically. With unscaled
            // values, (36 - 24) / 2 = 6.
            return new Rectangle(margin, (HEADER_HEIGHT - iconSize.Height) / 2, iconSize.Width, iconSize.Height);
        }

        /// <summary>
        /// Returns true when it has set m.Result itself, so WndProc skips the base hit test.
        /// </summary>
        bool WmNcHitTest(ref Message m)
        {
            // LParam holds screen coordinates, which are converted to client coordinates before
            // they are compared with the layout rectangles.
            int xy = m.LParam.ToInt32();
            Point pt = new Point(LOWORD(xy), HIWORD(xy));
            pt = PointToClient(pt);

            {//title bar double click to maximizing 
                // The title area, and the icon area only when ShowIcon is false, is reported as
                // caption, so the system drags the window and handles double-clicks there. Because
                // of that, client mouse events never fire over these areas.
                if (GetTitleRect().Contains(pt) || !ShowIcon &&
                    GetIconRect().Contains(pt))//can not move when pointer is on icon
                {
                    m.Result = new IntPtr(WIN32_HTCAPTION);
                    // Client mouse-move events are not raised over the caption, so the close and
                    // minimize hover flags are refreshed here instead.
                    MouseHoverBtnClose = GetCloseButtonRect().Contains(pt);
                    MouseHoverBtnMin = GetMinButtonRect().Contains(pt);
                    return true;
                }
            }

            if (CanResize)
            {//resize form
                var borderMarginOfX = (3 + BorderMargin);
                // Both coordinates must fall within the last 3 + BorderMargin pixels. With an
                // unscaled margin of 8 on a 400 by 300 form, that is x > 389 and y > 289.
                if (pt.X > Width - borderMarginOfX && pt.Y > Height - borderMarginOfX)
                {
                    m.Result = new IntPtr(WIN32_HTBOTTOMRIGHT);
                    return true;
                }
            }
            return false;
        }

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
            this.SuspendLayout();
            // 
            // FrameForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.Name = "FrameForm";
            this.Text = "FrameForm";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
