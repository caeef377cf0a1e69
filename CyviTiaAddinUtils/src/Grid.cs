/*
 * Draws each row's one-based number, bold and centred, in a DataGridView's row header when
 * attached to its RowPostPaint event.
 */
using System;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Drawing;

namespace CyviTia.AddinUtils
{
    public static class Grid
    {
        public static void ShowRowNumbersForGrid(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            DataGridView thisGrid = (DataGridView)sender;
            // RowIndex counts from zero, so row 0 shows "1".
            string strRowNumber = (e.RowIndex + 1).ToString();
            Font stFont = new Font("Tahoma", 8, FontStyle.Bold, GraphicsUnit.Point, 0);
            
            StringFormat stringFormat = new StringFormat();
            stringFormat.Alignment = StringAlignment.Center;
            stringFormat.LineAlignment = StringAlignment.Center;

            // The rectangle starts at the row's left edge and spans only the row-header width, so
            // the number stays inside the header cell.
            Rectangle aRect = new Rectangle(e.RowBounds.Left, e.RowBounds.Top,
                thisGrid.RowHeadersWidth, e.RowBounds.Height);

            e.Graphics.DrawString(strRowNumber, stFont,
            SystemBrushes.ControlText, aRect, stringFormat);
            stFont.Dispose();
            stringFormat.Dispose();
        }

    }
}
