Imports Reflector.UserInterface

Public Class OptionsTests
    ''' <summary>
    ''' Sets up the Options answer and then opens the dialog from the Tools menu. Only the chosen
    ''' button decides whether the changes are kept.
    ''' </summary>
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
                                    ' Prompt for password can be changed only while minimise to
                                    ' system tray is ticked.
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
                   ' All seven boxes are read in a fixed order and the dialog is left by Cancel.
                   ' The expected string holds the OK'd values, Recent file list still ticked and
                   ' Hide password unticked.
                   SetOption(m, Sub(f) shown = String.Join(",", {f.cbMinimizeToSysTray, f.cbPromptForPassword, f.cbOpenLast, f.cbDefaultBrowser, f.cbCheckUpdate, f.cbRecentFileList, f.cbHidePassword}.Select(Function(c) c.Checked)), "Cancel")
                   Assert.Equal("True,True,True,False,True,True,False", shown)
                   Dim recent = CType(MenuItem(m, "File", "Recent Files"), CommandBarMenu)
                   ' The file just saved is the one recent entry.
                   Assert.Equal(1, recent.Items.Count)
                   SetOption(m, Sub(f)
                                    f.tvOptions.SelectedNode = f.tvOptions.Nodes(0).Nodes(1)
                                    ' The second page under the first node holds the Clear button.
                                    f.btRecentFileListClear.PerformClick()
                                End Sub, "Cancel")
                   ' The recent list is emptied even though the dialog closed with Cancel.
                   Assert.Equal(0, recent.Items.Count)
               End Sub)
    End Sub

    <Fact>
    Sub HidePasswordsTakesEffectAtOnceAndCopyStillGivesThePassword()
        UI.Run(Sub()
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   SetOption(m, Sub(f) f.cbHidePassword.Checked = True)
                   ' The six-character password shows as a fixed string of eight bullets, so its
                   ' length is not revealed.
                   Assert.Equal("• • • • • • • •", m.dgPassword(0, 2))
                   ' Menu item 2 copies the real password, even while it is hidden in the grid.
                   m.dgPassword.ContextMenu.MenuItems(2).PerformClick()
                   Assert.Equal("s3cret", Clipboard.GetText())
                   Assert.Equal("Password copied to clipboard", m.sbp1.Text)
                   SetOption(m, Sub(f) f.cbHidePassword.Checked = False)
                   Assert.Equal("s3cret", m.dgPassword(0, 2))
               End Sub)
    End Sub

    <Fact>
    Sub TheTrayIconRestoresTheWindowForTheFilesPasswordAndItsMenuClosesSafePass()
        UI.Run(Sub()
                   ' These settings are in place before FormMain starts, so it starts with the
                   ' tray, the password prompt and the hotkey active.
                   RegistryData.SetValue("Minimize to System Tray", 1)
                   RegistryData.SetValue("Prompt For Password", 1)
                   RegistryData.SetValue("Enable Global Hotkey", 1)
                   RegistryData.SetValue("HotKey1 Modifier", CStr(Keys.Control Or Keys.Shift))
                   RegistryData.SetValue("HotKey1 KeyCode", CStr(Keys.K))
                   Dim m = StartMain()
                   AddEntry(m, "Mail", "alice", "s3cret")
                   SaveAs(m, NewFile(), "pw")
                   m.WindowState = FormWindowState.Minimized
                   ' With the tray option set, minimising removes the window from the taskbar.
                   WaitFor(Function() Not m.ShowInTaskbar)
                   ' The grid shows on the screen again, over its group box.
                   Dim gridShown = Function()
                                       Using b As New Drawing.Bitmap(1, 1), g = Drawing.Graphics.FromImage(b)
                                           ' One pixel is sampled at the middle of the grid, 10
                                           ' pixels above its bottom edge, where the single row
                                           ' leaves bare background. Matching the grid's
                                           ' BackgroundColor means the grid, not its group box, is
                                           ' on screen.
                                           g.CopyFromScreen(m.dgPassword.PointToScreen(New Drawing.Point(m.dgPassword.Width \ 2, m.dgPassword.Height - 10)), Drawing.Point.Empty, New Drawing.Size(1, 1))
                                           Return b.GetPixel(0, 0).ToArgb() = m.dgPassword.BackgroundColor.ToArgb()
                                       End Using
                                   End Function
                   ' A double-click on the icon, which trayer holds at the screen's bottom right corner,
                   ' in round trip after round trip: the icon can be clicked each time.
                   Dim texts As New List(Of String)
                   Dim screen = Windows.Forms.Screen.PrimaryScreen.Bounds
                   For i = 1 To 10
                       ' Restoring asks for the file's password, so an answer is set up before
                       ' each double-click. Only the first round gives a wrong password and then
                       ' retries.
                       If i = 1 Then AnswerWrongPasswordThenRetry("pw", texts) Else AnswerPassword("pw")
                       ' The point 13 pixels in from the screen's bottom-right corner is where
                       ' trayer holds the icon. Two clicks 80 ms apart make a double-click.
                       Xdotool(String.Format("mousemove {0} {1} click --repeat 2 --delay 80 1", screen.Right - 13, screen.Bottom - 13))
                       WaitFor(Function() m.ShowInTaskbar AndAlso m.WindowState = FormWindowState.Normal)
                       WaitFor(gridShown)
                       m.WindowState = FormWindowState.Minimized
                       WaitFor(Function() Not m.ShowInTaskbar)
                   Next
                   ' The wrong password produced exactly one message, in the first round.
                   Assert.Equal({"Wrong password"}, texts)
                   ' The hotkey restores it from the tray too.
                   AnswerPassword("pw")
                   Xdotool("key ctrl+shift+k")
                   WaitFor(Function() m.ShowInTaskbar AndAlso m.WindowState = FormWindowState.Normal)
                   WaitFor(gridShown)
                   m.WindowState = FormWindowState.Minimized
                   WaitFor(Function() Not m.ShowInTaskbar)
                   ' miClose may dispose the form or only hide it, and either is accepted.
                   m.miClose.PerformClick()
                   Assert.True(m.IsDisposed OrElse Not m.Visible)
               End Sub)
    End Sub
End Class
