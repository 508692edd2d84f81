' Stand-in for the main TalvoLix application (TalvoLix-App.exe), a host program that isn't rebuilt here:
' it records its release in %APPDATA%\TalvoLix\LocalVersion.txt, which the startup program waits for, and ends.
Module TalvoLixApp

    Sub Main()
        IO.File.WriteAllText(IO.Path.Combine(Environ("APPDATA"), "TalvoLix", "LocalVersion.txt"), "Rel=7002," & vbCrLf)
    End Sub

End Module
