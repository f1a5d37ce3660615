/*
 * A menu item whose caption colour and image change while it is selected (hovered), as in the
 * main window's menus.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// The normal look is kept in fields; entering the item shows the hover colour and image, and
    /// leaving puts the normal ones back.
    /// </summary>
    public class ToolStripMenuItemEx : ToolStripMenuItem
    {
        private Image normalImage;
        private Color normalForeColor;

        public Color HoverForeColor { get; set; }

        public Color NormalForeColor
        {
            get { return normalForeColor; }
            // Setting the normal colour also applies it at once, so the item starts in that
            // colour.
            set { normalForeColor = value; ForeColor = value; }
        }

        public Image HoverImage { get; set; }

        public Image NormalImage
        {
            get { return normalImage; }
            set { normalImage = value; Image = value; }
        }

        public void SetImages(Image normal, Image hover)
        {
            HoverImage = hover;
            // NormalImage is set last, and its setter shows the normal image right away.
            NormalImage = normal;
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            ForeColor = HoverForeColor;
            // Without a hover image, the normal image stays while hovering; only the colour
            // changes.
            if (HoverImage != null)
            {
                Image = HoverImage;
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            ForeColor = NormalForeColor;
            // Leaving always restores NormalImage, which may be null if none was set.
            Image = NormalImage;
        }
    }
}
