/*
 * Keeps a list of selected row indices, alSelected, for this DataGrid. It highlights those rows
 * with Select/UnSelect and raises SelectedRowsChanged after changing the list. Shift extends a
 * range and Control toggles a single row. It also keeps the first table style's columns exactly as
 * wide as the grid: Initialize and OnResize share out the width, the last column absorbs rounding,
 * and the vertical scroll bar's appearance shrinks or widens that last column. Column WidthChanged
 * handlers are detached around its own width changes and reattached afterwards. A header click
 * re-sorts the bound DataView, and mouse-up restores the selection by row identity.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
namespace DataGridCustom
{
[ToolboxBitmap(typeof(DataGrid))]
public class DataGridCustom : DataGrid
	{
	#region Properties and Fields

	
    // event
	public delegate void SelectedRowsChangedEventHandler();
	/// <summary>
	/// Raised after UnselectAll and SelectRow, and by Refresh once for each stored index it drops.
	/// </summary>
	public event SelectedRowsChangedEventHandler SelectedRowsChanged;
	
    /// <summary>
    /// Read once in the constructor and then used by resize, width-change and scroll-bar handling.
    /// </summary>
    public int iVScrollBarWidth;  // Vertical scroll bar width which varies on system to system
	/// <summary>
	/// Row indices into the bound list, kept in selection order; element 0 is the anchor for a
	/// Shift range.
	/// </summary>
	public ArrayList alSelected;
	/// <summary>
	/// DataRow objects saved on header mouse-down so OnMouseUp can find their new positions after
	/// the sort.
	/// </summary>
	private ArrayList alSelectedRows;
	/// <summary>
	/// Updated on every current-cell change; Reset sets it to a default cell.
	/// </summary>
	public DataGridCell dgcLast;
	public int iLastHitX;
	public int iLastHitY;
	/// <summary>
	/// True only while OnMouseDown runs, so the CurrentCell it sets does not trigger a second
	/// SelectRow in OnCurrentCellChanged.
	/// </summary>
	private bool blnMouseClickEvent;
	/// <summary>
	/// Last visibility seen by VScrollBarVisibleChanged; width calculations subtract the scroll bar
	/// only when this is true.
	/// </summary>
	private bool blnVScrollBarVisible;
	private bool blnEditModeVal = false;

    /// <summary>
    /// Setting true clears ReadOnly; while it is true, current-cell changes do not alter the
    /// selection.
    /// </summary>
    public bool blnEditMode
	{
		get
		{
			return blnEditModeVal;
		}
		set
		{
			blnEditModeVal = value;
			ReadOnly = ! value;
		}
	}
    #endregion

	public DataGridCustom() : base()
	{
		this.KeyDown += new KeyEventHandler(this.DataGridCustom_KeyDown);
		blnMouseClickEvent = false;
		blnVScrollBarVisible = false;
		blnEditModeVal = false;
		// Hooked before any table style exists; the handler swallows the exception that missing
		// columns cause.
		VertScrollBar.VisibleChanged += VScrollBarVisibleChanged;
		iVScrollBarWidth = VertScrollBar.Width;
		alSelected = new ArrayList();
		alSelectedRows = new ArrayList();

    this.SetStyle(ControlStyles.DoubleBuffer, true);
    this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
    this.SetStyle(ControlStyles.UserPaint, true);
	}	

  private void InitializeComponent()
  {
        ((ISupportInitialize)this).BeginInit();
        ((ISupportInitialize)this).EndInit();
  }

	#region User Defined Functions
	/// <summary>
	/// Requires TableStyles[0] whose columns implement IDataGridCustom and a bound DataSource. Each
	/// column is measured, but its width is set to an equal share of the grid. Example: Width 404,
	/// no scroll bar, 3 columns gives iGridWidth 400 and 133 each; the total 399 gets round(1/3)=0
	/// more per column, then the last column gets +1 to reach 134.
	/// </summary>
	public void Initialize()
	{
		int iCount = 0;
		int iGridWidth;
		int iTotalWidth;
		int i;
		
    Graphics graphics;
		graphics = Graphics.FromHwnd(this.Handle);
		var sf = new StringFormat(StringFormat.GenericDefault);
		// Calculate total number of columns
		iCount = TableStyles[0].GridColumnStyles.Count;

    // Calculate total number of rows
		int iRowCtr = this.BindingContext[DataSource, DataMember].Count;
		// Temporarily set ReadOnly to be true so that width is not calculate for arrow character is appened by the system
		TableStyles[0].RowHeadersVisible = false;
        // Saved here and restored at the end, after the widths are set.
        bool blnReadOnly = ReadOnly;
        ReadOnly = true;
		// Usable width is Width minus 4, the same margin used in OnColumnWidthChanged, OnResize
		// and OnDoubleClick.
		iGridWidth = Width - 4;
        if (blnVScrollBarVisible == true)
        {
            iGridWidth -= VertScrollBar.Width;
        }
        // Remove Column Width Changed Handler
        RemoveColumnWidthChangedHandler(iCount);
        // Get initial width for each column
        for (i = 0; i <= iCount - 1; i++)
        {
            ((Interfaces.IDataGridCustom)TableStyles[0].GridColumnStyles[i]).GetColumnWidth(i);
            TableStyles[0].GridColumnStyles[i].Width = (int)Math.Round(iGridWidth / (double)iCount, 0);
        }
        graphics.Dispose();
        sf.Dispose();

    // Readjust column size if it doesn't fill the whole grid
    iTotalWidth = GetTotalWidth();
        // Only grows the columns; a surplus is left to the last-column step below.
        if (iTotalWidth < iGridWidth & iCount > 0)
        {
            for (i = 0; i <= iCount - 1; i++)
            {
                TableStyles[0].GridColumnStyles[i].Width += (int)Math.Round((iGridWidth - iTotalWidth) / (double)iCount, 0);
            }
        }

    // Readjust last column width in case the total column widths exceed the grid width
    iTotalWidth = GetTotalWidth();
        // The last column takes the remainder, positive or negative, so the widths sum to exactly
        // iGridWidth.
        TableStyles[0].GridColumnStyles[iCount - 1].Width += iGridWidth - iTotalWidth;
        // Clears the list without calling UnSelect or raising SelectedRowsChanged.
        alSelected.Clear();
        // Add Column Width Changed Handler
        AddColumnWidthChangedHandler(iCount);
        ReadOnly = blnReadOnly;
  }

  /// <summary>
  /// Runs when any column width changes, for example when the user drags a divider, and resizes the
  /// last column so the total again equals the usable width. Exceptions, such as those from an
  /// absent table style, are ignored.
  /// </summary>
  private void OnColumnWidthChanged(object sender, EventArgs e)
  {
        int iCount;
        int iGridWidth;
        int iTotalWidth;

    try
    {
            // Readjust last column width in case the total column widths exceed the grid width
            iCount = TableStyles[0].GridColumnStyles.Count;
            iGridWidth = Width - 4;
            if (blnVScrollBarVisible == true)
            {
                iGridWidth -= iVScrollBarWidth;
            }
            // Get total width
            iTotalWidth = GetTotalWidth();
            TableStyles[0].GridColumnStyles[iCount - 1].Width += iGridWidth - iTotalWidth;
    }
    catch (Exception)
    {
    }
  }

    private int GetTotalWidth()
    {
        int iTotalWidth = 0;
        // Get initial width for each column

        foreach (DataGridColumnStyle c in TableStyles[0].GridColumnStyles)
        {
            iTotalWidth += c.Width;
        }
        return iTotalWidth;
    }

  /// <summary>
  /// Acts only on a real change of visibility: the last column loses the scroll bar width when the
  /// bar appears and gets it back when the bar hides. Handlers are detached so OnColumnWidthChanged
  /// does not undo this.
  /// </summary>
  private void VScrollBarVisibleChanged(object sender, EventArgs e)
  {
        int iCount;
        if (blnVScrollBarVisible != VertScrollBar.Visible)
        {
            blnVScrollBarVisible = VertScrollBar.Visible;
            try
            {
                    // Adjust last column width
                    iCount = TableStyles[0].GridColumnStyles.Count;
                    // Remove Column Width Changed Handler
                    RemoveColumnWidthChangedHandler(iCount);
                    if (blnVScrollBarVisible == true)
                    {
                        // VScroll bar has just become visible
                        TableStyles[0].GridColumnStyles[iCount - 1].Width -= iVScrollBarWidth;
                    }
                    else
                    {
                        TableStyles[0].GridColumnStyles[iCount - 1].Width += iVScrollBarWidth;
                    }
                    // Add Column Width Changed Handler
                    AddColumnWidthChangedHandler(iCount);
            }
            catch (Exception)
            {
            }
        }
  }

  public void UnselectAll()
  {
        
        int i;
        for (i = 0; i <= alSelected.Count - 1; i++)
        {
            UnSelect((int)alSelected[i]);
        }
        alSelected.Clear();
        if (SelectedRowsChanged != null)
        {
            SelectedRowsChanged();
        }
  }

  /// <summary>
  /// Removes highlighting from every stored row, rebuilds alSelected from the modifier keys, then
  /// highlights the result. ModifierKeys is compared exactly, so Ctrl+Shift acts as a plain click
  /// that selects only this row.
  /// </summary>
  public void SelectRow(DataGridCell dgc)
  {
      int i;
      ArrayList alSelectedLast = new ArrayList(alSelected);

    // Revert back highlighted rows.
        for (i = 0; i <= alSelected.Count - 1; i++)
		{
            UnSelect((int)alSelected[i]);
		}

        // SHIFT key is pressed?
        if (ModifierKeys == Keys.Shift)
        {
            if (alSelected.Count > 0)
            {
                // Example: anchor 5 and a click on row 2 give step -1 and add 5, 4, 3, 2; the loop
                // stops at 1, which is iEnd + iStep.
                int iStart = (int)alSelected[0];
                int iEnd = dgc.RowNumber;
                alSelected.Clear();

                int iStep;
                int iTemp;

                // With the step forced to 1, clicking the anchor itself adds just that row.
                if (iStart == iEnd)
                {
                    iStep = 1;
                }else {
                    iStep = Math.Sign(iEnd - iStart);
                }
                for (iTemp = iStart; iTemp != iEnd + iStep; iTemp += iStep)
                {
                    alSelected.Add(iTemp);
                }
            }
            else
            {
                alSelected.Add(dgc.RowNumber);
            }
        }
        else if (ModifierKeys == Keys.Control)
        {
            // Tested against the copy taken before unselecting, which holds the same indices.
            if (alSelectedLast.Contains(dgc.RowNumber))
            {
                alSelected.Remove(dgc.RowNumber);
            }
            else
            {
                alSelected.Add(dgc.RowNumber);
            }
        }
        else
        {
            alSelected.Clear();
            alSelected.Add(dgc.RowNumber);
        }
        for (i = 0; i <= alSelected.Count - 1; i++)
        {
            Select((int)alSelected[i]);
        }
        if (SelectedRowsChanged != null)
        {
            SelectedRowsChanged();
        }
  }

	/// <summary>
	/// Re-highlights each stored row still inside the bound list. Indices past its end are removed,
	/// i is decremented to re-check the same slot, and the event is raised once per removal.
	/// </summary>
	public override void Refresh()
	{
		int i;
		for (i = 0; i <= alSelected.Count - 1; i++)
		{
			if ((int)alSelected[i] < this.BindingContext[DataSource, DataMember].Count)
			{
				Select((int)alSelected[i]);
			}
			else
			{
				alSelected.RemoveAt(i);
				i--;
				if (SelectedRowsChanged != null)
				{
					SelectedRowsChanged();
				}
			}
		}
		base.Refresh();
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		int iLoop;
		String sort;

    iLastHitX = e.X;
		iLastHitY = e.Y;
		var hitPoint = new Point(e.X, e.Y);
		DataGrid.HitTestInfo hti = HitTest(hitPoint);
		// Set before CurrentCell is assigned below, so OnCurrentCellChanged skips its own
		// SelectRow.
		blnMouseClickEvent = true;
		
    // Left cell clicks and header clicks are handled here without calling the base handler; other
    // left clicks go to the base, and other buttons do nothing.
    if (hti.Type == DataGrid.HitTestType.Cell & e.Button == MouseButtons.Left)
		{
			// Clicked on one cell: only its row is used. Column 0, since Mono's grid throws scrolling
			// its horizontal bar to a last column that fills the width.
			CurrentCell = new DataGridCell(hti.Row, 0);
			SelectRow(CurrentCell);
		}
    else if (hti.Type == DataGrid.HitTestType.ColumnHeader & e.Button == MouseButtons.Left)
		{
			// Clicked on header
			alSelectedRows.Clear();

      for (iLoop = 0; iLoop <= alSelected.Count - 1; iLoop++)
			{
                // Rows are saved by object because sorting changes their indices.
                alSelectedRows.Add(((DataView)DataSource)[(int)alSelected[iLoop]].Row);
			}

      // Header texts are used as DataView column names, so they must match the table's column
      // names.
      var tableColumnNames = new ArrayList();
      foreach (DataGridColumnStyle col in TableStyles[0].GridColumnStyles)
			{
				tableColumnNames.Add(col.HeaderText);
			}
			
      // Check if selected header has been sorted
      sort = "[" + (string)tableColumnNames[hti.Column] + "]";
      // Example: Sort "[Name], [Age]" and a click on Name gives "[Name] DESC, [Age]"; a second
      // click no longer matches "[Name]," and sorts ascending again.
      if (((DataView)DataSource).Sort.IndexOf(sort + ",") == 0)
      {
				sort += " DESC";
      }
			
      // The other columns follow in display order as tie-breakers.
      tableColumnNames.RemoveAt(hti.Column);
			foreach (string tableColumnName in tableColumnNames)
			{
				sort = sort + ", [" + tableColumnName + "]";
			}
			((DataView)DataSource).Sort = sort;
    }
    else if (e.Button == MouseButtons.Left)
    {
      // Mono's grid would reset the selection on a click of another button, which Windows' grid ignores
      base.OnMouseDown(e);
    }
		blnMouseClickEvent = false;
	}

  /// <summary>
  /// After a header click, finds each saved row in the re-sorted view by linear search and
  /// reselects it at its new index. The base handler and a repaint always follow.
  /// </summary>
  protected override void OnMouseUp(MouseEventArgs e)
	{
		var hitPoint = new Point(e.X, e.Y);
		int iLoop;

    DataGrid.HitTestInfo hti = HitTest(hitPoint);
    if (hti.Type == DataGrid.HitTestType.ColumnHeader & e.Button == MouseButtons.Left)
		{
			alSelected.Clear();
			var dataView = (DataView)DataSource;

            foreach (DataRow selectedRow in alSelectedRows)
            {
                for (iLoop = 0; iLoop <= dataView.Count - 1; iLoop++)
                {
                    if (dataView[iLoop].Row.Equals(selectedRow))
                    {
                        alSelected.Add(iLoop);
                        Select(iLoop);
                        break;
                    }
                }
            }
		}
    base.OnMouseUp(e);
    this.Invalidate();
  }

	/// <summary>
	/// Double-clicking re-runs Initialize when the columns do not exactly fill the usable width;
	/// otherwise the base handler runs. The local variable hides the field.
	/// </summary>
	protected override void OnDoubleClick(EventArgs e)
	{
		// Vertical scroll bar is seen
		int iVScrollBarWidth = 0;
		if (blnVScrollBarVisible == true)
		{
			iVScrollBarWidth = this.iVScrollBarWidth;
		}
		int totalWidth = GetTotalWidth();
		if (totalWidth != Width - 4 - iVScrollBarWidth)
		{
			Initialize();
		}
		else
		{
			base.OnDoubleClick(e);
		}
	}

	/// <summary>
	/// Keyboard or programmatic moves select the row through SelectRow, which still reads
	/// ModifierKeys, so Shift+Down extends a range.
	/// </summary>
	protected override void OnCurrentCellChanged(EventArgs e)
	{
		if (blnMouseClickEvent == false & blnEditMode == false)
		{
			SelectRow(CurrentCell);
		}
		dgcLast = CurrentCell;
		base.OnCurrentCellChanged(e);
	}

	public void Reset()
	{
		dgcLast = new DataGridCell();
		CurrentCell = new DataGridCell(0, 0);
	}

	/// <summary>
	/// Returning true lets every key, including arrows and Tab, reach OnKeyDown instead of dialog
	/// navigation.
	/// </summary>
	protected override bool IsInputKey(Keys keydata)
	{
		return true;
	}

	protected override void OnKeyDown(KeyEventArgs ke)
	{
        // Because & binds tighter than |, the keys withheld from the base are: Left and Right
        // always, Up on row 0 or with Control, and Down on the last row or with Control.
        if (!(ke.KeyCode == Keys.Left | ke.KeyCode == Keys.Right | ke.KeyCode == Keys.Up & (CurrentCell.RowNumber == 0 | ke.Modifiers == Keys.Control) | ke.KeyCode == Keys.Down & (CurrentCell.RowNumber == this.BindingContext[DataSource, DataMember].Count - 1 | ke.Modifiers == Keys.Control)))
        {
			base.OnKeyDown(ke);
		}
	}

	/// <summary>
	/// With no table style only the base runs. Otherwise the width difference is shared evenly and
	/// the last column takes the rest. Example: growing from 400 to 410 with 3 columns adds
	/// round(10/3)=3 to each, giving 409, and the last column gets +1.
	/// </summary>
	protected override void OnResize(EventArgs e)
	{
        int i;
        int iCount;
        int iTotalWidth;
        int iGridWidth;

    if (TableStyles.Count == 0)
    {
            base.OnResize(e);
            return;
    }

    // Calculate total number of columns
    iCount = TableStyles[0].GridColumnStyles.Count;

    RemoveColumnWidthChangedHandler(iCount);
        //  Adjust column width if current form width is larger than total column width
        if (iCount > 0)
        {
            iTotalWidth = GetTotalWidth();
            iGridWidth = Width - 4;
            if (blnVScrollBarVisible)
            {
                iGridWidth -= iVScrollBarWidth;
            }
            for (i = 0; i <= iCount - 1; i++)
            {
                TableStyles[0].GridColumnStyles[i].Width += (int)Math.Round((iGridWidth - iTotalWidth) / (double)iCount, 0);
            }

      // Readjust last column width in case the total column widths exceed the grid width
      iTotalWidth = GetTotalWidth();

            TableStyles[0].GridColumnStyles[iCount - 1].Width += iGridWidth - iTotalWidth;
        }
        AddColumnWidthChangedHandler(iCount);
        base.OnResize(e);
	}

	/// <summary>
	/// Callers pass the same count to add and remove, so each subscription is paired with its
	/// removal.
	/// </summary>
	private void AddColumnWidthChangedHandler(int iCols)
	{
		int i;
		for (i = 0; i <= iCols - 1; i++)
		{
			TableStyles[0].GridColumnStyles[i].WidthChanged += OnColumnWidthChanged;
		}
	}

	private void RemoveColumnWidthChangedHandler(int iCols)
	{
		int i;
		for (i = 0; i <= iCols - 1; i++)
		{
			TableStyles[0].GridColumnStyles[i].WidthChanged -= OnColumnWidthChanged;
		}
	}

	// Synchronized scroll function
	public void ScrollToRow(int iRow)
	{
		// Clamps the row to 0 up to Maximum-LargeChange+1. Example: Maximum 99 and LargeChange 20
		// give 80, so ScrollToRow(95) scrolls to 80.
		if (DataSource != null)
		{
			// Mono scrolls as far as it is told: the first visible row stays within the scroll bar's range.
			int iLastFirstRow = VertScrollBar.Visible ? VertScrollBar.Maximum - VertScrollBar.LargeChange + 1 : 0;
			GridVScrolled(this, new ScrollEventArgs(ScrollEventType.LargeIncrement, Math.Max(0, Math.Min(iRow, iLastFirstRow))));
		}
	}

	/// <summary>
	/// Subscribed in the constructor and runs alongside OnKeyDown. Because Control is held, each
	/// SelectRow call toggles its row into the emptied list, so all rows end selected and the event
	/// fires once per row after the one from UnselectAll.
	/// </summary>
	private void DataGridCustom_KeyDown(object sender, KeyEventArgs e)
	{
	    if (ModifierKeys == Keys.Control & e.KeyCode == Keys.A)
	    {
	        UnselectAll();
	        for (int i = 0; i <= BindingContext[this.DataSource, DataMember].Count - 1; i++)
	        {
	            SelectRow(new DataGridCell(i, 0));
	        }
	    }
	}

	#endregion
}
}
