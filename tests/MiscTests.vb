Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.Win32

''' <summary>Random numbers, text checks, rich text to HTML and the browser print margins.</summary>
Public Class MiscTests
    <Fact>
    Public Sub GenerateRandomGivesEachNumberBelowQtyOnce()
        ' Sorted, the result is exactly 0 to 5: each number below 6 once.
        Assert.Equal(Enumerable.Range(0, 6), GenerateRandom(6).OrderBy(Function(Number) Number))
    End Sub

    <Fact>
    Public Sub GetRandomNumberStaysWithinItsBounds()
        Dim Drawn As New HashSet(Of Integer)
        ' Both bounds are inclusive: 600 draws give every value from 1 to 6 and none outside.
        For Draw As Integer = 1 To 600
            Drawn.Add(GetRandomNumber(1, 6))
        Next
        Assert.Equal(Enumerable.Range(1, 6), Drawn.OrderBy(Function(Number) Number))
    End Sub

    <Fact>
    Public Sub TextChecks()
        ' The hash is lowercase hex; the expected text is the standard MD5 digest of "abc".
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", getMD5Hash("abc"))
        Assert.True(FileNameIsOk("Week 1_scores.txt"))
        Assert.False(FileNameIsOk("a/b.txt"))
        Assert.True(IsValidEmail("ann.smith@club.org"))
        Assert.False(IsValidEmail("ann.smith.club.org"))
        ' An address needs an @ and a last part longer than one letter.
        Assert.False(IsValidEmail("ann@club.c"))
        ' Width 10 leaves 7 spare columns: 3 leading spaces, none trailing; wider text comes back
        ' unchanged.
        Assert.Equal("   abc", CenterText(10, "abc"))
        Assert.Equal("abcdef", CenterText(3, "abcdef"))
    End Sub

    <Fact>
    Public Sub ConvertToHTMLMarksBoldAndColourRuns()
        Using Box As New RichTextBox
            Assert.Equal("", ConvertToHTML(Box))
            Box.Text = "ab cd"
            Box.Select(0, 2)
            Box.SelectionFont = New Font(Box.Font, FontStyle.Bold)
            Box.SelectionColor = Color.Red
            Box.Select(2, 3)
            Box.SelectionColor = Color.Blue
            Dim Html As String = ConvertToHTML(Box)
            ' <b> opens at the first bold character and closes at the first one that isn't, and
            ' each span carries its character's colour.
            Assert.StartsWith("<html><span style=""font-family: " & Box.Font.FontFamily.Name & "; font-size: ", Html)
            Assert.Contains("color: Red""><b>a</span>", Html)
            Assert.Contains("color: Blue""></b>`</span>", Html)
            Assert.EndsWith("d</span></html>", Html)
        End Using
    End Sub

    <Fact>
    Public Sub BrowserMarginsAreStoredAndReadBack()
        SetWebBrowserMargins("0.1", "0.2", "0.3", "0.4")
        Dim Left As String = "", Right As String = "", Top As String = "", Bottom As String = ""
        GetWebBrowserMargins(Left, Right, Top, Bottom)
        Assert.Equal({"0.1", "0.2", "0.3", "0.4"}, {Left, Right, Top, Bottom})
    End Sub

    <Fact>
    Public Sub BrowserMarginsFollowTheDefaultPrinter()
        SetWebBrowserMarginsToGLPNeeds()
        Dim Page As PageSettings = New PrinterSettings().DefaultPageSettings
        Dim Left As String = "", Right As String = "", Top As String = "", Bottom As String = ""
        GetWebBrowserMargins(Left, Right, Top, Bottom)
        ' PrintableArea and PaperSize are in hundredths of an inch, so /100 gives inches; a
        ' printable top under 50 is raised to "0.5", so 30 gives "0.5" and 60 gives "0.6".
        Assert.Equal(If(Page.PrintableArea.Top < 50, "0.5", CStr(Page.PrintableArea.Top / 100)), Top)
        Assert.Equal(CStr((Page.PaperSize.Height - Page.PrintableArea.Bottom) / 100), Bottom)
        Assert.Equal(CStr(Page.PrintableArea.Left / 100), Left)
        Assert.Equal(CStr((Page.PaperSize.Width - Page.PrintableArea.Right) / 100), Right)
        ' The same call stores a browser-emulation value under HKEY_CURRENT_USER that reads back
        ' as 8000.
        Assert.Equal(8000, Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION", "GolfLeaguePro.Exe", 0))
    End Sub
End Class
