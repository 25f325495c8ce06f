''' <summary>Text files and paths. Paths use "\" as the callers' do (MONO_IOMAP=all maps them).</summary>
Public Class TextFileTests
    Private ReadOnly Folder As String = NewFolder()
    Private ReadOnly Lines As String = Folder & "\lines.txt"

    <Fact>
    Public Sub WriteStringToFileAppendsOrReplaces()
        WriteStringToFile("a", False, Lines)
        ' False replaces and True appends, and nothing goes between writes: "a" then "b" gives
        ' "ab".
        WriteStringToFile("b", True, Lines)
        Assert.Equal("ab", File.ReadAllText(Lines))
        WriteStringToFile("c", False, Lines)
        Assert.Equal("c", File.ReadAllText(Lines))
    End Sub

    <Fact>
    Public Sub WriteTextStringToFileCreatesTheFolder()
        Dim Target As String = Folder & "\new\deeper\file.txt"
        ' Missing folders along the path are created before the write.
        Assert.True(WriteTextStringToFile(Target, "text"))
        Assert.Equal("text", File.ReadAllText(Path.Combine(Folder, "new", "deeper", "file.txt")))
        ' A bare file name with no folder returns False after one message box.
        Assert.Equal(1, CloseMessageBoxes(Sub() Assert.False(WriteTextStringToFile("no-folder.txt", "text"))))
    End Sub

    <Fact>
    Public Sub ReadFileToStringAndArrayListGiveOnlyTheLinesRead()
        File.WriteAllText(Lines, "a" & vbCrLf & "b" & vbCrLf)
        ' ReadFileToString keeps line ends and ReadFileToArrayList drops them; an empty file gives
        ' "" and no items.
        Assert.Equal("a" & vbCrLf & "b" & vbCrLf, ReadFileToString(Lines))
        Assert.Equal(New Object() {"a", "b"}, ReadFileToArrayList(Lines).ToArray())
        File.WriteAllText(Lines, "")
        Assert.Equal("", ReadFileToString(Lines))
        Assert.Empty(ReadFileToArrayList(Lines))
    End Sub

    <Fact>
    Public Sub LoadArrayFromFileSkipsTwoHeaderLinesOnRequest()
        File.WriteAllText(Lines, "h1" & vbCrLf & "h2" & vbCrLf & "a" & vbCrLf & "b" & vbCrLf)
        Dim All As New ArrayList From {"kept"}
        ' Items already in the list are kept, and the lines are appended after them.
        Assert.Equal(4, LoadArrayFromFile(Lines, All, False))
        Assert.Equal(New Object() {"kept", "h1", "h2", "a", "b"}, All.ToArray())
        Dim Data As New ArrayList
        ' The count stays 4, the lines read, even when True leaves out h1 and h2.
        Assert.Equal(4, LoadArrayFromFile(Lines, Data, True))
        Assert.Equal(New Object() {"a", "b"}, Data.ToArray())
        ' A missing file returns 0 after one message box.
        Assert.Equal(1, CloseMessageBoxes(Sub() Assert.Equal(0, LoadArrayFromFile(Folder & "\missing.txt", Data, False))))
    End Sub

    <Fact>
    Public Sub CopyAndRenameFileReplacesTheTargetButRefusesTheSamePath()
        Dim Target As String = Folder & "\copy.txt"
        File.WriteAllText(Lines, "new")
        File.WriteAllText(Target, "old")
        Assert.True(CopyAndRenameFile(Lines, Target))
        Assert.Equal("new", File.ReadAllText(Target))
        ' Copying a file onto itself returns False after one box and leaves the file unchanged.
        Assert.Equal(1, CloseMessageBoxes(Sub() Assert.False(CopyAndRenameFile(Lines, Lines))))
        Assert.Equal("new", File.ReadAllText(Lines))
    End Sub

    <Fact>
    Public Sub PathPartsSplitAtTheLastBackslash()
        ' The folder part keeps its trailing backslash, and a name with no backslash has an empty
        ' folder and is its own name.
        Assert.Equal("C:\a\", GetFolderFromFileName("C:\a\b.txt"))
        Assert.Equal("b.txt", GetNameOnlyFromFullPath("C:\a\b.txt"))
        Assert.Equal("", GetFolderFromFileName("b.txt"))
        Assert.Equal("b.txt", GetNameOnlyFromFullPath("b.txt"))
    End Sub
End Class
