/*
 * A small shadowed popup that opens next to a point of its owner without taking the focus from
 * it, such as the record page's volume, input and format choices. As it never becomes active, it
 * watches the application's mouse clicks and closes at the first click outside it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.BaseForms
{
    public class NoActiveShadowedForm : ShadowedForm, IMessageFilter
    {
        private const int WM_LBUTTONDOWN = 0x0201;
        private const int WM_RBUTTONDOWN = 0x0204;
        private const int WM_NCLBUTTONDOWN = 0x00A1;

        /// <summary>
        /// Which point of the popup ShowAt puts on the given point.
        /// </summary>
        public enum LocationReference
        {
            /// <summary>
            /// The middle of the bottom edge: the popup opens above the point.
            /// </summary>
            BottomCenter
        }

        public NoActiveShadowedForm()
        {
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.Manual;
        }

        protected override bool ShowWithoutActivation
        {
            get { return true; }
        }

        /// <summary>
        /// Shows the popup with its reference point on point, which is in the client coordinates
        /// of owner. For example, a 200x100 popup at point (300, 400) of an owner whose client area
        /// starts at screen (10, 20) opens at screen (210, 320).
        /// </summary>
        public void ShowAt(LocationReference reference, Point point, Form owner)
        {
            Point screen = owner != null ? owner.PointToScreen(point) : point;
            Location = new Point(screen.X - Width / 2, screen.Y - Height);
            Owner = owner;
            Show();
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            Application.AddMessageFilter(this);
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            Application.RemoveMessageFilter(this);
            base.OnFormClosed(e);
        }

        /// <summary>
        /// A button press anywhere outside the popup closes it once that press has been handled;
        /// the press itself goes on to its window.
        /// </summary>
        public bool PreFilterMessage(ref Message m)
        {
            if ((m.Msg == WM_LBUTTONDOWN || m.Msg == WM_RBUTTONDOWN || m.Msg == WM_NCLBUTTONDOWN) && !Bounds.Contains(Control.MousePosition))
            {
                Application.RemoveMessageFilter(this);
                BeginInvoke(new MethodInvoker(DoClose));
            }
            return false;
        }

        /// <summary>
        /// A thin outline, so the popup stands out from a window of the same colour.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Pen pen = new Pen(ResMgr.Table.ContentSeperatorDarkColor))
            {
                e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
            }
        }
    }
}
