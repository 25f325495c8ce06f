''' <summary>The .ini settings, through Functions and the kernel32 stand-in.</summary>
Public Class IniTests
    ''' <summary>
    ''' The functions are given the path with "\"; IniOnDisk is the same file in "/" form, for the
    ''' test's own File calls.
    ''' </summary>
    Private ReadOnly Ini As String = NewFolder() & "\Telvano.ini"
    Private ReadOnly IniOnDisk As String = Ini.Replace("\", "/")

    <Fact>
    Public Sub GetIniSettingReadsAValueAndWritesTheDefaultOfAMissingKey()
        File.WriteAllText(IniOnDisk, "[Other]" & vbCrLf & "Version = 7" & vbCrLf & "[uninstall]" & vbCrLf & "  VERSION =  8.0.0.0  " & vbCrLf)
        ' Section and key match ignoring case, [Other] is passed over, and spaces around key and
        ' value are trimmed.
        Assert.Equal("8.0.0.0", GetIniSetting("1.1.1.1", Ini, "UnInstall", "Version"))
        Assert.Equal("0", GetIniSetting("0", Ini, "UnInstall", "Running"))
        ' A missing key is written with its default as "Running=0" at the end of its section, and
        ' the existing lines are kept as they were.
        Assert.Equal("[Other]" & vbCrLf & "Version = 7" & vbCrLf & "[uninstall]" & vbCrLf & "  VERSION =  8.0.0.0  " & vbCrLf & "Running=0" & vbCrLf, File.ReadAllText(IniOnDisk))
    End Sub

    <Fact>
    Public Sub GetIniSettingCreatesAMissingFileWithTheDefault()
        Assert.Equal("1.1.1.1", GetIniSetting("1.1.1.1", Ini, "UnInstall", "Version"))
        Assert.Equal("[UnInstall]" & vbCrLf & "Version=1.1.1.1" & vbCrLf, File.ReadAllText(IniOnDisk))
    End Sub

    <Fact>
    Public Sub GetIniSettingCutsValuesToTheBuffer()
        File.WriteAllText(IniOnDisk, "[S]" & vbCrLf & "Long=" & New String("x"c, 2000) & vbCrLf)
        ' A 2000-character value comes back cut to 1023 characters.
        Assert.Equal(New String("x"c, 1023), GetIniSetting("", Ini, "S", "Long"))
    End Sub

    <Fact>
    Public Sub GetIniSettingNoCreateGivesNotFoundAndWritesNothing()
        Assert.Equal("NOT_FOUND", GetIniSettingNoCreate(Ini, "UnInstall", "Version"))
        Assert.False(File.Exists(IniOnDisk))
        File.WriteAllText(IniOnDisk, "[UnInstall]" & vbCrLf & "Running=1" & vbCrLf)
        ' NOT_FOUND is given for a missing file or key, and neither case writes to the file.
        Assert.Equal("NOT_FOUND", GetIniSettingNoCreate(Ini, "UnInstall", "Version"))
        Assert.Equal("1", GetIniSettingNoCreate(Ini, "UnInstall", "Running"))
        Assert.Equal("[UnInstall]" & vbCrLf & "Running=1" & vbCrLf, File.ReadAllText(IniOnDisk))
    End Sub

    <Fact>
    Public Sub WriteIniSettingReplacesOrAddsAndReportsSuccess()
        File.WriteAllText(IniOnDisk, "[A]" & vbCrLf & "Key=old" & vbCrLf & vbCrLf & "[B]" & vbCrLf & "Other=1")
        Assert.NotEqual(0, WriteIniSetting("new", Ini, "a", "KEY"))
        Assert.NotEqual(0, WriteIniSetting("2", Ini, "A", "Added"))
        Assert.NotEqual(0, WriteIniSetting("3", Ini, "B", "Last"))
        Assert.NotEqual(0, WriteIniSetting("4", Ini, "C", "New"))
        ' Key keeps its name with the new value, Added lands before A's blank line, Last starts a
        ' new line after B's unterminated one, and [C] is appended.
        Assert.Equal("[A]" & vbCrLf & "Key=new" & vbCrLf & "Added=2" & vbCrLf & vbCrLf & "[B]" & vbCrLf & "Other=1" & vbCrLf & "Last=3" & vbCrLf & "[C]" & vbCrLf & "New=4" & vbCrLf, File.ReadAllText(IniOnDisk))
        Assert.Equal(0, WriteIniSetting("x", NewFolder() & "\missing\folder.ini", "A", "Key"))
    End Sub
End Class
