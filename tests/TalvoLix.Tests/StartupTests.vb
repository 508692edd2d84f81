' What the startup program does, through the built TalvoLix.exe started under Mono as a user starts it
' (DISPLAY at Xvfb), with the update server stand-in on this machine reached through http_proxy.
Public Class StartupTests

    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Five levels up from the build folder is the repository root; the tests also read their
    ''' expected files from this served folder.
    ''' </summary>
    Private Shared ReadOnly Served As String = Path.Combine(Bin, "../../../../../stubs/www")

    ' A fresh APPDATA; returns its TalvoLix folder (APF), made so that a test can leave files in it.
    Private Shared Function NewApf() As String
        ' A random temp folder per call gives each test its own APPDATA, so LocalVersion.txt and
        ' the logs of one test don't reach another.
        Dim apf = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "TalvoLix")
        Directory.CreateDirectory(apf)
        Return apf
    End Function

    ' An APF as an earlier install left it: the application and its release in LocalVersion.txt.
    Private Shared Function Installed(ByVal release As String) As String
        Dim apf = NewApf()
        File.WriteAllText(Path.Combine(apf, "LocalVersion.txt"), "Rel=" & release & "," & vbCrLf)
        ' A copy of the built application gives the program an existing install it can start
        ' without downloading.
        File.Copy(Path.Combine(Bin, "TalvoLix-App.exe"), Path.Combine(apf, "TalvoLix-App.exe"))
        Return apf
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ' Binding to port 0 lets the system choose an unused loopback port, which is released
        ' again for the server to take.
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function Mono(ByVal program As String, ByVal args As String, ByVal apf As String, ByVal port As Integer) As Process
        ' The program path is quoted so that a Bin with spaces stays one argument; standard output
        ' is redirected so Run can read the server's first line.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Bin, program) & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' APPDATA is set to apf's parent, so the TalvoLix folder the program opens under APPDATA
        ' is apf itself.
        info.EnvironmentVariables("APPDATA") = Path.GetDirectoryName(apf)
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_BROWSER_ENGINE") = "webkit"
        ' Every HTTP request goes to the local server, which looks up the request's path in the
        ' served folder.
        info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & port
        Return Process.Start(info)
    End Function

    ' Starts TalvoLix with the server stand-in serving stubs/www, and waits for the program to end by itself.
    Private Shared Function Run(ByVal apf As String) As String
        Dim port = FreePort()
        Dim ended As Boolean
        Using server = Mono("UpdateServer.exe", port & " """ & Served & """", apf, port)
            ' The server prints this line only after it starts listening, so reading it keeps the
            ' program from fetching too early.
            server.StandardOutput.ReadLine()
            Using program = Mono("TalvoLix.exe", "", apf, port)
                ended = program.WaitForExit(60000)
                ' After one minute the program is killed so it can't outlive the test, and the
                ' assert below then fails.
                If Not ended Then program.Kill()
            End Using
            ' The server loops forever and never ends by itself.
            server.Kill()
        End Using
        Assert.True(ended, "TalvoLix did not end by itself")
        Return File.ReadAllText(Path.Combine(apf, "Startup-Progress.txt"))
    End Function

    <Fact>
    Public Sub FirstStartInstallsAndLaunchesTheApplication()
        Dim apf = NewApf()
        Dim log = Run(apf)
        ' A byte-for-byte match shows that the downloaded .bin was copied over TalvoLix-App.exe.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Served, "install-R7/TalvoLix-App.bin")), File.ReadAllBytes(Path.Combine(apf, "TalvoLix-App.exe")))
        ' Only the application the program launched writes Rel=7002, so this confirms the launch.
        Assert.Equal("Rel=7002," & vbCrLf, File.ReadAllText(Path.Combine(apf, "LocalVersion.txt")))
        Assert.Contains("New App Download Complete", log)
        Assert.Contains("Copy TalvoLix-App.bin to TalvoLix-App.exe Completed", log)
        Assert.Contains("Shell to TalvoLix-App.exe Completed", log)
        Assert.False(File.Exists(Path.Combine(apf, "InstallErrorLog.txt")))
    End Sub

    <Fact>
    Public Sub UpToDateStartsTheApplicationWithoutDownloading()
        ' Release 7002 matches the served one, so no .bin should be downloaded.
        Dim apf = Installed("7002")
        Dim log = Run(apf)
        Assert.Equal(File.ReadAllText(Path.Combine(Served, "install-R7/webversion.txt")), File.ReadAllText(Path.Combine(apf, "WebVersion.txt")))
        Assert.Contains("Download Files = False", log)
        Assert.False(File.Exists(Path.Combine(apf, "TalvoLix-App.bin")))
    End Sub

    <Fact>
    Public Sub OutdatedReleaseIsDownloadedAndStarted()
        ' Release 7001 is older, so the program downloads the .bin, and the launched application
        ' then records 7002.
        Dim apf = Installed("7001")
        Dim log = Run(apf)
        Assert.Contains("Download Files = True", log)
        Assert.True(File.Exists(Path.Combine(apf, "TalvoLix-App.bin")))
        Assert.Equal("Rel=7002," & vbCrLf, File.ReadAllText(Path.Combine(apf, "LocalVersion.txt")))
    End Sub

    <Fact>
    Public Sub UnreachableServerReportsTheMissingFileAndStaysOpen()
        Dim apf = NewApf()
        ' With the "stale" text in place, the later assertion shows that the error log is
        ' replaced, not appended to.
        File.WriteAllText(Path.Combine(apf, "InstallErrorLog.txt"), "stale")
        Dim log = Path.Combine(apf, "Startup-Progress.txt")
        ' No server listens on this fresh port, so every download fails with a WebException.
        Using program = Mono("TalvoLix.exe", "", apf, FreePort())
            ' Enter on each message box, as a user would, until the last step is listed.
            For i = 1 To 60
                Threading.Thread.Sleep(1000)
                ' This checks once a second, 60 times at most, and stops pressing Enter when the
                ' final not-found line is logged.
                If File.Exists(log) AndAlso File.ReadAllText(log).Contains(" was not found.") Then Exit For
                Process.Start("xdotool", "key Return").WaitForExit()
            Next
            Threading.Thread.Sleep(1000)
            Dim running = Not program.HasExited
            ' The search exits with code 0 only when a window with this title is open.
            Dim window = Process.Start("xdotool", "search --name ""Ramp 7 Startup""")
            window.WaitForExit()
            ' The program is killed before the asserts so that a failure doesn't leave it running.
            If running Then program.Kill()
            Assert.True(running)
            Assert.Equal(0, window.ExitCode)
        End Using
        Dim lines = File.ReadAllLines(log)
        Assert.Equal("Line 1", lines(0))
        Assert.Contains("LocalVersion.txt Not Found.", lines)
        Assert.Matches("^The file .*TalvoLix-App\.exe was not found\. Check", lines.Last())
        Dim errors = File.ReadAllText(Path.Combine(apf, "InstallErrorLog.txt"))
        Assert.Contains("Section =  Download RT-Alerts-App.bin", errors)
        Assert.Contains("WebException", errors)
        Assert.DoesNotContain("stale", errors)
        Assert.False(File.Exists(Path.Combine(apf, "TalvoLix-App.exe")))
    End Sub

End Class
