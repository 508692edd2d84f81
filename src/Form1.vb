''' <summary>
''' Shortly after the form loads, a one-shot timer runs a startup sequence. It makes sure an
''' application folder exists under the user's roaming AppData folder. It then compares a release
''' tag in a local version file with one read from a web page, and downloads and starts the
''' application executable when the tags differ or the executable is missing. Each step has its own
''' Try block, so a failure is reported through the shared gE and gD globals, later steps also
''' append it to an error log, and the sequence carries on. P echoes every step to the list box and
''' to a progress file, and a second timer ends the process after launch.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The half-second delay lets the form appear before the blocking work in DownloadFiles
        ' starts from Timer1_Tick.
        Timer1.Interval = 500
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order. Section is set before each step so that an error message names
    ''' the step that failed, and DF collects whether any step decided that a download is needed.
    ''' </summary>
    Private Sub DownloadFiles()
        Dim Proc As String = "Ramp 7.0 Startup Program Form1 Sub DownloadFiles()"
        Dim Section As String = " Dim "
        Dim LVF As String = ""
        Dim LF As String = ""
        Dim LV As String = ""
        Dim AV As String = ""
        Dim SP As Long = 0
        Dim EP As Long = 0
        Dim App As String = ""
        Dim client As System.Net.WebClient
        Dim wv As String = ""
        Dim DF As Boolean = False
        Dim lv1 As String = "0"
        Dim RequestExitProg As Boolean = False
        client = New System.Net.WebClient()
        Dim WebVersionHtml As String = ""
        ' With gD set, every error caught in this run is also shown in a message box.
        gD = True
        Section = " Define Application Folder as APF "
        Try
            LF = Environ$("APPDATA")
            ' APF is a module-level global that P, InstallLogError and Timer2_Tick all build paths
            ' from, so it must be set before any of them runs.
            APF = LF & "\TalvoLix"
            ' Dir returns an empty string when no matching directory is found, which is the signal
            ' to create the folder.
            LVF = Dir(APF, FileAttribute.Directory)
            If LVF = "" Then
                MkDir(APF)
                P("APF Created Successfully.")
            Else
                P("APF Already Exist")
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
        End Try

        Section = "Open Progress.txt"
        Try
            ' File number 3 is closed first in case P left it open, since opening a number that is
            ' already in use raises an error.
            FileClose(3)
            ' Output mode truncates the progress file, so lines P wrote during the folder step are
            ' lost from the file but stay in the list box.
            FileOpen(3, APF & "\Startup-Progress.txt", OpenMode.Output)
            Print(3, "Line 1" & vbCr & vbLf)
            FileClose(3)
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
        End Try
        Section = " Delete InstallErrorLog.txt "
        Try
            LF = APF & "\InstallErrorLog.txt"
            LVF = Dir(LF, FileAttribute.Normal)
            If LVF <> "" Then
                P("Delete InstallErrorLog.txt")
                ' InstallLogError only appends, so clearing the log here keeps just this run's
                ' errors.
                Kill(LF)
                P("InstallErrorLog.txt deleted successfully")
            Else
                P("InstallErrorLog.txt did not exist.")
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
        End Try
        Section = " Look for LocalVersion.txt file in the app. folder APF. "
        Try
            LF = APF & "\LocalVersion.txt"
            LVF = Dir(LF, FileAttribute.Normal)
            If LVF = "" Then
                P("LocalVersion.txt Not Found.")
                DF = True
                ' A missing version file forces a download and jumps straight to StartDownload.
                ' This skips the version read, the web comparison and the executable check.
                GoTo StartDownload
            Else
                P("LocalVersion.txt Found.")

            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try
        Section = " Read LocalVersion from LocalVersion.txt file in the APF. "
        Try
            LF = APF & "\LocalVersion.txt"
            LVF = Dir(LF, FileAttribute.Normal)
            If LVF <> "" Then
                P("Open LocalVersion.txt")
                FileClose(1)
                FileOpen(1, LF, OpenMode.Input)
                LV = LineInput(1)
                FileClose(1)
                P("Parce LocalVersion.txt")
                ' The tag runs from just after "Rel=" up to the first comma. For example,
                ' "Rel=7.2,x" gives SP=5 and EP=8, so Mid returns "7.2". If the comma comes before
                ' the tag, the length is negative and Mid throws, which the Catch below handles.
                SP = InStr(1, LV, "Rel=") + 4
                EP = InStr(1, LV, ",")
                lv1 = Mid(LV, SP, EP - SP)
                P("Local Version = " & lv1)
            Else
                P("LocalVersion.txt found")
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try
        Try
            Section = " Download WebVersion.txt "
            P("Navigatr to WebVersion.txt")

            LV = "http://www.updates.example/install-R7/webversion.txt"
            ' Navigate returns at once, so the loop pumps messages with DoEvents until the page
            ' has finished loading.
            WebBrowser1.Navigate(LV)
            While Not WebBrowser1.ReadyState = WebBrowserReadyState.Complete
                Application.DoEvents()
            End While
            ' The body's inner HTML is saved unchanged as the web version file, and the tag is
            ' parsed from that same markup.
            WebVersionHtml = WebBrowser1.Document.Body.InnerHtml
            P("WebVersion html = " & WebVersionHtml)
            Section = " Create the WebVersion.txt file. "
            P("Create the WebVersion.txt file.")
            LF = APF & "\WebVersion.txt"
            FileClose(1)
            FileOpen(1, LF, OpenMode.Output)
            Print(1, WebVersionHtml)
            FileClose(1)
            P("WebVersion.txt file creation complete")
            Section = " Compare Local and Web Versions "
            P("Compare Local and Web Versions")
            SP = InStr(1, WebVersionHtml, "Rel=") + 4
            EP = InStr(1, WebVersionHtml, ",")
            wv = Mid(WebVersionHtml, SP, EP - SP)
            P("WebVersion = " & wv)
            P("Local Version = " & lv1)
            ' This is a plain string comparison. Any difference forces a download, including when
            ' lv1 was left at "0" by a failed local read. If this step throws, DF keeps its
            ' earlier value.
            If wv <> lv1 Then
                DF = True
                P("Download Files = True")
            Else
                DF = False
                P("Download Files = False")
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try

        Section = " Look for TalvoLix-App.exe "

        Try
            LF = APF & "\TalvoLix-App.exe"
            LVF = Dir(LF, FileAttribute.Normal)
            ' A missing executable forces a download even when the versions match.
            If LVF = "" Then
                P("Local TalvoLix-App.exe not Found Set DownloadFiles to True")
                DF = True
            Else
                P("Local TalvoLix-App.exe Found")
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try
StartDownload:
        Try
            If DF = True Then
                P("New TalvoLix-App.bin download required.")
                Section = " Delete LocalVersion.txt "
                ' The local version file is deleted before downloading, and Timer2_Tick ends the
                ' process only once this file exists again.
                LF = APF & "\LocalVersion.txt"
                LVF = Dir(LF, FileAttribute.Normal)
                If LVF <> "" Then
                    P("Delete LocalVersion.txt")
                    Kill(LF)
                    P("LocalVersion.txt Deleted")
                End If
                Section = " Download RT-Alerts-App.bin "
                P("Download RT-Alerts-App.bin")
                App = "http://www.updates.example/install-R7/TalvoLix-App.bin"
                LV = APF & "\TalvoLix-App.bin"
                AV = APF & "\TalvoLix-App.exe"
                ' DownloadFile blocks the UI thread until it finishes and overwrites any earlier
                ' download. A failure jumps to the Catch and skips the copy.
                client.DownloadFile(App, LV)
                P("New App Download Complete")
                Section = "Copy TalvoLix-App.bin to TalvoLix-App.exe "
                P("Copy TalvoLix-App.bin to TalvoLix-App.exe Started")

                ' The runnable executable is made by copying the downloaded .bin over any existing
                ' one.
                FileCopy(LV, AV)
                P("Copy TalvoLix-App.bin to TalvoLix-App.exe Completed")
            Else
                P("New TalvoLix-App.bin download not required.")
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try
        Section = " Shell to TalvoLix-App.exe "
        Try
            LV = APF & "\TalvoLix-App.exe"
            LVF = Dir(LV, FileAttribute.Normal)
            ' Launch depends only on the executable existing, so a failed download still starts
            ' any older copy that is present.
            If LVF <> "" Then
                P("Shell to TalvoLix-App.exe Started")
                ' Shell starts the program and returns without waiting for it.
                Shell(LV, AppWinStyle.NormalFocus)
                P("Shell to TalvoLix-App.exe Completed")
                ' Only a successful launch arms Timer2. Otherwise the form stays open, enlarged,
                ' showing the message.
                RequestExitProg = True
            Else
                App = "The file " & LV & " was not found. Check you fire wall and be sure that TalvoLix has permission to download files."
                MsgBox(App)
                P(App)
                Label1.Text = "The file " & LV & " was not found."
                ListBox1.Items.Add("The file " & LV & " was not found.")
                RequestExitProg = False
                Me.Height = Me.Height * 5.2
                Me.Width = Me.Width * 2.5
            End If
        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try
        Section = " Exit using Timer 2. "
        Try
            If RequestExitProg = True Then
                ' From here on, Timer2 checks once a second whether it can end the process.
                Timer2.Interval = 1000
                Timer2.Enabled = True
            End If

        Catch ex As Exception
            gE = "Error in sub " & Proc & vbCr & vbLf & "Section = " & Section & vbCr & vbLf & "Error = " & ex.ToString
            If gD = True Then MsgBox(gE)
            InstallLogError(gE)
        End Try

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes it one-shot, so DownloadFiles is not re-entered by later
        ' ticks while its DoEvents calls pump messages.
        Timer1.Enabled = False
        DownloadFiles()
    End Sub
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' End stops the whole process at once. Until LocalVersion.txt exists in APF, the timer
        ' keeps checking every second.
        If Dir(APF & "\LocalVersion.txt", FileAttribute.Normal) <> "" Then
            End

        End If
    End Sub

    ''' <summary>
    ''' Each call reopens file number 3 in append mode and closes it again, so every line reaches
    ''' the file and DownloadFiles can reuse the number. DoEvents repaints the list box during the
    ''' blocking work.
    ''' </summary>
    Public Sub P(ByVal LS As String)
        ListBox1.Items.Add(LS)
        Application.DoEvents()
        FileClose(3)
        FileOpen(3, APF & "\Startup-Progress.txt", OpenMode.Append)
        LS = LS & vbCr & vbLf
        Print(3, LS)
        FileClose(3)
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub
End Class
