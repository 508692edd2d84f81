''' <summary>
''' Declares two PlaySound overloads from winmm.dll, one taking a sound name or path and one taking
''' a byte buffer, together with the flag values they accept. It also holds public globals shared
''' across the program, of which Form1 uses APF, gD and gE. InstallLogError appends error text to a
''' log in the folder named by APF, so APF must be set before it is called.
''' </summary>
Module Main
    Declare Auto Function PlaySound Lib "winmm.dll" Alias "PlaySound" _
   (ByVal name As String, ByVal hmod As Integer, ByVal flags As Integer) As Integer

    ''' <summary>
    ''' The byte-array overload pairs with SND_MEMORY, where the buffer holds the sound data itself
    ''' rather than a name.
    ''' </summary>
    Declare Auto Function PlaySound Lib "winmm.dll" Alias "PlaySound" _
            (ByVal name As Byte(), ByVal hmod As Integer, ByVal flags As Integer) _
            As Integer

    Public Const SND_SYNC As Integer = &H0            'play synchronously (default) 
    Public Const SND_ASYNC As Integer = &H1            'play asynchronously 
    Public Const SND_MEMORY As Integer = &H4            'name is a memory resource 
    Public Const SND_ALIAS As Integer = &H10000      'name is a WIN.INI [sounds] entry 
    Public Const SND_NODEFAULT As Integer = &H2            'don't use default sound 
    Public Const SND_FILENAME As Integer = &H20000      'name is file name 
    Public Const SND_RESOURCE As Integer = &H40004      'name is resource name or atom *

    Public gUserName As String
    Public gPassword As String
    Public gTimer1Counter As Long
    Public gShowForex As Boolean
    Public gShowUSStocks As Boolean
    Public gShowOnly As Boolean
    Public gShowOnlyArray() As String
    Public APF As String = ""
    Public gDataURL As String = ""
    Public gAbort As Boolean = False
    Public gD As Boolean = True
    Public gLastData As String = ""
    Public gInStartup As Boolean = False
    Public gUpdateInterval As Long = 6000
    Public gLasth2 As String = ""
    Public gLastState As String = "normal"
    Public gPlayAudioAlert As Boolean = True
    Public gE As String = ""
    Public gReportErrors As Boolean = False

    ''' <summary>
    ''' Appends the message, with a CRLF before and after it, to InstallErrorLog.txt in APF,
    ''' creating the file if needed. File number 2 is closed before and after so that it never
    ''' clashes with numbers 1 and 3 used in Form1, and so that DownloadFiles can delete the file.
    ''' </summary>
    Sub InstallLogError(ByVal st As String)
        FileClose(2)
        FileOpen(2, APF & "\InstallErrorLog.txt", OpenMode.Append)
        Print(2, vbCr & vbLf)
        Print(2, st)
        Print(2, vbCr & vbLf)
        FileClose(2)

    End Sub

End Module
