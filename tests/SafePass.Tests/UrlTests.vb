''' <summary>
''' Checks that the open-URL action, reached through the grid's fifth context menu item or a
''' double-click on the URL cell, starts outside programs for rdp and http links and opens a
''' password file link in the same window. Programs in stubs/bin are put first on PATH and write
''' each call, with its arguments in brackets, to the file named by SAFEPASS_STUB_LOG, which the
''' first test reads back.
''' </summary>
Public Class UrlTests
    <Fact>
    Sub OpenUrlRunsRemoteDesktopAndTheBrowserStandIns()
        UI.Run(Sub()
                   Dim log = Path.GetTempFileName()
                   ' Five levels up from the test assembly folder is the repository root, where
                   ' stubs/bin lives.
                   Dim repo = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(UI).Assembly.Location), "..", "..", "..", "..", ".."))
                   Environment.SetEnvironmentVariable("SAFEPASS_STUB_LOG", log)
                   Environment.SetEnvironmentVariable("PATH", Path.Combine(repo, "stubs", "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
                   Dim m = StartMain()
                   ' The quote and the backslash in the password must reach cmdkey.exe unchanged.
                   AddEntry(m, "Server", "alice", "p""w \d", "rdp://server1:3389")
                   m.dgPassword.ContextMenu.MenuItems(4).PerformClick()
                   AddEntry(m, "Web", "bob", "pw", "http://www.example.org/a b")
                   m.dgPassword.ContextMenu.MenuItems(4).PerformClick()
                   RegistryData.SetValue("Use Default Browser", 0)
                   ' With the default browser turned off, the same http entry goes to iexplore.exe
                   ' instead of xdg-open.
                   m.dgPassword.ContextMenu.MenuItems(4).PerformClick()
                   ' A double-click on the URL cell of the first row opens it too.
                   DoubleClickCell(m, 0, 3)
                   ' Six lines are expected: cmdkey and mstsc for each of the two rdp opens, plus
                   ' one for each browser open.
                   WaitFor(Function() File.ReadAllLines(log).Length = 6)
                   Dim lines = File.ReadAllLines(log)
                   Assert.Equal(2, lines.Count(Function(l) l = "cmdkey.exe [/generic:TERMSRV/server1] [/user:alice] [/pass:p""w \d]"))
                   Assert.Equal(2, lines.Count(Function(l) l = "mstsc.exe [/v] [server1]"))
                   Assert.Contains("xdg-open [http://www.example.org/a b]", lines)
                   Assert.Contains("iexplore.exe [http://www.example.org/a b]", lines)
               End Sub)
    End Sub

    <Fact>
    Sub OpenUrlOfASapFileOpensItWithTheEntrysPassword()
        UI.Run(Sub()
                   Dim inner = NewFile()
                   Dim m = StartMain()
                   AddEntry(m, "Inner", "bob", "pw")
                   SaveAs(m, inner, "inner-pw")
                   MenuButton(m, "File", "New").PerformClick()
                   AddEntry(m, "Link", "", "inner-pw", inner)
                   AnswerMessage("No")
                   m.dgPassword.ContextMenu.MenuItems(4).PerformClick()
                   ' Only the inner file's entry is shown, so the entry's password opened that
                   ' file.
                   Assert.Equal({"Inner"}, Rows(m).Cast(Of DataRowView).Select(Function(r) CStr(r("Title"))))
                   Assert.Equal(inner, m.dgPassword.CaptionText)
               End Sub)
    End Sub
End Class
