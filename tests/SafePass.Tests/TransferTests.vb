Imports Reflector.UserInterface

''' <summary>Import, Export, Change password, Refresh and Exit.</summary>
Public Class TransferTests
    <Fact>
    Sub ImportCountsImportedAndRefusedLines()
        UI.Run(Sub()
                   Dim file = Path.GetTempFileName()
                   ' The file has four filled lines and one blank line. Mail is imported, and so
                   ' is Bank with only two fields. The line with an empty title and the repeated
                   ' Mail line are refused. The blank line counts as neither imported nor refused.
                   IO.File.WriteAllText(file, "Mail" & vbTab & "alice" & vbTab & "pw" & vbTab & "http://mail" & vbCrLf &
                                              vbTab & "no title" & vbCrLf & vbCrLf &
                                              "Mail" & vbTab & "alice" & vbTab & "pw" & vbTab & "http://mail" & vbCrLf &
                                              "Bank" & vbTab & "bob" & vbCrLf)
                   Dim m = StartMain()
                   ' AnswerFile types the path into the topmost combo box of the file dialog and
                   ' clicks Open.
                   AnswerFile(file)
                   MenuButton(m, "File", "Import", "Import from file").PerformClick()
                   Assert.Equal("2 rows imported (2 rows could not be imported.)", m.sbp1.Text)
                   Assert.Equal({"Bank", "Mail"}, Titles(m))
                   ' Bank sorts first. Its missing password is imported as an empty string.
                   Assert.Equal("", Rows(m)(0)("Password"))
                   Clipboard.SetText("Shop" & vbTab & "carol" & vbTab & "pw")
                   MenuButton(m, "File", "Import", "Import from clipboard").PerformClick()
                   ' With a count of one, the status text uses the singular "row" and no refused
                   ' part.
                   Assert.Equal("1 row imported", m.sbp1.Text)
                   Assert.Equal("Rows: 3", m.sbp2.Text)
               End Sub)
    End Sub

    <Fact>
    Sub ExportWritesEveryEntryTabSeparatedByTitle()
        UI.Run(Sub()
                   ' The export is written as a .txt file.
                   Dim file = Path.ChangeExtension(NewFile(), ".txt")
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret", "http://mail")
                   AddEntry(m, "Bank", "bob", "pw")
                   ' The filter shows only Mail, yet the export still contains both entries.
                   m.tbSearch.Text = "Mail"
                   AnswerFile(file)
                   MenuButton(m, "File", "Export").PerformClick()
                   ' Lines come sorted by title. Bank's empty URL still leaves a trailing tab, so
                   ' every line has four fields.
                   Assert.Equal({"Bank" & vbTab & "bob" & vbTab & "pw" & vbTab, "Mail" & vbTab & "alice" & vbTab & "s3cret" & vbTab & "http://mail"}, IO.File.ReadAllLines(file))
                   Assert.Equal("2 rows exported", m.sbp1.Text)
               End Sub)
    End Sub

    <Fact>
    Sub ChangePasswordNeedsAFileAndSaveUsesTheNewPassword()
        UI.Run(Sub()
                   Dim file = NewFile()
                   Dim m = StartMain()
                   ' The Tools entry is found as a ToolStripMenuItem in the menu bar's first
                   ' control. Its drop-down is opened and closed before each check of Change
                   ' password.
                   Dim tools = CType(Manager(m).CommandBars(0).Controls(0), ToolStrip).Items.Cast(Of ToolStripMenuItem)().Single(Function(i) i.Text = "&Tools")
                   Dim change = MenuButton(m, "Tools", "Change password")
                   tools.ShowDropDown()
                   tools.HideDropDown()
                   ' With no file open, Change password is disabled.
                   Assert.False(change.IsEnabled)
                   AddEntry(m, "Mail", "alice", "s3cret")
                   SaveAs(m, file, "old")
                   tools.ShowDropDown()
                   tools.HideDropDown()
                   Assert.True(change.IsEnabled)
                   ' The Change password dialog is answered with the new password.
                   AnswerPassword("new")
                   change.PerformClick()
                   ' Save writes the file with the new password. New then clears the grid without
                   ' asking, because the data was just saved.
                   MenuButton(m, "File", "Save").PerformClick()
                   MenuButton(m, "File", "New").PerformClick()
                   Dim texts As New List(Of String)
                   AnswerMessage("Cancel", texts)
                   ' The old password is refused with one message, which is answered with Cancel.
                   OpenFile(m, file, "old")
                   Assert.Single(texts)
                   OpenFile(m, file, "new")
                   Assert.Equal({"Mail"}, Titles(m))
               End Sub)
    End Sub

    <Fact>
    Sub RefreshBlinksWhenTheFileChangesOnDiskAndReloadsIt()
        UI.Run(Sub()
                   Dim file = NewFile(), other = NewFile()
                   Dim m = StartMain()
                   AddEntry(m, "Other", "x", "y")
                   SaveAs(m, other, "pw")
                   MenuButton(m, "File", "New").PerformClick()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   SaveAs(m, file, "pw")
                   Dim refresh = Manager(m).CommandBars(1).Items.OfType(Of CommandBarButton).Single(Function(b) b.Text = "Refresh")
                   Dim icon = refresh.Image
                   ' Another file's content is copied over this file, and its write time is set a
                   ' minute ahead so the change on disk is noticed.
                   IO.File.Copy(other, file, True)
                   IO.File.SetLastWriteTime(file, Date.Now.AddMinutes(1))
                   ' The Refresh icon is swapped and then restored, which is the blink.
                   WaitFor(Function() refresh.Image IsNot icon)
                   WaitFor(Function() refresh.Image Is icon)
                   Dim msg = Message.Create(m.Handle, &H100, New IntPtr(Keys.F5), IntPtr.Zero)
                   ' F5 reloads the file from disk, so the grid now shows the other file's entry.
                   m.PreProcessMessage(msg)
                   Assert.Equal({"Other"}, Titles(m))
                   Threading.Thread.Sleep(1000)
                   Application.DoEvents()
                   ' After a second the icon is still the original, so the blinking stopped with
                   ' the reload.
                   Assert.Same(icon, refresh.Image)
               End Sub)
    End Sub

    <Fact>
    Sub ExitAsksToSaveChangesAndRemembersTheFilterBoxes()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   m.cbUsername.Checked = True
                   ' The filter boxes changed here must be remembered after Exit.
                   m.cbTitle.Checked = False
                   Dim texts As New List(Of String)
                   AnswerMessage("Cancel", texts)
                   MenuButton(m, "File", "Exit").PerformClick()
                   Assert.Equal({"The data has changed. Do you want to save the changes?"}, texts)
                   ' Cancel on the save question keeps the window open.
                   Assert.True(m.Visible)
                   ' Yes, then cancelling the save, keeps SafePass open with its data.
                   AnswerMessage("Yes")
                   ' This answers the save file dialog, found by its class name DialogForm, with
                   ' Cancel.
                   Answer(Of Form)(Sub(f) Click(f, "Cancel"), Function(f) f.GetType().Name = "DialogForm")
                   MenuButton(m, "File", "Exit").PerformClick()
                   Assert.True(m.Visible)
                   Assert.Equal({"Mail"}, Titles(m))
                   AnswerMessage("No")
                   MenuButton(m, "File", "Exit").PerformClick()
                   ' No exits without saving.
                   Assert.False(m.Visible)
                   ' The registry is cleared only when each test starts, so a new FormMain reads
                   ' the boxes saved at this exit.
                   m = StartMain()
                   Assert.True(m.cbUsername.Checked)
                   Assert.False(m.cbTitle.Checked)
               End Sub)
    End Sub
End Class
