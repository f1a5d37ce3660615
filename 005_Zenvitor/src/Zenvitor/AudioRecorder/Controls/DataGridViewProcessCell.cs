/*
 * A cell that shows a task's progress: nothing before it starts, a bar with the percentage while
 * it runs and when it has finished, or "Failed".
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewProcessCell : DataGridViewTextBoxCell
    {
        public enum CellStatus
        {
            /// <summary>
            /// Not started.
            /// </summary>
            None,
            Processing,
            Failed,
            Finished
        }

        private CellStatus status;
        private int percent;

        public CellStatus Status
        {
            get { return status; }
            set { status = value; Redraw(); }
        }

        /// <summary>
        /// 0 to 100.
        /// </summary>
        public int Percent
        {
            get { return percent; }
            set { percent = System.Math.Max(0, System.Math.Min(100, value)); Redraw(); }
        }

        private void Redraw()
        {
            if (DataGridView != null && RowIndex >= 0)
            {
                DataGridView.InvalidateCell(this);
            }
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle,
                advancedBorderStyle, paintParts & ~DataGridViewPaintParts.ContentForeground);
            Rectangle rect = Rectangle.Inflate(cellBounds, -8, -cellBounds.Height / 3);
            if (Status == CellStatus.Failed)
            {
                TextRenderer.DrawText(graphics, Lang.Get("Failed"), cellStyle.Font, cellBounds, ResMgr.Table.ProgressErrorForeColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            else if (Status != CellStatus.None && rect.Width > 0 && rect.Height > 0)
            {
                int shown = Status == CellStatus.Finished ? 100 : Percent;
                HoverControl.FillRound(graphics, rect, rect.Height, ResMgr.Table.ProgressBackColor);
                HoverControl.FillRound(graphics, new Rectangle(rect.X, rect.Y, System.Math.Max(rect.Height, rect.Width * shown / 100), rect.Height),
                    rect.Height, ResMgr.Table.ProgressNormalForeColor);
                TextRenderer.DrawText(graphics, shown + "%", cellStyle.Font, rect, ResMgr.Table.ContentForeColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
        }
    }
}
