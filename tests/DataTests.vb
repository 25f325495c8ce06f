''' <summary>CSV tables, grids, delimited lists and record lists.</summary>
Public Class DataTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()

    ''' <summary>A grid with three text columns, as the callers' forms hold.</summary>
    Private Function NewGrid() As DataGridView
        Dim Grid As New DataGridView
        Grid.Columns.Add("Name", "Name")
        Grid.Columns.Add("Score", "Score")
        Grid.Columns.Add("Note", "Note")
        Return Grid
    End Function

    ''' <summary>The grid's rows, fields joined with "|", rows with "~", the empty new row left out.</summary>
    Private Function Shown(ByVal Grid As DataGridView) As String
        Return String.Join("~", Grid.Rows.Cast(Of DataGridViewRow).Where(Function(Row) Not Row.IsNewRow).Select(Function(Row) String.Join("|", Row.Cells.Cast(Of DataGridViewCell).Select(Function(Cell) CStr(Cell.Value)))))
    End Function

    <Fact>
    Public Sub ReadCsvBuildsTypedColumnsAndFillsBlanks()
        File.WriteAllText(Path.Combine(Folder, "members.csv"), "Name,Age,Paid,Fee,Joined" & vbCrLf & "202,3,11,5,135" & vbCrLf & "Ann,42,True,1.5,2020-01-02" & vbCrLf & "Bob, ,False,,2021-03-04" & vbCrLf & "Cy,,,," & vbCrLf)
        Dim Table As DataTable = Nothing
        Assert.Equal(0, CloseMessageBoxes(Sub() Table = Read_CSV("members.csv", Folder)))
        Assert.Equal("MyTable", Table.TableName)
        Assert.Equal({GetType(String), GetType(Integer), GetType(Boolean), GetType(Decimal), GetType(Date)}, Table.Columns.Cast(Of DataColumn).Select(Function(Column) Column.DataType))
        Assert.Equal(New Object() {"Ann", 42, True, 1.5D, #1/2/2020#}, Table.Rows(0).ItemArray)
        Assert.Equal(New Object() {"Bob", 0, False, 0D, #3/4/2021#}, Table.Rows(1).ItemArray)
        ' Blank numeric fields, even Bob's single space, become 0; blank Boolean and Date fields
        ' stay DBNull.
        Assert.Equal(New Object() {"Cy", 0, DBNull.Value, 0D, DBNull.Value}, Table.Rows(2).ItemArray)
    End Sub

    <Fact>
    Public Sub ReadCsvGivesTheEmptyTableForARowWithTooManyFields()
        File.WriteAllText(Path.Combine(Folder, "bad.csv"), "Name,Age" & vbCrLf & "202,3" & vbCrLf & "Ann,42,extra" & vbCrLf)
        Dim Table As DataTable = Nothing
        ' One box reports the row with too many fields, and the result is a table named Empty with
        ' no columns.
        Assert.Equal(1, CloseMessageBoxes(Sub() Table = Read_CSV("bad.csv", Folder)))
        Assert.Equal("Empty", Table.TableName)
        Assert.Equal(0, Table.Columns.Count)
    End Sub

    <Fact>
    Public Sub ConvertColumnTypeMapsWordsToCodesAndCodesToTypes()
        ' One call maps a type word to its code as text, and a second maps that code to a .NET
        ' type name; an unknown word gives "".
        Assert.Equal("3", ConvertColumnType("INTEGER"))
        Assert.Equal("System.Int32", ConvertColumnType(ConvertColumnType("INTEGER")))
        Assert.Equal("System.DateTime", ConvertColumnType(ConvertColumnType("DATETIME")))
        Assert.Equal("", ConvertColumnType("TEXT"))
    End Sub

    <Fact>
    Public Sub ReadFileToDataGridSkipsHeadersAndBlanksAColumn()
        Dim Roster As String = Path.Combine(Folder, "roster.txt")
        File.WriteAllText(Roster, "title" & vbCrLf & "Name,Score,Note" & vbCrLf & "Ann,42,x" & vbCrLf & vbCrLf & "Bob,7,y" & vbCrLf)
        Dim Grid As DataGridView = NewGrid()
        ' True skips the title and header lines, and column 0 is blanked; the blank line still
        ' makes an empty row, and the count 5 covers every line.
        Assert.Equal(5, ReadFileToDataGrid(Roster, Grid, 0, True))
        Assert.Equal("|42|x~||~|7|y", Shown(Grid))
        ' This call replaces the earlier rows, blanks no column for -1 and drops the blank line,
        ' returning 4.
        Assert.Equal(4, ReadFileToDataGridRemoveBlanks(Roster, Grid, -1, True))
        Assert.Equal("Ann|42|x~Bob|7|y", Shown(Grid))
        ' A missing file returns 0 and still empties the grid.
        Assert.Equal(0, ReadFileToDataGrid(Path.Combine(Folder, "missing.txt"), Grid, -1, False))
        Assert.Equal("", Shown(Grid))
    End Sub

    <Fact>
    Public Sub MemoAndDelimitedStringsLoadIntoAGrid()
        Dim Grid As DataGridView = NewGrid()
        ' Rows split at "~" and fields at "|"; column 1 comes back blank.
        Assert.Equal(2, ReadMemoToDataGrid("Ann|42|x~Bob|7|y", Grid, 1, False))
        Assert.Equal("Ann||x~Bob||y", Shown(Grid))
        Assert.Equal(0, ReadMemoToDataGrid(" ", Grid, -1, False))
        Assert.Equal("", Shown(Grid))
        ' The row separator is the given ";", fields still split at "|", and the rows from before
        ' are replaced.
        LoadDGVFromDelimitedString("Ann|42|x;Bob|7|y", Grid, ";", -1)
        Assert.Equal("Ann|42|x~Bob|7|y", Shown(Grid))
    End Sub

    <Fact>
    Public Sub SaveDGVToStringLeavesOutHiddenRowsAndReadsBack()
        Dim Grid As DataGridView = NewGrid()
        Grid.AllowUserToAddRows = False
        Grid.Rows.Add("Ann", "4|2", "x")
        Grid.Rows.Add("Bob", "7", "y")
        Grid.Rows.Add("Cy", "9", "z")
        Grid.Rows(2).Visible = False
        ' The delimiter inside "4|2" is removed, giving 42, and the hidden Cy row is left out.
        Dim Text As String = SaveDGVToString(Grid, "|")
        Assert.Equal("Ann|42|x~Bob|7|y", Text)
        ' With the default comma, "4|2" stays whole.
        Assert.Equal("Ann,4|2,x~Bob,7,y", SaveDGVToString(Grid))
        Dim Copy As DataGridView = NewGrid()
        Assert.Equal(2, ReadMemoToDataGrid(Text, Copy, -1, False))
        Assert.Equal("Ann|42|x~Bob|7|y", Shown(Copy))
    End Sub

    <Fact>
    Public Sub LoadArrayFromGridAppendsOneLinePerRow()
        Dim Grid As DataGridView = NewGrid()
        Grid.AllowUserToAddRows = False
        Grid.Rows.Add("Ann", "42", "x")
        Dim List As New ArrayList From {"kept"}
        LoadArrayFromGrid(Grid, List)
        Assert.Equal(New Object() {"kept", "Ann,42,x"}, List.ToArray())
    End Sub

    <Fact>
    Public Sub DelimitedListsJoinAndSplit()
        Assert.Equal("a|b~c", WriteTextFromArrayListToString(New ArrayList From {"a,b", "c"}))
        Dim List As New ArrayList From {"old"}
        ' The list is cleared first and empty pieces are dropped, so "a~~b~" gives two items.
        Assert.Equal(2, LoadArrayFromDelimitedString("a~~b~", "~", List))
        Assert.Equal(New Object() {"a", "b"}, List.ToArray())
    End Sub

    <Fact>
    Public Sub ColumnTotalLeavesOutHiddenRowsAndTheLastRow()
        Dim Grid As DataGridView = NewGrid()
        Grid.Rows.Add("Ann", "1.5", "")
        Grid.Rows.Add("Bob", "", "")
        Grid.Rows.Add("Cy", "10", "")
        Grid.Rows.Add("Dee", "2x", "")
        Grid.Rows(2).Visible = False
        ' Ann's 1.5, 0 from Bob's blank and 2 from Dee's "2x" make 3.50; Cy's 10 is hidden, and
        ' the last row left out is the empty new row.
        Assert.Equal("$3.50", GetTotalValueOfDataGridColumnLessLastRow(Grid, 1))
    End Sub

    <Fact>
    Public Sub ColumnValuesAreSetForAllRowsOrOnlyBlankOnes()
        Dim Grid As DataGridView = NewGrid()
        Grid.AllowUserToAddRows = False
        Grid.Rows.Add("Ann", "42", "")
        Grid.Rows.Add("Bob", Nothing, "")
        SetAllColumnValues(Grid, 2, "n")
        Assert.Equal("Ann|42|n~Bob||n", Shown(Grid))
        ' Without a current cell this call fills nothing; on a shown form with a current cell, the
        ' same call puts "0" into Bob's blank cell.
        SetBlankColumnValues(Grid, 1, "0")
        Assert.Equal("Ann|42|n~Bob||n", Shown(Grid))
        Using Owner As New Form
            Owner.Controls.Add(Grid)
            Owner.Show()
            Grid.CurrentCell = Grid.Item(0, 0)
            SetBlankColumnValues(Grid, 1, "0")
            Assert.Equal("Ann|42|n~Bob|0|n", Shown(Grid))
        End Using
    End Sub

    <Fact>
    Public Sub RecordListsSortByAFieldAndIndexByMemberNumber()
        Dim List As New ArrayList From {"3,Smith,Ann,7", "1,Doe,Jo,12", "2,Roe,Al,9"}
        ' Field 3 (7, 12, 9) is compared as a number; as text, 9 would rank above 12.
        SortArrayListByFieldValueHighToLow(List, 3)
        Assert.Equal(New Object() {"1,Doe,Jo,12", "2,Roe,Al,9", "3,Smith,Ann,7"}, List.ToArray())
        SortArrayListByFieldValueLowToHigh(List, 3, ",")
        Assert.Equal(New Object() {"3,Smith,Ann,7", "2,Roe,Al,9", "1,Doe,Jo,12"}, List.ToArray())
        Dim Members As New ArrayList From {"3,Smith,Ann", "1,Doe,Jo"}
        ' Each member number in field 0 gets its own slot, holding fields 2 and 1 as "First Last",
        ' with "" for unused numbers; Members is also sorted by number.
        Assert.Equal(New Object() {"", "Jo Doe", "", "Ann Smith"}, CreateIndexedArrayListOfMembers(Members).ToArray())
        Assert.Equal(New Object() {"1,Doe,Jo", "3,Smith,Ann"}, Members.ToArray())
    End Sub
End Class
