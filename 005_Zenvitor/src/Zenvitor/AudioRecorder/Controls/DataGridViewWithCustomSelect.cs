/*
 * A list whose rows are selected with a check box in one column, as in the iTunes transfer list:
 * a click on a row's box adds or removes that row alone, and a box in the column header selects
 * all rows or none. The boxes follow the selection.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewWithCustomSelect : DataGridView
    {
        public DataGridViewWithCustomSelect()
        {
            this.CheckColumnIndex = -1;
            this.ImgbtnColumnIndex = -1;
        }

        /// <summary>
        /// The column of the selection boxes, -1 for none.
        /// </summary>
        public int CheckColumnIndex { get; set; }

        /// <summary>
        /// Whether the header of the check column holds a select-all box.
        /// </summary>
        public bool HasHeaderCheckBox { get; set; }

        /// <summary>
        /// The column of image buttons, whose clicks leave the selection as it is; negative for
        /// none.
        /// </summary>
        public int ImgbtnColumnIndex { get; set; }

        /// <summary>
        /// Indexes of the selected rows, smallest first.
        /// </summary>
        public List<int> GetSelectedRowsIndexOrdered()
        {
            List<int> indexes = new List<int>();
            foreach (DataGridViewRow row in SelectedRows)
            {
                indexes.Add(row.Index);
            }
            indexes.Sort();
            return indexes;
        }

        /// <summary>
        /// Redraws the rows from index to the end and the header box, after rows were added.
        /// </summary>
        public void RefreshFromIndex(int index)
        {
            for (int i = System.Math.Max(0, index); i < RowCount; i++)
            {
                InvalidateRow(i);
            }
            if (HasCheckColumn)
            {
                InvalidateCell(CheckColumnIndex, -1);
            }
        }

        private bool HasCheckColumn
        {
            get { return CheckColumnIndex >= 0 && CheckColumnIndex < ColumnCount; }
        }

        private bool AllSelected
        {
            get { return RowCount > 0 && SelectedRows.Count == RowCount; }
        }

        protected override void OnCellMouseDown(DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left && HasCheckColumn && e.ColumnIndex == CheckColumnIndex)
            {
                if (e.RowIndex >= 0)
                {
                    Rows[e.RowIndex].Selected = !Rows[e.RowIndex].Selected;
                    return;
                }
                if (HasHeaderCheckBox)
                {
                    if (AllSelected)
                    {
                        ClearSelection();
                    }
                    else
                    {
                        SelectAll();
                    }
                    return;
                }
            }
            if (e.RowIndex >= 0 && e.ColumnIndex == ImgbtnColumnIndex)
            {
                return;
            }
            base.OnCellMouseDown(e);
        }

        /// <summary>
        /// The check cells take the selection as their value and are redrawn with it.
        /// </summary>
        protected override void OnSelectionChanged(System.EventArgs e)
        {
            base.OnSelectionChanged(e);
            if (HasCheckColumn)
            {
                foreach (DataGridViewRow row in Rows)
                {
                    row.Cells[CheckColumnIndex].Value = row.Selected ? DataGridViewCustomCheckCell.CHECKED : null;
                }
                InvalidateColumn(CheckColumnIndex);
            }
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.RowIndex == -1 && HasHeaderCheckBox && HasCheckColumn && e.ColumnIndex == CheckColumnIndex)
            {
                e.Paint(e.CellBounds, DataGridViewPaintParts.Background | DataGridViewPaintParts.Border);
                DataGridViewCustomCheckCell.DrawCheckBox(e.Graphics, e.CellBounds, AllSelected);
                e.Handled = true;
            }
        }
    }
}
