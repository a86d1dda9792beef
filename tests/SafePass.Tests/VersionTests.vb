''' <summary>The version check against the stand-in version server on 127.0.0.1.</summary>
Public Class VersionTests
    ''' <summary>Starts the server with this latest version and points SafePass at it.</summary>
    Private Shared Function Serve(version As String) As Process
        ' The script runs from the test output folder and prints its port as the first line of
        ' standard output.
        Dim p = Process.Start(New ProcessStartInfo("python3", "version_server.py " & version) With {
            .UseShellExecute = False, .RedirectStandardOutput = True,
            .WorkingDirectory = Path.GetDirectoryName(GetType(UI).Assembly.Location)})
        ' ReadLine blocks until the port is printed, and the registry URL then sends SafePass's
        ' check to this server.
        RegistryData.SetValue("Version URL", "http://127.0.0.1:" & p.StandardOutput.ReadLine() & "/safepass/version.php")
        Return p
    End Function

    ''' <summary>
    ''' Starts SafePass.exe as a user does, since the check compares with SafePass's own version, and
    ''' tells whether its New Version window opened within the time.
    ''' </summary>
    Private Shared Function NewVersionWindowOpens(version As String, seconds As Integer) As Boolean
        Dim bin = Path.GetDirectoryName(GetType(UI).Assembly.Location)
        ' Both processes are killed in Finally, even when a wait throws, before Using disposes
        ' them.
        Using server = Serve(version), app = Process.Start(New ProcessStartInfo("mono", "SafePass.exe") With {.UseShellExecute = False, .WorkingDirectory = bin})
            Try
                ' WaitForExit returns False on timeout, so the main window titled with version
                ' 1.0.0 must appear within 20 seconds before the New version window is awaited for
                ' the given seconds, and AndAlso skips that second search if the main window never
                ' appeared.
                Return Process.Start("xdotool", "search --sync --name ""^SafePass 1\.0\.0$""").WaitForExit(20000) AndAlso
                    Process.Start("xdotool", "search --sync --name ""^New version$""").WaitForExit(seconds * 1000)
            Finally
                app.Kill()
                server.Kill()
            End Try
        End Using
    End Function

    <Fact>
    Sub StartupCheckOpensNewVersionOnlyForANewerOne()
        UI.Run(Sub()
                   RegistryData.SetValue("Check Version", 1)
                   Assert.True(NewVersionWindowOpens("999.1.2", 20))
                   ' A served version equal to SafePass's own must not open the window, and the
                   ' shorter wait only limits how long its absence is watched.
                   Assert.False(NewVersionWindowOpens("1.0.0", 4))
               End Sub)
    End Sub

    <Fact>
    Sub AboutShowsTheServedVersionOrQueryFailed()
        UI.Run(Sub()
                   Dim m = StartMain()
                   ' The first pass reads a served version, and the second pass kills the server
                   ' before About opens, so the query fails.
                   For Each stopped In {False, True}
                       Dim server = Serve("3.4.5")
                       If stopped Then server.Kill() : server.WaitForExit()
                       Dim latest As String = Nothing
                       Answer(Of FormAbout)(Sub(f)
                                                ' The label reads Receiving... until the answer
                                                ' arrives, so the wait ends only on the final text.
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
