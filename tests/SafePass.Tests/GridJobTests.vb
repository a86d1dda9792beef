''' <summary>Delete, copy to the clipboard and the filter, on the grid of FormMain.</summary>
Public Class GridJobTests
    <Fact>
    Sub DeleteAsksFirstAndRemovesEverySelectedRow()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   AddEntry(m, "Bank", "bob", "pw")
                   AddEntry(m, "Shop", "carol", "pw")
                   m.dgPassword.Focus()
                   ' Xdotool sends real key events and keeps pumping messages while it waits, so
                   ' the grid itself handles Ctrl+A.
                   Xdotool("keydown ctrl sleep 0.2 key a sleep 0.2 keyup ctrl")
                   Assert.Equal(3, m.dgPassword.alSelected.Count)
                   ' Ctrl-click leaves Mail out.
                   Dim cell = m.dgPassword.PointToScreen(m.dgPassword.GetCellBounds(1, 0).Location)
                   Xdotool(String.Format("keydown ctrl sleep 0.2 mousemove {0} {1} click 1 sleep 0.2 keyup ctrl", cell.X + 5, cell.Y + 5))
                   Assert.Equal(2, m.dgPassword.alSelected.Count)
                   ' Edit needs exactly one selected row, while Delete accepts several.
                   Assert.False(m.btEdit.Enabled)
                   Assert.True(m.btDelete.Enabled)
                   AnswerMessage("No")
                   ' Menu item 5 is Delete. Answering No leaves all three rows.
                   m.dgPassword.ContextMenu.MenuItems(5).PerformClick()
                   Assert.Equal(3, Rows(m).Count)
                   AnswerMessage("Yes")
                   Dim button = m.btDelete.PointToScreen(New Drawing.Point(10, 10))
                   ' A real click 10 pixels inside the Delete button, with the Yes answer already
                   ' set up.
                   Xdotool(String.Format("mousemove {0} {1} click 1", button.X, button.Y))
                   Assert.Equal({"Mail"}, Titles(m))
                   Assert.Equal("Rows: 1", m.sbp2.Text)
                   ' The grid takes keys again.
                   Xdotool("keydown ctrl sleep 0.2 key a sleep 0.2 keyup ctrl")
                   ' Ctrl+A selecting the one remaining row shows that focus came back to the grid
                   ' after the delete.
                   Assert.Equal(1, m.dgPassword.alSelected.Count)
               End Sub)
    End Sub

    <Fact>
    Sub CopyPutsTheValueOnTheClipboardAndSaysSo()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret", "http://mail.example")
                   ' Menu item 3 copies the URL of the selected row.
                   m.dgPassword.ContextMenu.MenuItems(3).PerformClick()
                   Assert.Equal("http://mail.example", Clipboard.GetText())
                   Assert.Equal("URL copied to clipboard", m.sbp1.Text)
                   ' Column 1 is Username and column 2 is Password. In each case the status text
                   ' names which field was copied.
                   DoubleClickCell(m, 0, 1)
                   Assert.Equal("alice", Clipboard.GetText())
                   Assert.Equal("Username copied to clipboard", m.sbp1.Text)
                   DoubleClickCell(m, 0, 2)
                   Assert.Equal("s3cret", Clipboard.GetText())
                   Assert.Equal("Password copied to clipboard", m.sbp1.Text)
               End Sub)
    End Sub

    <Fact>
    Sub FilterMatchesEachWordInATickedColumnLiterally()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   AddEntry(m, "Bank", "bob", "pw")
                   AddEntry(m, "[x]*%'", "carol", "pw")
                   ' Only Title is ticked: both Mail and Bank contain "a", and the odd title does
                   ' not.
                   m.tbSearch.Text = "a"
                   Assert.Equal({"Bank", "Mail"}, Titles(m))
                   m.cbUsername.Checked = True
                   ' Each word must match in the same row: "ba" matches Bank's title and "bob"
                   ' matches its username. With "ma bob", Mail's title fits the first word but no
                   ' row fits both, so nothing is shown.
                   m.tbSearch.Text = "ba bob"
                   Assert.Equal({"Bank"}, Titles(m))
                   m.tbSearch.Text = "ma bob"
                   Assert.Empty(Titles(m))
                   ' The brackets, asterisk, percent sign and quote are matched as plain
                   ' characters.
                   m.tbSearch.Text = "]*%'"
                   Assert.Equal({"[x]*%'"}, Titles(m))
                   m.cbTitle.Checked = False
                   m.cbUsername.Checked = False
                   ' With no column ticked, the filter lets every row through.
                   Assert.Equal(3, Titles(m).Length)
                   m.cbTitle.Checked = True
                   m.btClear.PerformClick()
                   Assert.Equal("", m.tbSearch.Text)
                   Assert.Equal(3, Titles(m).Length)
               End Sub)
    End Sub
End Class
