''' <summary>
''' Drives FormMain's Add and Edit commands through the FormAddEdit dialog and reads the results
''' back from the grid's DataView. Each dialog answer is set up with Answer before the click that
''' opens the dialog. While the modal dialog is open, the answer's timer fills it in and closes it.
''' The Func that Answer returns reports afterwards whether that dialog was ever seen.
''' </summary>
Public Class EntryTests
    <Fact>
    Sub AddPutsTheEntryInTheGridSelectedAndRefusesADuplicate()
        UI.Run(Sub()
                   Dim m = StartMain()
                   ' AddEntry sets up the dialog's answer and then clicks Add, so each call adds
                   ' one row without any other step.
                   AddEntry(m, "Mail", "alice", "s3cret", "http://mail.example")
                   AddEntry(m, "Bank", "bob", "pw")
                   Assert.Equal(2, Rows(m).Count)
                   ' alSelected holds indexes into the view, and the view lists Bank before Mail,
                   ' so this checks that the newly added row, not simply the last one, is
                   ' selected.
                   Assert.Equal("Bank", Rows(m)(CInt(m.dgPassword.alSelected(0)))("Title"))
                   Dim texts As New List(Of String)
                   ' This answer matches only a MessageBoxForm, so it cannot catch the FormAddEdit
                   ' that AddEntry answers. Its text is collected for the comparison below.
                   AnswerMessage("OK", texts)
                   AddEntry(m, "Mail", "alice", "s3cret", "http://mail.example")
                   ' The whole list is compared, so exactly one message box appeared.
                   Assert.Equal({"Row could not be added. Possible duplicate?"}, texts)
                   Assert.Equal(2, Rows(m).Count)
               End Sub)
    End Sub

    <Fact>
    Sub EditShowsTheSelectedEntryAndSavesOnlyOnOK()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Bank", "bob", "pw")
                   ' Edit takes the highlighted entry, here the one just added.
                   AddEntry(m, "Mail", "alice", "s3cret", "http://mail.example")
                   Dim shown As String = Nothing
                   ' The dialog's caption and fields are recorded before anything is changed. Then
                   ' the edit is cancelled, so the typed password must not reach the row.
                   Answer(Of FormAddEdit)(Sub(f)
                                              shown = f.Text & ":" & f.tbTitle.Text & "," & f.tbUserName.Text & "," & f.tbPassword.Text & "," & f.tbUrl.Text
                                              f.tbPassword.Text = "changed"
                                              f.btCancel.PerformClick()
                                          End Sub)
                   m.btEdit.PerformClick()
                   Assert.Equal("Edit:Mail,alice,s3cret,http://mail.example", shown)
                   ' Index 1 is Mail, because Bank sorts first in the view.
                   Assert.Equal("s3cret", Rows(m)(1)("Password"))
                   ' F2 in the grid's context menu
                   Dim ok = Answer(Of FormAddEdit)(Sub(f)
                                              f.tbPassword.Text = "changed"
                                              f.btOK.PerformClick()
                                          End Sub)
                   m.dgPassword.ContextMenu.MenuItems(0).PerformClick()
                   Assert.True(ok())
                   Assert.Equal("changed", Rows(m)(1)("Password"))
               End Sub)
    End Sub
End Class
