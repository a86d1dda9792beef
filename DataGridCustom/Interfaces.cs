/*
 * Declares the per-cell colour and font delegates that DataGridTextBoxColumnCustom calls, a helper
 * that appends timestamped lines to log.txt, and the column-width interface that DataGridCustom
 * casts columns to.
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;
namespace DataGridCustom
{
	// Get forecolor
	public delegate Color dGetColor(int iRow, int iCol, DataGrid dg);
// Get font 25/06/2015
	public delegate Font dGetFont(int iRow, int iCol, DataGrid dg);
	
    internal sealed class Interfaces
    {
        #region void Log(string)
    public static void Log(string str)
    {

        // Create a file to write to.
        var sw = File.AppendText("log.txt");
        sw.WriteLine(System.DateTime.Now + ": " + str);

        sw.Close();
    }
    #endregion

    #region IDataGridCustom
    public interface IDataGridCustom
    {
        int GetColumnWidth(int iCol);
    }
    #endregion
}
}
