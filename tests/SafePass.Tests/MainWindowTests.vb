Imports Reflector.UserInterface

Public Class MainWindowTests
    <Fact>
    Sub StartShowsMenuToolbarGridAndStatus()
        UI.Run(Sub()
                   Dim m = StartMain()
                   Dim bars = Manager(m).CommandBars
                   Assert.Equal({"&File", "&Tools", "&Help"}, bars(0).Items.Cast(Of CommandBarItem).Select(Function(i) i.Text))
                   Assert.Equal({"&New...", "&Open...", "&Save", "&Options", "Refresh"}, bars(1).Items.OfType(Of CommandBarButton).Select(Function(i) i.Text))
                   Assert.True(Manager(m).Visible AndAlso m.dgPassword.Visible AndAlso m.tbSearch.Visible)
                   Assert.Equal({"Title", "Username", "Password", "URL"}, m.dgPassword.TableStyles(0).GridColumnStyles.Cast(Of DataGridColumnStyle).Select(Function(c) c.HeaderText))
                   Assert.Equal("Rows: 0", m.sbp2.Text)
                   ' The program's name and version cut before its last part (the test host's here)
                   Assert.StartsWith(Application.ProductName & " " & Application.ProductVersion.Substring(0, Application.ProductVersion.LastIndexOf(".")), m.Text)
               End Sub)
    End Sub

    <Fact>
    Sub MenuEntriesAndShortcutsRunTheirHandlersUnlessDisabled()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   Assert.Equal(1, m.dgPassword.alSelected.Count)
                   ' F5 is Refresh in the toolbar: it reloads and clears the selection.
                   Dim msg = Message.Create(m.dgPassword.Handle, &H100, New IntPtr(Keys.F5), IntPtr.Zero)
                   Assert.True(m.PreProcessMessage(msg))
                   Assert.Equal(0, m.dgPassword.alSelected.Count)
                   ' With nothing selected the grid's Edit entry is disabled and opens nothing.
                   Dim editor = Answer(Of FormAddEdit)(Sub(f) f.btCancel.PerformClick())
                   m.dgPassword.ContextMenu.MenuItems(0).PerformClick()
                   Application.DoEvents()
                   Assert.False(m.dgPassword.ContextMenu.MenuItems(0).Enabled)
                   ' File > New asks to save the changed data; Cancel keeps it.
                   AnswerMessage("Cancel")
                   MenuButton(m, "File", "New").PerformClick()
                   Assert.Equal(1, Rows(m).Count)
                   ' Yes with the save cancelled keeps it too.
                   AnswerMessage("Yes")
                   Answer(Of Form)(Sub(f) Click(f, "Cancel"), Function(f) f.GetType().Name = "DialogForm")
                   MenuButton(m, "File", "New").PerformClick()
                   Assert.Equal(1, Rows(m).Count)
                   AnswerMessage("No")
                   MenuButton(m, "File", "New").PerformClick()
                   Assert.Equal(0, Rows(m).Count)
                   Assert.False(editor())
               End Sub)
    End Sub
End Class
