/*
 * The selection box of a row in a DataGridViewWithCustomSelect. It is ticked while its row is
 * selected, and then holds CHECKED as its value. In a DataGridViewCustomSelectRow only the cell
 * at the row's CustomCheckCellIndex shows a box.
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewCustomCheckCell : DataGridViewTextBoxCell
    {
        public const string CHECKED = "checked";

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle,
                advancedBorderStyle, paintParts & ~(DataGridViewPaintParts.ContentForeground | DataGridViewPaintParts.Focus));
            DataGridViewCustomSelectRow row = OwningRow as DataGridViewCustomSelectRow;
            if (row == null || row.CustomCheckCellIndex == ColumnIndex)
            {
                DrawCheckBox(graphics, cellBounds, (cellState & DataGridViewElementStates.Selected) != 0);
            }
        }

        /// <summary>
        /// A box of a third of the row height plus 4 pixels, centred in bounds.
        /// </summary>
        internal static void DrawCheckBox(Graphics graphics, Rectangle bounds, bool isChecked)
        {
            int size = bounds.Height / 3 + 4;
            Rectangle box = new Rectangle(bounds.X + (bounds.Width - size) / 2, bounds.Y + (bounds.Height - size) / 2, size, size);
            if (isChecked)
            {
                HoverControl.FillRound(graphics, box, 4, ResMgr.Table.ContentHighlightColor);
                using (Pen pen = new Pen(Color.White, 2))
                {
                    graphics.DrawLines(pen, new Point[] {
                        new Point(box.X + size / 4, box.Y + size / 2),
                        new Point(box.X + size * 2 / 5, box.Y + size * 3 / 4),
                        new Point(box.X + size * 3 / 4, box.Y + size / 4) });
                }
            }
            else
            {
                HoverControl.FillRound(graphics, box, 4, Color.White);
                HoverControl.DrawRound(graphics, box, 4, ResMgr.Table.RoundTextBoxNormalBorderColor1);
            }
        }
    }
}
