''' <summary>
''' Checks the global hotkey that minimises and restores the main window. The hotkey is set either
''' through registry values before FormMain starts or through the Options dialog. Keys are pressed
''' at system level with xdotool, and WaitFor pumps messages until the window state changes.
''' SetHotKey returns what the hotkey box showed when it opened, which lets a test read the stored
''' hotkey back.
''' </summary>
Public Class HotKeyTests
    Private Shared Sub Press(keys As String)
        ' This only waits for xdotool to exit and does not pump messages. The hotkey's effect is
        ' seen later through WaitFor.
        Process.Start("xdotool", "key " & keys).WaitForExit()
    End Sub

    <Fact>
    Sub GlobalHotkeyFromTheSettingsMinimisesAndRestoresTheWindow()
        UI.Run(Sub()
                   RegistryData.SetValue("Enable Global Hotkey", 1)
                   ' The modifier and key code are stored as the string form of Keys values.
                   ' Control Or Shift combines the two flag bits into one number.
                   RegistryData.SetValue("HotKey1 Modifier", CStr(Keys.Control Or Keys.Shift))
                   RegistryData.SetValue("HotKey1 KeyCode", CStr(Keys.K))
                   Dim m = StartMain()
                   Press("ctrl+shift+k")
                   WaitFor(Function() m.WindowState = FormWindowState.Minimized)
                   Press("ctrl+shift+k")
                   WaitFor(Function() m.WindowState = FormWindowState.Normal)
               End Sub)
    End Sub

    ''' <summary>
    ''' Opens Options, presses these keys in the hotkey box and closes with this button. The result is
    ''' the hotkey the box showed as it opened.
    ''' </summary>
    Private Shared Function SetHotKey(m As FormMain, keys As String, button As String) As String
        Dim shown As String = Nothing
        Answer(Of FormOptions)(Sub(f)
                                   ' The box is read before any keys are typed, so it holds the
                                   ' hotkey that the dialog opened with.
                                   shown = f.tbHotKey1.Text
                                   f.tvOptions.SelectedNode = f.tvOptions.Nodes(0).Nodes(0)
                                   f.cbEnableHotkey.Checked = True
                                   f.tbHotKey1.Focus()
                                   Xdotool(keys)
                                   ' The button is found by its text anywhere on the form, so "OK"
                                   ' or "Cancel" ends the dialog.
                                   Click(f, button)
                               End Sub)
        MenuButton(m, "Tools", "Options").PerformClick()
        Return shown
    End Function

    <Fact>
    Sub AHotkeySetInOptionsWorksAtOnceAndCancelKeepsIt()
        UI.Run(Sub()
                   Dim m = StartMain()
                   Answer(Of FormOptions)(Sub(f) f.btCancel.PerformClick())
                   MenuButton(m, "Tools", "Options").PerformClick()
                   SetHotKey(m, "keydown ctrl keydown alt sleep 0.2 key j sleep 0.2 keyup alt keyup ctrl", "OK")
                   ' OK writes the new key code at once, before the dialog's effect is tried.
                   Assert.Equal(CStr(Keys.J), RegistryData.GetValue("HotKey1 KeyCode"))
                   Press("ctrl+alt+j")
                   WaitFor(Function() m.WindowState = FormWindowState.Minimized)
                   Press("ctrl+alt+j")
                   WaitFor(Function() m.WindowState = FormWindowState.Normal)
                   ' Reopening the dialog shows the saved Ctrl+Alt+J. The Ctrl+Shift+K typed this
                   ' time is then discarded by Cancel.
                   Assert.Equal("CTRL + ALT + J", SetHotKey(m, "keydown ctrl keydown shift sleep 0.2 key k sleep 0.2 keyup shift keyup ctrl", "Cancel"))
                   ' The old hotkey still works after Cancel.
                   Press("ctrl+alt+j")
                   WaitFor(Function() m.WindowState = FormWindowState.Minimized)
               End Sub)
    End Sub
End Class
