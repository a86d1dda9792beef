''' <summary>The version check against the stand-in version server on 127.0.0.1.</summary>
Public Class VersionTests
    ''' <summary>Starts the server with this latest version and points SafePass at it.</summary>
    Private Shared Function Serve(version As String) As Process
        Dim p = Process.Start(New ProcessStartInfo("python3", "version_server.py " & version) With {
            .UseShellExecute = False, .RedirectStandardOutput = True,
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        RegistryData.SetValue("Version URL", "http://127.0.0.1:" & p.StandardOutput.ReadLine() & "/safepass/version.php")
        Return p
    End Function

    <Fact>
    Sub StartupCheckOpensNewVersionOnlyForANewerOne()
        UI.Run(Sub()
                   RegistryData.SetValue("Check Version", 1)
                   Using server = Serve("999.1.2")
                       Dim text As String = Nothing
                       Dim shown = Answer(Of FormNewVersion)(Sub(f)
                                                                 text = f.tbNewVersion.Text
                                                                 f.btOK.PerformClick()
                                                             End Sub)
                       StartMain()
                       WaitFor(shown)
                       Assert.Equal("SafePass 999.1.2 is now available. Download it here:", text)
                       server.Kill()
                   End Using
                   Using server = Serve("0.0.1")
                       Dim shown = Answer(Of FormNewVersion)(Sub(f) f.btOK.PerformClick())
                       Dim m = StartMain()
                       Dim sw = Stopwatch.StartNew()
                       WaitFor(Function() sw.ElapsedMilliseconds > 3000)
                       Assert.False(shown())
                       server.Kill()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Sub AboutShowsTheServedVersionOrQueryFailed()
        UI.Run(Sub()
                   Dim m = StartMain()
                   For Each stopped In {False, True}
                       Dim server = Serve("3.4.5")
                       If stopped Then server.Kill() : server.WaitForExit()
                       Dim latest As String = Nothing
                       Answer(Of FormAbout)(Sub(f)
                                                WaitFor(Function() f.lblLatestVersion.Text <> "Receiving..." AndAlso f.lblLatestVersion.Text <> "")
                                                latest = f.lblLatestVersion.Text
                                                f.btOK.PerformClick()
                                            End Sub)
                       MenuButton(m, "Help", "About").PerformClick()
                       Assert.Equal(If(stopped, "Query failed", "3.4.5"), latest)
                       If Not stopped Then server.Kill()
                   Next
               End Sub)
    End Sub
End Class
