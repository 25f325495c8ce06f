Public Class UpdateJobTests
    Private Const OlderVersion8 As String = "[UnInstall]" & vbCrLf & "Running=0" & vbCrLf & "Version=8.0.0.0" & vbCrLf

    ''' <summary>
    ''' Runs Program against a copy of the sample site offering 8.2.0.0 with the given FileNames
    ''' (the installer stand-in as Setup.exe), answers the boxes titled Title with Return, and
    ''' returns the exit code and, in Boxes, how many boxes it answered.
    ''' </summary>
    Private Function RunAgainstSampleSite(ByVal Program As String, ByVal FileNames As String, ByVal Title As String, Optional ByRef Boxes As Integer = 0) As Integer
        Dim Site As String = NewFolder()
        Dim Updates As String = Path.Combine(Site, "Download", "Files", "Updates")
        Directory.CreateDirectory(Path.Combine(Updates, "8.2.0.0"))
        File.WriteAllText(Path.Combine(Updates, "UpdateVersion8.xml"),
            File.ReadAllText(Path.Combine(Root, "stubs", "site", "Download", "Files", "Updates", "UpdateVersion8.xml")).Replace("<FileNames>Setup.exe<", "<FileNames>" & FileNames & "<"))
        File.Copy(Path.Combine(Here, "Installer.exe"), Path.Combine(Updates, "8.2.0.0", "Setup.exe"))
        ' Evil.exe lies one folder above the version folder, where "../Evil.exe" points.
        File.Copy(Path.Combine(Here, "Installer.exe"), Path.Combine(Updates, "Evil.exe"))
        Dim Port As Integer = FreePort()
        Dim ExitCode As Integer, Answered As Integer
        WhileServing(StartSite(Site, Port), Sub() ExitCode = RunProgram(Program, Port, Title, "Return", Answered))
        Boxes = Answered
        Return ExitCode
    End Function

    <Fact>
    Public Sub AcceptedUpdateIsDownloadedIntoUpdatesAndLaunched()
        Dim Program As String = CopyProgram(OlderVersion8)
        Assert.Equal(0, RunAgainstSampleSite(Program, "Setup.exe,../Evil.exe", "^Continue\?$"))
        Dim Updates As String = Path.Combine(Program, "Updates")
        Assert.True(File.Exists(Path.Combine(Updates, "Setup.exe")))
        Dim Log As String = Path.Combine(Updates, "Setup.log")
        ' The installer's log may appear after the program exits, so it is polled for up to ten
        ' seconds.
        For Attempt As Integer = 1 To 100
            If File.Exists(Log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Log), "the installer stand-in did not run")
        ' Only Setup.exe and its log are in Updates, and the next checks find nothing new beside
        ' or above the program, so "../Evil.exe" fetched nothing.
        Assert.Equal({"Setup.exe", "Setup.log"}, Directory.GetFileSystemEntries(Updates).Select(AddressOf Path.GetFileName).OrderBy(Function(Name) Name))
        Assert.Equal({"MelreDex.exe", "MelreDex.exe.config", "Telvano.ini", "Updates", "libkernel32.so"}, Directory.GetFileSystemEntries(Program).Select(AddressOf Path.GetFileName).OrderBy(Function(Name) Name, StringComparer.Ordinal))
        Assert.Equal({Program}, Directory.GetFileSystemEntries(Path.GetDirectoryName(Program)))
        ' The run leaves Telvano.ini as it was.
        Assert.Equal(OlderVersion8, File.ReadAllText(Path.Combine(Program, "Telvano.ini")))
    End Sub

    <Fact>
    Public Sub FailedDownloadIsReportedAndNothingIsLaunched()
        Dim Program As String = CopyProgram(OlderVersion8)
        Dim Boxes As Integer
        Assert.Equal(0, RunAgainstSampleSite(Program, "Missing.exe", "^(Continue\?|MelreDex)$", Boxes))
        ' The two boxes are the Continue? question and a MelreDex box, and Updates stays empty.
        Assert.Equal(2, Boxes)
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Program, "Updates")))
    End Sub

    <Fact>
    Public Sub WhenTheSiteCannotBeReachedCancelEndsAndOkGoesOnWithoutDownload()
        ' A proxy on an unused port makes the site unreachable: Escape ends the run, Return meets
        ' a MelreDex box, and neither one downloads.
        For Each Answer As String() In {({"^Connected to Web\?$", "Escape"}), ({"^(Connected to Web\?|MelreDex)$", "Return"})}
            Dim Program As String = CopyProgram(OlderVersion8)
            Assert.Equal(0, RunProgram(Program, FreePort(), Answer(0), Answer(1)))
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Program, "Updates")))
        Next
    End Sub

    <Fact>
    Public Sub MissingSettingsAreWrittenAndOtherMajorVersionsAreRefused()
        Dim Program As String = CopyProgram(Nothing)
        Assert.Equal(0, RunAgainstSampleSite(Program, "Setup.exe", "^MelreDex$"))
        Assert.Equal("[UnInstall]" & vbCrLf & "Running=0" & vbCrLf & "Version=1.1.1.1" & vbCrLf, File.ReadAllText(Path.Combine(Program, "Telvano.ini")))
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Program, "Updates")))
    End Sub

    <Fact>
    Public Sub RunningAddInEndsBeforeAnyUpdate()
        Dim Program As String = CopyProgram("[UnInstall]" & vbCrLf & "Running=1" & vbCrLf & "Version=8.0.0.0" & vbCrLf)
        ' Running=1 ends the run before the Updates folder is even made.
        Assert.Equal(0, RunProgram(Program, FreePort(), "^MelreDex$", "Return"))
        Assert.False(Directory.Exists(Path.Combine(Program, "Updates")))
    End Sub
End Class
