' Stand-in for an installer that the update site serves: when run, it adds a line to a log
' file beside itself (its own path with the extension .log) and ends.
Module Installer
    Sub Main(ByVal Args As String())
        Dim Self As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        System.IO.File.AppendAllText(System.IO.Path.ChangeExtension(Self, "log"), "ran " & Self & Environment.NewLine)
    End Sub
End Module
