Public Class OptionsTests
    Private Shared Sub SetOption(m As FormMain, change As Action(Of FormOptions), Optional button As String = "OK")
        Answer(Of FormOptions)(Sub(f)
                                   change(f)
                                   Click(f, button)
                               End Sub)
        MenuButton(m, "Tools", "Options").PerformClick()
    End Sub

    <Fact>
    Sub HidePasswordsTakesEffectAtOnceAndCopyStillGivesThePassword()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   SetOption(m, Sub(f) f.cbHidePassword.Checked = True)
                   Assert.Equal("• • • • • • • •", m.dgPassword(0, 2))
                   m.dgPassword.ContextMenu.MenuItems(2).PerformClick()
                   Assert.Equal("s3cret", Clipboard.GetText())
                   Assert.Equal("Password copied to clipboard", m.sbp1.Text)
                   SetOption(m, Sub(f) f.cbHidePassword.Checked = False)
                   Assert.Equal("s3cret", m.dgPassword(0, 2))
               End Sub)
    End Sub
End Class
