/*
 * Runs UI tests of the DataGridCustom grid on one dedicated STA thread that takes work from a
 * blocking queue, so every form and control is created and used on the same thread. WithGrid
 * builds a table, a sorted view and a styled grid on a form, pumps messages, and then hands the
 * grid and view to a test. Any exception is carried back to the xunit thread and rethrown there.
 * Clicks and keys go through the xdotool program as real input events. Tests run one after
 * another, because parallelization is disabled for the assembly and all of them share the single
 * UI thread.
 */
using System;
using System.Collections.Concurrent;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Grid = DataGridCustom.DataGridCustom;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DataGridCustom.Tests
{
    public class GridTests
    {
        /// <summary>
        /// Each queued Action runs in order on the UI thread. GetConsumingEnumerable blocks until
        /// an item arrives and is never completed, so the loop lasts for the life of the process.
        /// </summary>
        private static readonly BlockingCollection<Action> Work = new BlockingCollection<Action>();
        /// <summary>
        /// Static initializers run in textual order, so Work already exists when this starts the
        /// thread that reads it.
        /// </summary>
        private static readonly Thread UiThread = StartUiThread();

        private static Thread StartUiThread()
        {
            var thread = new Thread(() => { foreach (var a in Work.GetConsumingEnumerable()) a(); });
            // Windows Forms needs a single-threaded apartment for the thread that owns its
            // controls.
            thread.SetApartmentState(ApartmentState.STA);
            // The consume loop never ends, so a foreground thread would keep the test process
            // alive.
            thread.IsBackground = true;
            thread.Start();
            return thread;
        }

        // Shows a grid of the given titles as SafePass does, runs the test with it on the UI thread.
        private static void WithGrid(Action<Grid, DataView> test, params string[] titles)
        {
            Exception error = null;
            var done = new ManualResetEventSlim();
            Work.Add(() =>
            {
                var form = new Form { ClientSize = new Size(600, 300), StartPosition = FormStartPosition.Manual, Location = new Point(50, 50) };
                try
                {
                    var table = new DataTable("password");
                    table.Columns.Add("Title");
                    table.Columns.Add("Username");
                    foreach (var t in titles) table.Rows.Add(t, "user " + t);
                    // Header clicks rewrite this two-key sort, and the tests compare against
                    // strings such as "[Title] DESC, [Username]".
                    var view = new DataView(table) { Sort = "[Title], [Username]" };
                    var grid = new Grid { Location = new Point(10, 10), Size = new Size(400, 250), ReadOnly = true };
                    form.Controls.Add(grid);
                    grid.DataSource = view;
                    // MappingName must equal the table name "password", or the grid ignores the
                    // style and its custom columns.
                    var style = new DataGridTableStyle { MappingName = "password" };
                    for (int i = 0; i < 2; i++)
                        style.GridColumnStyles.Add(new DataGridTextBoxColumnCustom(i, grid, (r, c, g) => SystemColors.WindowText)
                        { MappingName = table.Columns[i].ColumnName, HeaderText = table.Columns[i].ColumnName });
                    grid.TableStyles.Add(style);
                    form.Show();
                    form.Activate();
                    grid.Initialize();
                    // Lets layout and painting finish before the test reads sizes or cell bounds.
                    Pump(300);
                    test(grid, view);
                }
                catch (Exception ex)
                {
                    error = ex;
                }
                finally
                {
                    // Runs on failure too, so the form is always removed and the waiting thread is
                    // always released.
                    form.Dispose();
                    done.Set();
                }
            });
            // If a test hangs, this fails after 60 seconds, but the UI thread stays busy with it,
            // so later tests queue behind it.
            Assert.True(done.Wait(60000), "The test did not end.");
            // Rethrows with the stack trace from the UI thread instead of this one.
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
        }

        private static void Pump(int ms)
        {
            var sw = Stopwatch.StartNew();
            while (sw.ElapsedMilliseconds < ms)
            {
                // Handles pending messages, then sleeps 10 ms so the loop does not spin. It runs
                // until at least ms milliseconds have passed.
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        // Clicks a cell (row -1: the column's header) with the real mouse, holding the given keys.
        private static void Click(Grid grid, int row, int column, string keys = null, int button = 1)
        {
            // A header click uses row 0's bounds and moves up half a cell. For example, Y=30 and
            // Height=16 gives y=22, while a data row is hit at its middle.
            Rectangle cell = grid.GetCellBounds(Math.Max(row, 0), column);
            Point p = grid.PointToScreen(new Point(cell.X + 5, row < 0 ? cell.Y - cell.Height / 2 : cell.Y + cell.Height / 2));
            // Builds, for example, "mousemove 310 120 keydown shift sleep 0.2 click 1 sleep 0.2
            // keyup shift". Button 1 is the left button and 3 the right, in X numbering.
            string args = string.Format("mousemove {0} {1} ", p.X, p.Y) +
                (keys == null ? "" : "keydown " + keys + " sleep 0.2 ") + "click " + button + (keys == null ? "" : " sleep 0.2 keyup " + keys);
            Xdotool(args);
        }

        // Runs xdotool while the grid takes in the events, as they come.
        private static void Xdotool(string args)
        {
            // A blocking wait would stall the UI thread until xdotool finished, so the loop is
            // pumped instead. Pump(300) then handles late events and repaints.
            var p = Process.Start("xdotool", args);
            while (!p.HasExited) Pump(20);
            Pump(300);
        }

        private static int[] Selected(Grid grid)
        {
            // alSelected is read as row indices and sorted, so the assertions do not depend on the
            // order of selection.
            return grid.alSelected.Cast<object>().Select(Convert.ToInt32).OrderBy(i => i).ToArray();
        }

        private static int FirstVisibleRow(Grid grid)
        {
            // FirstVisibleRow is non-public on DataGrid, so it is read through reflection by name.
            return (int)typeof(DataGrid).GetProperty("FirstVisibleRow", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(grid);
        }

        private static int TotalWidth(Grid grid)
        {
            return grid.TableStyles[0].GridColumnStyles.Cast<DataGridColumnStyle>().Sum(c => c.Width);
        }

        [Fact]
        public void ColumnsFillTheWidthAndFollowAResize()
        {
            WithGrid((grid, view) =>
            {
                // Expects the columns to total the grid width less 4, both before and after
                // widening by 120.
                Assert.Equal(grid.Width - 4, TotalWidth(grid));
                grid.Width += 120;
                Pump(100);
                Assert.Equal(grid.Width - 4, TotalWidth(grid));
            }, "a", "b");
        }

        [Fact]
        public void ClickShiftClickCtrlClickAndCtrlASelectRows()
        {
            WithGrid((grid, view) =>
            {
                int changes = 0;
                grid.SelectedRowsChanged += () => changes++;
                Click(grid, 1, 0);
                Assert.Equal(new[] { 1 }, Selected(grid));
                // Starting from row 1, a shift-click on row 3 selects the range 1..3. Ctrl on row
                // 2 then removes only that row, and Ctrl+A selects all five.
                Click(grid, 3, 0, "shift");
                Assert.Equal(new[] { 1, 2, 3 }, Selected(grid));
                Click(grid, 2, 0, "ctrl");
                Assert.Equal(new[] { 1, 3 }, Selected(grid));
                Assert.True(grid.IsSelected(1) && !grid.IsSelected(2) && grid.IsSelected(3));
                Xdotool("keydown ctrl sleep 0.2 key a sleep 0.2 keyup ctrl");
                Assert.Equal(new[] { 0, 1, 2, 3, 4 }, Selected(grid));
                Assert.True(changes > 0);
            }, "a", "b", "c", "d", "e");
        }

        [Fact]
        public void HeaderClickSortsAgainDescendingAndKeepsTheSelection()
        {
            WithGrid((grid, view) =>
            {
                // Sorted by Title, the rows b,a,c show as a,b,c, so row 0 is "a". After the
                // descending click they show c,b,a, and the selection follows "a" to index 2.
                Click(grid, 0, 0);
                Assert.Equal("a", view[0]["Title"]);
                Click(grid, -1, 0);
                Assert.Equal("[Title] DESC, [Username]", view.Sort);
                Assert.Equal(new[] { 2 }, Selected(grid));
                Assert.True(grid.IsSelected(2));
                Click(grid, -1, 0);
                Assert.Equal("[Title], [Username]", view.Sort);
                // Clicking Username puts its column first in the sort; "user a" sorts first, so
                // the selected row is again index 0.
                Click(grid, -1, 1);
                Assert.Equal("[Username], [Title]", view.Sort);
                Assert.Equal("a", view[Selected(grid).Single()]["Title"]);
            }, "b", "a", "c");
        }

        [Fact]
        public void ScrollToRowBringsTheRowIntoViewWithoutScrollingPastTheEnd()
        {
            // Three rows fit in the grid, so bringing row 2 into view leaves the first visible row
            // at 0.
            WithGrid((grid, view) => { grid.ScrollToRow(2); Pump(100); Assert.Equal(0, FirstVisibleRow(grid)); }, "a", "b", "c");
            WithGrid((grid, view) =>
            {
                grid.ScrollToRow(39);
                Pump(100);
                Assert.InRange(39, FirstVisibleRow(grid), FirstVisibleRow(grid) + grid.VisibleRowCount - 1);
                Assert.True(FirstVisibleRow(grid) > 0);
            }, Enumerable.Range(0, 40).Select(i => "t" + i.ToString("00")).ToArray());
        }

        [Fact]
        public void ARightClickKeepsTheSelectedRowsHighlighted()
        {
            WithGrid((grid, view) =>
            {
                Click(grid, 1, 0);
                // Right-clicks row 1; Escape closes any menu that opened before the selection is
                // checked.
                Click(grid, 1, 0, null, 3);
                Xdotool("key Escape");
                Assert.Equal(new[] { 1 }, Selected(grid));
                Assert.True(grid.IsSelected(1));
            }, "a", "b");
        }
    }
}
