/*
 * Popup menu base form that lays out registered menu items and separators, positions itself under
 * a span of the screen and hides itself when it loses focus. Subclasses register items and
 * separators, then UpdateSize fits the form to them. ShowAt positions the form through
 * CalculateLocation, and OnShown pairs it with a MainMenuBkg whose visibility follows this form.
 * HideMe raises Hiding and moves the form off-screen rather than hiding it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class MenuBaseForm : Form
    {
        /// <summary>
        /// Created in the constructor with this form; after the first show its Visible is kept
        /// equal to this form's Visible.
        /// </summary>
        private MainMenuBkg bkgForm = null;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Starts with an empty handler, so HideMe can raise it without a null check.
        /// </summary>
        public event EventHandler Hiding = delegate { };
        private List<MainMenuItem> menuItems = new List<MainMenuItem>();
        protected List<MainMenuItem> MenuItems
        {
            get { return this.menuItems; }
        }
        private List<MainMenuSeperator> seperators = new List<MainMenuSeperator>();
        protected List<MainMenuSeperator> Seperators
        {
            get { return this.seperators; }
        }

        /// <summary>
        /// While true, OnDeactivate does not call HideMe.
        /// </summary>
        public bool AutoHideDisabled
        {
            get;
            set;
        }

        public int TopSpacing
        {
            get { return 18; }
        }

        public MenuBaseForm()
        {
            InitializeComponent();

            if (!InDesigner)
            {
                bkgForm = new MainMenuBkg(this);
                bkgForm.Visible = false;
            }

            Font = Fonts.Font12;
            Visible = false;
            this.AutoHideDisabled = false;
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            // AutoHideDisabled is raised only around showing bkgForm, so a loss of activation at
            // that point does not push the menu off-screen.
            if (bkgForm != null)
            {
                AutoHideDisabled = true;
                bkgForm.Visible = true;
                AutoHideDisabled = false;
                // OnShown runs only on the first show, so this handler is attached once per form.
                this.VisibleChanged += (param0, param1) => { bkgForm.Visible = this.Visible; };
                UpdateSize();
                bkgForm.UpdateLayout(Location, Size);
                BringToFront();
            }
        }

        /// <summary>
        /// Calculate the position showing relative to the argument x, y and width.
        /// </summary>
        public void ShowAt(int x, int cx, int y)
        {
            // CalculateLocation recalculates the size only while the form is visible. The first
            // call uses the old size; the call after Show refits and re-centres it.
            Hide();
            Location = CalculateLocation(x, cx, y);
            Show();
            Location = CalculateLocation(x,cx,y);
            BringToFront();
        }

        public void ShowAt(Point location)
        {
            // Repeating a call for the same point on a visible menu does nothing.
            if(Visible && Location == location)
                return;

            Hide();
            Location = location;
            Show();
            Location = location;
            BringToFront();
        }

        public void HideMe()
        {
            Hiding(this, EventArgs.Empty);
            // The form stays Visible, so VisibleChanged does not fire and bkgForm is not hidden by
            // it.
            Top = -10000;
        }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            if (!AutoHideDisabled)
                HideMe();
        }

        /// <summary>
        /// Null arrays and null entries are skipped; duplicates are not checked.
        /// </summary>
        protected void RegisterMenuItems(MainMenuItem[] mmis)
        {
            if (mmis != null)
            {
                foreach (MainMenuItem mmi in mmis)
                {
                    if (mmi != null)
                    {
                        mmi.OwnerMenu = this;
                        MenuItems.Add(mmi);
                    }
                }
            }
        }

        protected void RegisterMenuItem(MainMenuItem mmi)
        {
            if (mmi != null)
            {
                mmi.OwnerMenu = this;
                MenuItems.Add(mmi);
            }
        }

        protected void RegisterSeperators(MainMenuSeperator[] mmss)
        {
            // Entries are added as given, without the per-item null check used for menu items.
            if (mmss != null)
                Seperators.AddRange(mmss);
        }

        protected void RegisterSeperator(MainMenuSeperator mms)
        {
            if (mms != null)
                Seperators.Add(mms);
        }

        /// <summary>
        /// Caculate the size of this menu.
        /// </summary>
        protected virtual void UpdateSize()
        {
            // Width is the widest visible item. Height is 1 plus the heights of the visible items
            // plus the heights of all separators. For example, items 120x30 and 140x30 plus a
            // 5-high separator give 140x66.
            int tmMaxWidth = 1;
            int tmTotalHeight = 1;
            int curW;
            foreach (MainMenuItem mmi in MenuItems)
            {
                if (mmi.Visible)
                {
                    curW = mmi.MeasureWidth();
                    if (curW > tmMaxWidth)
                        tmMaxWidth = curW;
                    tmTotalHeight += mmi.Height;
                }
            }
            foreach (MainMenuSeperator seperator in Seperators)
                tmTotalHeight = tmTotalHeight + seperator.Height;
            Size = new Size(tmMaxWidth, tmTotalHeight);
        }

        protected void SetMenuItemImageSize(Size size)
        {
            foreach (MainMenuItem mmi in MenuItems)
                mmi.ImageSize = size;
        }

        protected bool InDesigner
        {
            get
            {
                // Always false, so the constructor always creates bkgForm.
                return false;
            }
        }

        private Point CalculateLocation(int x, int cx, int y)
        {
            if (Visible && !InDesigner)
                UpdateSize();
            // Centres the form over the span x..x+cx and places it TopSpacing below y. For
            // example, x=100, cx=40, width 150 gives left 45.
            return new Point(x + (cx - this.Width) / 2, y + this.TopSpacing);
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
            this.SuspendLayout();
            // 
            // MenuBaseForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(150, 150);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MenuBaseForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.ResumeLayout(false);

        }

        #endregion
    }
}
