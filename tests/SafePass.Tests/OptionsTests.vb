Imports Reflector.UserInterface

Public Class OptionsTests
    Private Shared Sub SetOption(m As FormMain, change As Action(Of FormOptions), Optional button As String = "OK")
        Answer(Of FormOptions)(Sub(f)
                                   change(f)
                                   Click(f, button)
                               End Sub)
        MenuButton(m, "Tools", "Options").PerformClick()
    End Sub

    <Fact>
    Sub OptionsAreSavedOnOKOnlyAndClearListEmptiesRecentFiles()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   SaveAs(m, NewFile(), "pw")
                   SetOption(m, Sub(f)
                                    Assert.False(f.cbPromptForPassword.Enabled)
                                    f.cbMinimizeToSysTray.Checked = True
                                    Assert.True(f.cbPromptForPassword.Enabled)
                                    f.cbPromptForPassword.Checked = True
                                    f.cbOpenLast.Checked = True
                                    f.cbDefaultBrowser.Checked = False
                                    f.cbCheckUpdate.Checked = True
                                End Sub)
                   SetOption(m, Sub(f)
                                    f.cbOpenLast.Checked = False
                                    f.cbRecentFileList.Checked = False
                                End Sub, "Cancel")
                   Dim shown As String = Nothing
                   SetOption(m, Sub(f) shown = String.Join(",", {f.cbMinimizeToSysTray, f.cbPromptForPassword, f.cbOpenLast, f.cbDefaultBrowser, f.cbCheckUpdate, f.cbRecentFileList, f.cbHidePassword}.Select(Function(c) c.Checked)), "Cancel")
                   Assert.Equal("True,True,True,False,True,True,False", shown)
                   Dim recent = CType(MenuItem(m, "File", "Recent Files"), CommandBarMenu)
                   Assert.Equal(1, recent.Items.Count)
                   SetOption(m, Sub(f)
                                    f.tvOptions.SelectedNode = f.tvOptions.Nodes(0).Nodes(1)
                                    f.btRecentFileListClear.PerformClick()
                                End Sub, "Cancel")
                   Assert.Equal(0, recent.Items.Count)
               End Sub)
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

    <Fact>
    Sub MinimisingWithTheTrayOptionShowsTheTrayIconWhoseMenuClosesSafePass()
        UI.Run(Sub()
                   RegistryData.SetValue("Minimize to System Tray", 1)
                   Dim m = StartMain()
                   m.WindowState = FormWindowState.Minimized
                   WaitFor(Function() Not m.ShowInTaskbar)
                   m.miClose.PerformClick()
                   Assert.True(m.IsDisposed OrElse Not m.Visible)
               End Sub)
    End Sub
End Class
