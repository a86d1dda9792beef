Public Class HotKeyTests
    Private Shared Sub Press(keys As String)
        Process.Start("xdotool", "key " & keys).WaitForExit()
    End Sub

    <Fact>
    Sub GlobalHotkeyFromTheSettingsMinimisesAndRestoresTheWindow()
        UI.Run(Sub()
                   RegistryData.SetValue("Enable Global Hotkey", 1)
                   RegistryData.SetValue("HotKey1 Modifier", CStr(Keys.Control Or Keys.Shift))
                   RegistryData.SetValue("HotKey1 KeyCode", CStr(Keys.K))
                   Dim m = StartMain()
                   Press("ctrl+shift+k")
                   WaitFor(Function() m.WindowState = FormWindowState.Minimized)
                   Press("ctrl+shift+k")
                   WaitFor(Function() m.WindowState = FormWindowState.Normal)
               End Sub)
    End Sub

    <Fact>
    Sub OptionsClosesWithoutAHotkeyAndRegistersTheEnabledOne()
        UI.Run(Sub()
                   Dim m = StartMain()
                   Answer(Of FormOptions)(Sub(f) f.btCancel.PerformClick())
                   MenuButton(m, "Tools", "Options").PerformClick()
                   RegistryData.SetValue("HotKey1 Modifier", CStr(Keys.Control Or Keys.Alt))
                   RegistryData.SetValue("HotKey1 KeyCode", CStr(Keys.J))
                   Answer(Of FormOptions)(Sub(f)
                                              Assert.Equal("CTRL + ALT + J", f.tbHotKey1.Text)
                                              f.cbEnableHotkey.Checked = True
                                              f.btOK.PerformClick()
                                          End Sub)
                   MenuButton(m, "Tools", "Options").PerformClick()
                   Assert.Equal(Keys.J, CType(m.hKeyRestore.iKey, Keys))
                   Press("ctrl+alt+j")
                   WaitFor(Function() m.WindowState = FormWindowState.Minimized)
               End Sub)
    End Sub
End Class
