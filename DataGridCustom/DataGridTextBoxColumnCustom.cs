/*
 * Provides a grid text column that never opens an editor and can paint each cell with a colour and
 * a font returned by delegates. Those delegates receive the row, the column index given to the
 * constructor, and the grid. GetColumnWidth measures the header and every cell so
 * DataGridCustom.Initialize can call it through IDataGridCustom.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
namespace DataGridCustom
{
public class DataGridTextBoxColumnCustom : DataGridTextBoxColumn, Interfaces.IDataGridCustom
	{
    #region Properties and Fields
		
    /// <summary>
    /// Called for every painted cell as (rowNum, iCol, dg); null unless supplied to a constructor.
    /// </summary>
    private dGetColor dgc;
    private dGetFont dgf;
    private int iCol;
    private DataGrid dg;
    #endregion
	
    public DataGridTextBoxColumnCustom() : base()
		{
		}
		// Added for format color and font 25/06/2015

		public DataGridTextBoxColumnCustom(int iColumn, DataGrid dGrid, dGetColor GetColor) : base()
		{
			iCol = iColumn;
			dg = dGrid;
			dgc = GetColor;
		}

		public DataGridTextBoxColumnCustom(int iColumn, DataGrid dGrid, dGetColor GetColor, dGetFont GetFont) : this(iColumn, dGrid, GetColor)
		{
			dgf = GetFont;
		}

		#region User Defined Function
		/// <summary>
		/// Empty, so no edit control is shown for this column.
		/// </summary>
		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)	
		{
		}

		/// <summary>
		/// Returns the pixel width of the widest text among the header and all cells, measured with
		/// a 500-pixel layout width. Header text uses the header font and cells use the grid font.
		/// The parameter hides the field, and the cost grows with the row count.
		/// </summary>
		public int GetColumnWidth(int iCol)
		{
            DataGrid dgrid;
            Graphics g;
            StringFormat sf;
            int iRow;
            int iDGCColElemWidth;
            int iDGCColWidth;

            dgrid = DataGridTableStyle.DataGrid;
            g = Graphics.FromHwnd(dgrid.Handle);

            // Added Default StringFormat
            sf = new StringFormat(StringFormat.GenericDefault);

            // Get number of records
            int iDataCount = dgrid.BindingContext[dgrid.DataSource, dgrid.DataMember].Count;

            // Get column Header Width
            iDGCColWidth = (int)Math.Round(g.MeasureString(DataGridTableStyle.GridColumnStyles[iCol].HeaderText, DataGridTableStyle.HeaderFont, 500, sf).Width);

            // Get Width for the entire column (all records)
            for (iRow = 0; iRow < iDataCount; iRow++)
			    {
                iDGCColElemWidth = (int)Math.Round(g.MeasureString(DataGridTableStyle.DataGrid[iRow, iCol].ToString(), DataGridTableStyle.DataGrid.Font, 500, sf).Width);
                if (iDGCColElemWidth > iDGCColWidth)
                    {
                        iDGCColWidth = iDGCColElemWidth;
                    }
                }

            g.Dispose();
            sf.Dispose();
            return iDGCColWidth;
		}

		//Check for color value , if not null then set for column
		// Added for Forecolour 25/06/2015
		protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			// dg is null after the parameterless constructor, and then the cell is painted
			// normally.
			if (dg != null)
			{
                // The brush made for this cell, disposed once the cell is drawn
                Brush brushCell = null;
                if (dgc != null)
				{
					try {
                        // If the delegate throws, foreBrush keeps the colour passed in.
                        foreBrush = brushCell = new SolidBrush(dgc(rowNum, iCol, dg));
                    }catch (Exception) { 
                    }

					// catch nothing otherwise setting object reference not set
                    base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
				}
				// Refills the background and redraws the text at the cell's top-left corner with
				// the returned font and the current foreBrush. When only dgf is set, this is the
				// only drawing of the cell.
				if (dgf != null)
				{
					Font font;
					try
                    {
                        font = dgf(rowNum, iCol, dg);
                        g.FillRectangle(backBrush, bounds);
                        g.DrawString(Convert.ToString(dg[rowNum, iCol]), font, foreBrush, bounds.X, bounds.Y);
                    }
					catch (Exception)
					{
					}

				}
				// Disposed only after both drawings have used it.
				if (brushCell != null)
				{
					brushCell.Dispose();
				}
			}
			else
			{
				base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
			}
		}
		#endregion
}
}
