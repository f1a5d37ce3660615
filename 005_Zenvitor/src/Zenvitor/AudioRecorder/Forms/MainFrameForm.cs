/*
 * Gives the main window its concrete header: colors from the resource table, and a right-to-left
 * row of close, maximize and minimize buttons, followed by language, options and menu buttons. All
 * rectangles are computed from the current Width and the scaled sizes, so they follow resizes
 * without any stored layout. The added buttons extend the base class's hover and pressed flags
 * with a lower priority. They also add click hooks that subclasses override. DrawButtons picks the
 * down, hover or normal image for each button from those flags.
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Processors;
namespace Zenvitor.AudioRecorder.Forms
{
    public class MainFrameForm : FrameForm
    {
        /// <summary>
        /// Shared scaled button size and spacing. All header buttons are square and have the same
        /// size.
        /// </summary>
        static Size buttonSize = DpiProcessor.GetScaledSize(21, 21);
        private static readonly int topButtonRightMargin = DpiProcessor.GetScaledValue(8, ScaleXY.X);
        private static readonly int topButtonInnerSpacing = DpiProcessor.GetScaledValue(4, ScaleXY.X);

        private System.ComponentModel.IContainer components = null;

        #region 绘制图形
        // 标题栏背景笔
        static Pen winHeaderBottomPen = new Pen(ResMgr.Table.MainWinHeaderBottomColor);
        /// <summary>
        /// The pen and the two brushes are static, created once from the resource colors and shared
        /// by every instance.
        /// </summary>
        protected override System.Drawing.Pen WinHeaderBottomPen
        {
            get
            {
                return winHeaderBottomPen;
            }
        }
        // 标题栏背景笔刷
        static Brush winHeaderBrush = new SolidBrush(ResMgr.Table.MainWinHeaderBackColor);
        protected override Brush WinHeaderBrush
        {
            get
            {
                return winHeaderBrush;
            }
        }
        // 标题栏文字颜色
        static Brush winTitleBrush = new SolidBrush(ResMgr.Table.MainWinHeaderForeColor);
        protected override Brush WinTitleBrush
        {
            get
            {
                return winTitleBrush;
            }
        }
        #endregion

        /// <summary>
        /// These bounds are computed again on each access, so they always reflect the current Width
        /// and box settings.
        /// </summary>
        protected Rectangle MenuButtonBounds
        {
            get
            {
                return GetMenuButtonRect();
            }
        }

        protected Rectangle OptionsButtonBounds
        {
            get
            {
                return GetOptionsButtonRect();
            }
        }

        protected Rectangle LangButtonBounds
        {
            get
            {
                return GetLangButtonRect();
            }
        }

        public MainFrameForm()
            : base()
        {
            InitializeComponent();
        }

        private bool mouseDownBtnMenu;
        /// <summary>
        /// Uses the same change-only invalidate pattern as the base flags.
        /// </summary>
        protected bool MouseDownBtnMenu
        {
            get
            {
                return mouseDownBtnMenu;
            }
            set
            {
                if (mouseDownBtnMenu != value)
                {
                    mouseDownBtnMenu = value;
                    Invalidate(GetMenuButtonRect());
                }
            }
        }

        private bool mouseHoverBtnMenu;
        protected bool MouseHoverBtnMenu
        {
            get
            {
                return mouseHoverBtnMenu;
            }
            set
            {
                if (mouseHoverBtnMenu != value)
                {
                    mouseHoverBtnMenu = value;
                    Invalidate(GetMenuButtonRect());
                }
            }
        }

        private bool mouseDownBtnOptions;
        protected bool MouseDownBtnOptions
        {
            get
            {
                return mouseDownBtnOptions;
            }
            set
            {
                if (mouseDownBtnOptions != value)
                {
                    mouseDownBtnOptions = value;
                    Invalidate(GetOptionsButtonRect());
                }
            }
        }

        private bool mouseHoverBtnOptions;
        protected bool MouseHoverBtnOptions
        {
            get
            {
                return mouseHoverBtnOptions;
            }
            set
            {
                if (mouseHoverBtnOptions != value)
                {
                    mouseHoverBtnOptions = value;
                    Invalidate(GetOptionsButtonRect());
                }
            }
        }

        private bool mouseDownBtnLang;
        protected bool MouseDownBtnLang
        {
            get
            {
                return mouseDownBtnLang;
            }
            set
            {
                if (mouseDownBtnLang != value)
                {
                    mouseDownBtnLang = value;
                    Invalidate(GetLangButtonRect());
                }
            }
        }

        private bool mouseHoverBtnLang;
        protected bool MouseHoverBtnLang
        {
            get
            {
                return mouseHoverBtnLang;
            }
            set
            {
                if (mouseHoverBtnLang != value)
                {
                    mouseHoverBtnLang = value;
                    Invalidate(GetLangButtonRect());
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // The base handler runs first and sets the close, maximize and minimize flags. The new
            // buttons can only be hovered when none of those are, in the order menu, options,
            // language.
            MouseHoverBtnMenu = !MouseHoverBtnClose && !MouseHoverBtnMax && !MouseHoverBtnMin && GetMenuButtonRect().Contains(e.Location);
            MouseHoverBtnOptions = !MouseHoverBtnClose && !MouseHoverBtnMax && !MouseHoverBtnMin && !MouseHoverBtnMenu && GetOptionsButtonRect().Contains(e.Location);
            MouseHoverBtnLang = !MouseHoverBtnClose && !MouseHoverBtnMax && !MouseHoverBtnMin && !MouseHoverBtnMenu && !MouseHoverBtnOptions && GetLangButtonRect().Contains(e.Location);
        }

        /// <summary>
        /// Pressed flags use the same priority chain as the hover flags.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            MouseDownBtnMenu = !MouseDownBtnClose && !MouseDownBtnMax && !MouseDownBtnMin && GetMenuButtonRect().Contains(e.Location);
            MouseDownBtnOptions = !MouseDownBtnClose && !MouseDownBtnMax && !MouseDownBtnMin && !MouseDownBtnMenu && GetOptionsButtonRect().Contains(e.Location);
            MouseDownBtnLang = !MouseDownBtnClose && !MouseDownBtnMax && !MouseDownBtnMin && !MouseDownBtnMenu && !MouseDownBtnOptions && GetLangButtonRect().Contains(e.Location);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            MouseDownBtnMenu = MouseDownBtnOptions = MouseDownBtnLang = false;
        }

        protected override void OnMouseLeave(System.EventArgs e)
        {
            base.OnMouseLeave(e);
            MouseHoverBtnMenu = MouseHoverBtnOptions = MouseHoverBtnLang = false;
        }

        /// <summary>
        /// Dispatch happens after the base handler, and the first matching button returns. The
        /// button rectangles never overlap, so at most one hook fires.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            Rectangle rect = GetMenuButtonRect();
            if (rect.Contains(e.Location))
            {
                OnMenuButtonClicked();
                return;
            }

            rect = GetOptionsButtonRect();
            if (rect.Contains(e.Location))
            {
                OnOptionsButtonClicked();
                return;
            }

            rect = GetLangButtonRect();
            if (rect.Contains(e.Location))
            {
                OnLangButtonClicked();
                return;
            }
        }

        /// <summary>
        /// Empty hooks for subclasses to override. Clicks on these buttons do nothing at this
        /// level.
        /// </summary>
        protected virtual void OnOptionsButtonClicked()
        {

        }

        protected virtual void OnMenuButtonClicked()
        {

        }

        protected virtual void OnLangButtonClicked()
        {

        }

        protected override void DrawButtons(Graphics graphics)
        {
            // Image choice: pressed beats hover, which beats normal.
            Image close = MouseDownBtnClose ? ResMgr.Table.HeaderCloseBtnDown :
                MouseHoverBtnClose ? ResMgr.Table.HeaderCloseBtnHover : ResMgr.Table.HeaderCloseBtnNormal;
            graphics.DrawImage(close, GetCloseButtonRect());

            if (MaximizeBox)
            {
                // The maximize slot shows the restore image set while the window is maximized, and
                // the maximize set otherwise.
                bool max = WindowState == FormWindowState.Maximized;
                Image maxRes = max ? ResMgr.Table.HeaderRestoreBtnNormal : ResMgr.Table.HeaderMaxBtnNormal;
                if (MouseDownBtnMax)
                    maxRes = max ? ResMgr.Table.HeaderRestoreBtnDown : ResMgr.Table.HeaderMaxBtnDown;
                else if (MouseHoverBtnMax)
                    maxRes = max ? ResMgr.Table.HeaderRestoreBtnHover : ResMgr.Table.HeaderMaxBtnHover;
                graphics.DrawImage(maxRes, GetMaxButtonRect());
            }

            if (MinimizeBox)
            {
                Image minRes = MouseDownBtnMin ? ResMgr.Table.HeaderMinBtnDown :
                    MouseHoverBtnMin ? ResMgr.Table.HeaderMinBtnHover : ResMgr.Table.HeaderMinBtnNormal;
                graphics.DrawImage(minRes, GetMinButtonRect());
            }

            Image menu = MouseDownBtnMenu ? ResMgr.Table.HeaderMenuBtnDown :
                MouseHoverBtnMenu ? ResMgr.Table.HeaderMenuBtnHover : ResMgr.Table.HeaderMenuBtnNormal;
            // A missing image only skips drawing. The rectangle is still hit-tested by the mouse
            // handlers, so the button still receives clicks.
            if (menu != null)
                graphics.DrawImage(menu, GetMenuButtonRect());

            Image options = MouseDownBtnOptions ? ResMgr.Table.HeaderOptionsBtnDown :
                MouseHoverBtnOptions ? ResMgr.Table.HeaderOptionsBtnHover : ResMgr.Table.HeaderOptionsBtnNormal;
            if (options != null)
                graphics.DrawImage(options, GetOptionsButtonRect());

            Image lang = MouseDownBtnLang ? ResMgr.Table.HeaderLangBtnDown :
                MouseHoverBtnLang ? ResMgr.Table.HeaderLangBtnHover : ResMgr.Table.HeaderLangBtnNormal;
            if (lang != null)
                graphics.DrawImage(lang, GetLangButtonRect());
        }

        protected override Rectangle GetCloseButtonRect()
        {
            // With unscaled values and Width 400, close sits at x = 400 - 8 - 21 = 371, y = (36 -
            // 21) / 2 + 1 = 8.
            return new Rectangle(Width - topButtonRightMargin - buttonSize.Width,
                    (HEADER_HEIGHT - buttonSize.Height) / 2 + 1,
                    buttonSize.Width, buttonSize.Height);
        }

        protected override Rectangle GetMaxButtonRect()
        {
            // An empty rectangle makes every hit test fail, so a disabled maximize box is neither
            // drawn nor clickable.
            if (!MaximizeBox)
                return Rectangle.Empty;
            return new Rectangle(Width - topButtonRightMargin - buttonSize.Width - topButtonInnerSpacing - buttonSize.Width,
                (HEADER_HEIGHT - buttonSize.Height) / 2 + 1,
                buttonSize.Width, buttonSize.Height);
        }

        protected override Rectangle GetMinButtonRect()
        {
            if (!MinimizeBox)
                return Rectangle.Empty;
            // Without a maximize box, minimize moves into the slot maximize would use. With the
            // earlier numbers that is x = 346; otherwise it is x = 321.
            if (!MaximizeBox)
            {
                return new Rectangle(Width - topButtonRightMargin - buttonSize.Width - topButtonInnerSpacing - buttonSize.Width,
                    (HEADER_HEIGHT - buttonSize.Height) / 2 + 1,
                    buttonSize.Width, buttonSize.Height);
            }
            return new Rectangle(Width - topButtonRightMargin - buttonSize.Width - topButtonInnerSpacing * 2 - buttonSize.Width * 2,
                (HEADER_HEIGHT - buttonSize.Height) / 2 + 1,
                buttonSize.Width, buttonSize.Height);
        }

        protected override Rectangle GetTitleRect()
        {
            int margin = DpiProcessor.GetScaledValue(8, ScaleXY.X);
            // The title starts after the icon. With unscaled values, 8 + 24 + 4 = 36.
            int l = margin + IconSize.Width;
            Rectangle rect = GetMenuButtonRect();
            int pading = DpiProcessor.GetScaledValue(4, ScaleXY.X);
            // The title ends one padding before the menu button, so with the earlier numbers it
            // spans x = 36 to 230. WmNcHitTest treats this span as the drag area.
            return Rectangle.FromLTRB(
                l + pading,//left
                1, //top
                rect.Left - pading,//right
                HEADER_HEIGHT - 2);//bottom
        }

        protected Rectangle GetLangButtonRect()
        {
            // Starts from the close button's x and steps left one slot for each enabled box.
            int ol = Width - topButtonRightMargin - buttonSize.Width;
            if (MaximizeBox)
            {
                ol -= buttonSize.Width + topButtonInnerSpacing;
            }
            if (MinimizeBox)
            {
                ol -= buttonSize.Width + topButtonInnerSpacing;
            }
            int r = DpiProcessor.GetScaledValue(16, ScaleXY.X);
            // Leaves a scaled 16-pixel gap after the window boxes. With both boxes and the earlier
            // numbers, 371 - 25 - 25 - 37 = 284.
            ol -= r + buttonSize.Width;
            return new Rectangle(ol, (HEADER_HEIGHT - buttonSize.Height) / 2 + 1, buttonSize.Width, buttonSize.Height);
        }

        protected Rectangle GetOptionsButtonRect()
        {

            int padding = DpiProcessor.GetScaledValue(4, ScaleXY.X);
            var rect = GetLangButtonRect();
            // Options sit one slot left of the language button, at 259 with the earlier numbers.
            rect.X -= padding + buttonSize.Width;
            return rect;
        }

        protected Rectangle GetMenuButtonRect()
        {
            int padding = DpiProcessor.GetScaledValue(4, ScaleXY.X);
            // Menu sits one slot left of options, at 234 with the earlier numbers. GetTitleRect
            // ends against it.
            var rect = GetOptionsButtonRect();
            rect.X -= padding + buttonSize.Width;
            return rect;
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
            // MainFrameForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.Name = "MainFrameForm";
            this.Text = "MainForm";
            this.ResumeLayout(false);
        }

        #endregion

    }
}
