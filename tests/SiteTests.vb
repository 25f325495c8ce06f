''' <summary>Uploads and site checks, against the update-site stand-in and pyftpdlib on 127.0.0.1.</summary>
Public Class SiteTests
    Private ReadOnly Folder As String = NewFolder()
    Private ReadOnly Port As Integer = FreePort()

    Private Function Upload() As String
        Dim Scores As String = Path.Combine(NewFolder(), "scores.txt")
        File.WriteAllText(Scores, "Ann,42")
        Return Scores
    End Function

    <Fact>
    Public Sub UploadFileToSiteStoresTheFileWithItsCredentials()
        Dim Uploaded As Boolean
        ' The site is started to accept this user and password; with them the upload returns True
        ' after one message box, and the file lands under the URL's path, Scores/scores.txt.
        WhileServing(StartSite(Folder, Port, "upload_user YOUR_PASSWORD"),
                     Sub() Assert.Equal(1, CloseMessageBoxes(Sub() Uploaded = UploadFileToSite(Upload(), "http://127.0.0.1:" & Port & "/Scores/scores.txt"))))
        Assert.True(Uploaded)
        Assert.Equal("Ann,42", File.ReadAllText(Path.Combine(Folder, "Scores", "scores.txt")))
    End Sub

    <Fact>
    Public Sub UploadFileToSiteFailsWhenTheCredentialsAreRefused()
        Dim Uploaded As Boolean = True
        ' With a different password the upload returns False, still after one box, and no file is
        ' written.
        WhileServing(StartSite(Folder, Port, "upload_user other"),
                     Sub() Assert.Equal(1, CloseMessageBoxes(Sub() Uploaded = UploadFileToSite(Upload(), "http://127.0.0.1:" & Port & "/scores.txt"))))
        Assert.False(Uploaded)
        Assert.False(File.Exists(Path.Combine(Folder, "scores.txt")))
    End Sub

    <Fact>
    Public Sub UploadFileToFtpStoresTheFileUnderTheLastFolderName()
        Dim Uploaded As Boolean
        ' pyftpdlib gets a writable root (-w) and one login; only the last part of
        ' "league\results.txt" names the stored file.
        WhileServing(StartServer("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -d """ & Folder & """ -u user -P secret", Port),
                     Sub() Uploaded = UploadFileToFtp(Upload(), "ftp://127.0.0.1:" & Port, "user", "secret", "league\results.txt"))
        Assert.True(Uploaded)
        Assert.Equal("Ann,42", File.ReadAllText(Path.Combine(Folder, "results.txt")))
    End Sub

    <Fact>
    Public Sub SiteChecksReadTheServedPages()
        Dim FileNames As String = "", Version As String = "kept"
        Dim Sample As String = "http://127.0.0.1:" & Port & "/Download/Files/Updates/UpdateVersion8.xml"
        WhileServing(StartSite(Path.Combine(Root, "stubs", "site"), Port),
                     Sub()
                         ' The root page counts as available and a missing page does not.
                         Assert.True(IsConnectionAvailable("http://127.0.0.1:" & Port & "/"))
                         Assert.False(IsConnectionAvailable("http://127.0.0.1:" & Port & "/missing.html"))
                         ' ReadXMLFile overwrites both ByRef strings with the sample's file names
                         ' and version.
                         ReadXMLFile(Sample, FileNames, Version)
                     End Sub)
        Assert.Equal("Setup.exe", FileNames)
        Assert.Equal("8.2.0.0", Version)
        ' Once the site is killed, the same URL counts as unavailable.
        Assert.False(IsConnectionAvailable("http://127.0.0.1:" & Port & "/"))
    End Sub

    <Fact>
    Public Sub CompareFileVersionComparesPartsAsNumbers()
        ' Parts are compared as numbers, so 10 beats 9 where text order would not; a missing part
        ' counts as 0, as the "1.2" cases show, and "1.3" wins at its second part before length
        ' matters.
        Assert.Equal(1, CompareFileVersion("1.2.10", "1.2.9"))
        Assert.Equal(-1, CompareFileVersion("1.2.9", "1.2.10"))
        Assert.Equal(0, CompareFileVersion("8.2.0.0", "8.2.0.0"))
        Assert.Equal(-1, CompareFileVersion("1.2", "1.2.5"))
        Assert.Equal(0, CompareFileVersion("1.2", "1.2.0"))
        Assert.Equal(1, CompareFileVersion("1.3", "1.2.5"))
    End Sub
End Class
