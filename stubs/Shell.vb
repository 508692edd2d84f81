' Stand-in for Microsoft.VisualBasic's Interaction.Shell, compiled into TalvoLix where it isn't built on Windows:
' Mono's Shell can't start a file named with backslashes, so the path is put into this system's form and handed on.
Module ShellStandIn

    Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        Return Interaction.Shell(PathName.Replace("\"c, IO.Path.DirectorySeparatorChar), Style, Wait, Timeout)
    End Function

End Module
