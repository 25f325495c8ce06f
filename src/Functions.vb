Imports System.Net
Imports System.IO

Public Module Functions
    ' IniSetting DLL functions and structures
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    Public Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpString As String, _
        ByVal lpFileName As String) As Integer

    Public Function getMD5Hash(ByVal strToHash As String) As String
        Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider()
        ' Characters outside ASCII are encoded as '?' before hashing, so such inputs can hash
        ' alike.
        Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)

        bytesToHash = md5Obj.ComputeHash(bytesToHash)

        Dim strResult As String = ""

        For Each b As Byte In bytesToHash
            ' "x2" gives two lowercase hex digits per byte (10 becomes "0a"), so the result is
            ' always 32 characters.
            strResult &= b.ToString("x2")
        Next

        Return strResult
    End Function

    Public Function FileNameIsOk(ByVal fileName As String) As Boolean
        Dim i As Integer  'looping i
        Dim iAscii As Integer
        Dim strChar As String
        For i = 0 To fileName.Length - 1
            ' Uppercasing first lets lowercase letters pass the 65-90 test ('a' becomes 'A',
            ' 65). An empty name passes because the loop never runs.
            strChar = fileName.Substring(i, 1).ToUpper
            iAscii = Asc(strChar)
            Select Case True
                Case strChar = "_", strChar = ".", strChar = " "
                Case iAscii >= 65 And iAscii <= 90
                Case iAscii >= 48 AndAlso iAscii <= 57
                Case Else
                    Return False 'Only Uppercase Letters, underscore, spaces , numbers and the period are allowed
            End Select

        Next
        Return True
    End Function

    Public Function CopyAndRenameFile(ByVal Path As String, ByVal NewPath As String) As Boolean
        Dim bCopySuccessful = True
        Try
            If Path <> NewPath Then
                ' Paths are compared as exact strings. An existing target is overwritten; if
                ' the copy fails, it is kept.
                File.Copy(Path, NewPath, True)
            Else
                MsgBox("Cannot Create a Duplicate League")
                bCopySuccessful = False
            End If
        Catch
            MsgBox("Could Not Copy the File.")
            bCopySuccessful = False
        End Try
        Return bCopySuccessful
    End Function

    Public Function UploadFileToSite(ByVal sFile As String, ByVal sPath As String) As Boolean
        Dim UploadObject As New System.Net.WebClient
        Try
            UploadObject.Credentials = New System.Net.NetworkCredential("upload_user", "YOUR_PASSWORD")
            ' PUT sends the file body to sPath. The reply bytes are read as ASCII and shown.
            Dim response As Byte() = UploadObject.UploadFile(sPath, "PUT", sFile)
            Dim responseS As String = System.Text.Encoding.ASCII.GetString(response)
            MsgBox(responseS)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expects a line of column names, then a line of type codes, then data rows, all split on
    ''' commas with no quoting. A failure after opening shows a message and returns an empty
    ''' table named "Empty". A missing file throws from the StreamReader constructor to the
    ''' caller.
    ''' </summary>
    Public Function Read_CSV(ByVal FileName As String, ByVal FilePath As String) As DataTable

        Dim FullFilePath As String = FilePath & "\" & FileName
        Dim t As New DataTable("MyTable")
        Dim myStreamReader As New StreamReader(FullFilePath)
        Dim myColumns() As String
        Dim myColumnValues() As String
        Dim myRow As DataRow

        Try
            Dim myLine As String = myStreamReader.ReadLine

            myColumns = myLine.Split(",")

            myLine = myStreamReader.ReadLine

            myColumnValues = myLine.Split(",")

            'convert the format for column DataTypes
            Dim iCnt As Integer

            For iCnt = 0 To myColumns.Length - 1

                ' Only one pass is made, so the second line must hold numeric codes such as
                ' 202 or 3. A word like VARCHAR there yields "202", which names no type.
                myColumnValues(iCnt) = ConvertColumnType(myColumnValues(iCnt))

            Next

            Dim dc As DataColumn
            Dim i As Integer
            Dim dtType As String


            For i = 0 To myColumns.Length - 1

                dc = New DataColumn()

                dtType = myColumnValues(i)

                dc.DataType = System.Type.GetType(dtType)

                dc.ColumnName = myColumns(i)
                t.Columns.Add(dc)
            Next

            'Start reading the file
            While myStreamReader.Peek <> -1
                myLine = myStreamReader.ReadLine
                myColumnValues = myLine.Split(",")
                myRow = t.NewRow()

                ' A data row with more fields than columns throws here, and the whole load
                ' falls back to the empty table.
                For i = 0 To myColumnValues.Length - 1
                    myColumnValues(i) = myColumnValues(i).Trim()
                    If myColumnValues(i) = "" Then
                        ' Blank fields become "0" before the DataRow converts them to the
                        ' column type, even in string columns. "0" is no date or Boolean, so
                        ' blanks in those columns are left null.
                        If t.Columns(i).DataType Is GetType(Date) Or t.Columns(i).DataType Is GetType(Boolean) Then Continue For
                        myColumnValues(i) = "0"
                    End If
                    myRow(i) = myColumnValues(i)
                Next
                t.Rows.Add(myRow)
            End While

        Catch ex As Exception
            MsgBox("Error building datatable: " & ex.Message)
            Dim EmptyTable As New DataTable("Empty")
            Return EmptyTable
        Finally

            ' Runs on both the normal and the error return, so the file is not left open once
            ' the Try has started.
            myStreamReader.Close()

        End Try

        Return t
    End Function

    ''' <summary>
    ''' Maps in two directions: numeric type codes to .NET type names, and SQL type words to
    ''' numeric codes. Two passes turn "INTEGER" into "3" and then into "System.Int32". Anything
    ''' else returns "".
    ''' </summary>
    Public Function ConvertColumnType(ByVal sColumnVal As String) As String
        Dim sConvertedVal = ""
        Select Case sColumnVal
            Case "202"
                sConvertedVal = "System.String"
            Case "2", "3"
                sConvertedVal = "System.Int32"
            Case "11"
                sConvertedVal = "System.Boolean"
            Case "5"
                sConvertedVal = "System.Decimal"
            Case "135"
                sConvertedVal = "System.DateTime"
            Case "SMALLINT"
                sConvertedVal = "2"
                'INTEGER, COUNTER - 3
            Case "INTEGER", "COUNTER"
                sConvertedVal = "3"
                'VARCHAR - 202
            Case "VARCHAR"
                sConvertedVal = "202"
                'DOUBLE - 5
            Case "DOUBLE"
                sConvertedVal = "5"
                'DATETIME - 135
            Case "DATETIME"
                sConvertedVal = "135"
                'BIT - 11
            Case "BIT"
                sConvertedVal = "11"
        End Select

        Return sConvertedVal
    End Function

    Public Function IsConnectionAvailable(ByVal sWebSite As String) As Boolean
        'Check to see if the user has a good connection to the GLP Website
        Dim objUrl As New System.Uri(sWebSite)
        ' Setup WebRequest
        Dim objWebReq As System.Net.WebRequest

        objWebReq = System.Net.WebRequest.Create(objUrl)
        Dim objResp As System.Net.WebResponse
        ' Any failure returns False, including an error status such as 404, since GetResponse
        ' throws for those. The call blocks until a reply arrives or the request times out. A
        ' malformed address throws from the Uri constructor before the Try.
        Try
            ' Attempt to get response and return True
            objResp = objWebReq.GetResponse
            objResp.Close()
            objWebReq = Nothing
            Return True
        Catch ex As Exception
            ' Error, exit and return False
            objWebReq = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 to Qty - 1 in random order. Each slot keeps redrawing until it gets an unused
    ''' value, so later slots take longer to fill. CInt rounding gives 0 and Qty - 1 half the
    ''' chance of a middle value on each draw.
    ''' </summary>
    Public Function GenerateRandom(ByVal Qty As Integer) As Integer()
        Dim TempNum As Integer      'This is the "number" from 0 to one less than the
        'quantity to be selected.
        Dim FoundMatch As Boolean   'T/F flag.
        ' VB array bounds are upper bounds, so Qty - 1 gives Qty elements.
        Dim TheNumbers(Qty - 1) As Integer   'The final list of unique numbers From 0 to
        'Qty minus one, chosen randomly.

        'Seed the random number generator.
        Randomize()

        'Reset the found match flag.
        FoundMatch = False

        'Reset the final array of numbers chosen.
        For x = 0 To Qty - 1
            TheNumbers(x) = -1  'This means that slot is empty.
        Next x

        'Start the selection of unique numbers.
        For x = 0 To Qty - 1

            'Reset the found match flag.
            FoundMatch = False


            'Continue looking until we find a unique random number.
            Do While FoundMatch = False

                'Choose a random number.
                TempNum = (CInt((Qty - 1) * Rnd))

                'Scan through the final array to see if this number is already 
                'there.  We can ignore any array positions >= x, since they 
                'haven't yet been filled.
                For y = 0 To x - 1
                    If TheNumbers(y) = TempNum Then
                        FoundMatch = True
                        Exit For
                    End If
                Next y

                'If no match was found, add the random number to the list.
                If FoundMatch = False Then
                    TheNumbers(x) = TempNum
                    FoundMatch = True
                Else
                    FoundMatch = False
                End If
            Loop
        Next x

        Return TheNumbers
    End Function

    ''' <summary>
    ''' Joins items with "~", then turns every comma into "|". ["a,b", "c"] gives "a|b~c", the
    ''' record/field form that ReadMemoToDataGrid splits. An item holding "~" or "|" will not
    ''' split back the same way.
    ''' </summary>
    Public Function WriteTextFromArrayListToString(ByVal list As ArrayList) As String
        Dim i As Integer 'LOOPING INTEGER
        WriteTextFromArrayListToString = ""
        For i = 0 To list.Count - 1
            If i < list.Count - 1 Then
                WriteTextFromArrayListToString = WriteTextFromArrayListToString & list.Item(i) & "~"
            Else
                WriteTextFromArrayListToString = WriteTextFromArrayListToString & list.Item(i)
            End If
        Next
        WriteTextFromArrayListToString = WriteTextFromArrayListToString.Replace(",", "|")
    End Function

    Public Sub WriteStringToFile(ByVal sText As String, ByVal bAppend As Boolean, ByVal sFile As String)
        ' Encoding.Default is the system ANSI code page. bAppend True adds to an existing
        ' file; False replaces it.
        Dim MyTextFileWriter As StreamWriter = New StreamWriter(sFile, bAppend, System.Text.Encoding.Default)
        MyTextFileWriter.Write(sText)
        MyTextFileWriter.Close()
    End Sub

    Public Function GetIniSetting(ByVal strDefault As String, ByVal strFile As String, ByVal strSection As String, ByVal strKey As String) As String
        ' Purpose: Function to read a setting to an .ini type file
        ' Parameters: strDefault - String containing the default key value
        '             strFile - String containing the full disk path of the .ini file
        '             strSection - String conatining the section of the .ini to read/create      
        '             strKey - String csontaining the key to read/create


        Dim strTemp As String = ""   'String to store function results

        ' The API writes at most nSize - 1 characters plus a null, so values longer than 1023
        ' characters come back cut short.
        Try
            'create a buffer for the return value
            strTemp = Space(1024)

            'get the value
            GetPrivateProfileString(strSection, strKey, "NOT_FOUND", strTemp, 1024, strFile)

            'remove possible traling spaces
            Do While InStrRev(strTemp, " ") = Len(strTemp)
                ' This also removes any trailing spaces that belong to the stored value.
                strTemp = Mid(strTemp, 1, Len(strTemp) - 1)
            Loop

            'strip off last character if it is a vbNull;
            strTemp = Mid(strTemp, 1, Len(strTemp) - 1)

            'if key was not found, write default value
            If strTemp = "NOT_FOUND" Then
                ' A key whose stored value is the text NOT_FOUND is treated as missing and
                ' overwritten with strDefault. Writing the default lets the next read find the
                ' key.
                WritePrivateProfileString(strSection, strKey, strDefault, strFile)
                strTemp = strDefault
            End If

            'return value
            Return strTemp

        Catch ex As Exception
            'error
            MessageBox.Show("Error uploading file: " & ex.Message & vbCrLf & vbCrLf & "File Name = " & strFile & vbCrLf & vbCrLf & "Section = " & strSection & vbCrLf & vbCrLf & "Key = " & strKey, "Read Ini Error")
            ' Returning False from a String function gives callers the text "False".
            Return False
        Finally

        End Try

    End Function

    Public Function GetIniSettingNoCreate(ByVal strFile As String, ByVal strSection As String, ByVal strKey As String) As String
        ' Purpose: Function to read a setting to an .ini type file
        ' Parameters: strFile - String containing the full disk path of the .ini file
        '             strSection - String conatining the section of the .ini to read      
        '             strKey - String csontaining the key to read

        Dim strTemp As String = ""   'String to store function results

        ' Unlike GetIniSetting, a missing key comes back as the text NOT_FOUND and nothing is
        ' written. The result is also trimmed.
        Try
            'create a buffer for the return value
            strTemp = Space(1024)

            'get the value
            GetPrivateProfileString(strSection, strKey, "NOT_FOUND", strTemp, 1024, strFile)

            'remove possible traling spaces
            Do While InStrRev(strTemp, " ") = Len(strTemp)
                strTemp = Mid(strTemp, 1, Len(strTemp) - 1)
            Loop

            'strip off last character if it is a vbNull;
            strTemp = Mid(strTemp, 1, Len(strTemp) - 1)

            'return value
            Return Trim(strTemp)

        Catch ex As Exception
            'error
            MessageBox.Show("Error uploading file: " & ex.Message & vbCrLf & vbCrLf & "File Name = " & strFile & vbCrLf & vbCrLf & "Section = " & strSection & vbCrLf & vbCrLf & "Key = " & strKey, "Read Ini Error")
            Return False
        Finally

        End Try

    End Function

    Public Function WriteIniSetting(ByVal strValue As String, ByVal strFile As String, ByVal strSection As String, ByVal strKey As String) As Integer
        'Purpose: To write a setting to an .ini type file
        'Parameters: strValue - String containing the value to write
        '            strFile - String containing the full disk path of the .ini file
        '            strSection - String containing the section of the .ini to write to
        '            strKey - Sring containing the key to write to

        Dim lngReturn As Integer

        'write the value
        lngReturn = WritePrivateProfileString(strSection, strKey, strValue, strFile)

        'check for errors
        If lngReturn = 0 Then
        End If
        Return lngReturn

    End Function

    Public Function ReadFileToDataGridRemoveBlanks(ByVal filetable As String, ByRef Grid As DataGridView, ByVal iColToExclude As Integer, ByVal bNeedToSkipHeader As Boolean) As Integer
        Dim strHolder As String = ""
        Dim iRecordCount As Integer = 0 'Running count of records found
        Dim strHolderArray() As String 'array variable
        Grid.Rows.Clear()
        If File.Exists(filetable) Then
            Using strmReader As StreamReader = New StreamReader(filetable)
                Do While strmReader.Peek <> -1
                    strHolder = strmReader.ReadLine()
                    ' Blank or whitespace-only lines are neither added nor counted.
                    If Trim(strHolder) <> "" Then
                        strHolderArray = Split(strHolder, ",")
                        If iColToExclude > -1 Then
                            ' iColToExclude is zero-based. A line with fewer fields throws here.
                            strHolderArray(iColToExclude) = ""
                        End If
                        ' With the flag set, the first two counted lines are skipped, since both 0
                        ' and 1 pass the test. Skipped lines still count toward the result.
                        If bNeedToSkipHeader And iRecordCount <= 1 Then
                            'do nothing
                        Else
                            Grid.Rows.Add(strHolderArray)
                        End If
                        iRecordCount = iRecordCount + 1
                    End If
                Loop
            End Using
        End If
        Return iRecordCount
    End Function

    Public Function ReadFileToDataGrid(ByVal filetable As String, ByRef Grid As DataGridView, ByVal iColToExclude As Integer, ByVal bNeedToSkipHeader As Boolean) As Integer
        'Reads in data from a file to a datagrid.
        'used to load roster to entry and scores DGv's
        Dim strHolder As String = ""
        Dim iRecordCount As Integer = 0 'Running count of records found
        Dim strHolderArray() As String 'array variable

        Grid.Rows.Clear()
        If File.Exists(filetable) Then

            Using strmReader As StreamReader = New StreamReader(filetable)
                Do While strmReader.Peek <> -1
                    strHolder = strmReader.ReadLine()
                    strHolderArray = Split(strHolder, ",")
                    If iColToExclude > -1 Then
                        strHolderArray(iColToExclude) = ""
                    End If
                    ' Same two-line skip as above, but here blank lines are counted and added as
                    ' rows.
                    If bNeedToSkipHeader And iRecordCount <= 1 Then
                        'do nothing
                    Else
                        Grid.Rows.Add(strHolderArray)
                    End If
                    iRecordCount = iRecordCount + 1
                Loop
            End Using
        End If
        Return iRecordCount
    End Function

    Public Function ReadMemoToDataGrid(ByVal sMemo As String, ByRef Grid As DataGridView, ByVal iColToExclude As Integer, ByVal bNeedToSkipHeader As Boolean) As Integer
        'Reads in data from a memo field to a datagrid.
        'parse on ~
        Dim strHolder As String = ""
        Dim iRecordCount As Integer = 0 'Running count of records found
        Dim strHolderArray() As String 'array variable
        Dim strMemoArray() As String
        Dim i As Integer

        Grid.Rows.Clear()
        ' A blank memo leaves the grid empty and returns 0.
        If Trim(sMemo) <> "" Then
            ' Records are split on "~" and fields on "|", the form made by
            ' WriteTextFromArrayListToString and by SaveDGVToString with "|".
            strMemoArray = Split(sMemo, "~")
            For i = 0 To UBound(strMemoArray)
                strHolder = strMemoArray(i)
                strHolderArray = Split(strHolder, "|")
                If iColToExclude > -1 Then
                    strHolderArray(iColToExclude) = ""
                End If
                If bNeedToSkipHeader And iRecordCount <= 1 Then
                    'do nothing
                Else
                    Grid.Rows.Add(strHolderArray)
                End If
                iRecordCount = iRecordCount + 1
            Next

        End If
        Return iRecordCount
    End Function

    Public Function UploadFileToFtp(ByVal sFile As String, ByVal host As String, ByVal username As String, ByVal password As String, ByVal folderToUploadTo As String) As Boolean

        Try

            ' The remote name is the last segment of folderToUploadTo, not of sFile. With
            ' folderToUploadTo "x\scores.txt" the target is host & "/scores.txt".
            Dim request As System.Net.FtpWebRequest = DirectCast(WebRequest.Create(New Uri(host & "/" & Path.GetFileName(folderToUploadTo))), FtpWebRequest)

            request.Method = System.Net.WebRequestMethods.Ftp.UploadFile

            request.Credentials = New NetworkCredential(username, password)

            ' Passive mode has the client open the data connection. Binary mode sends bytes
            ' without line-ending changes. KeepAlive False closes the control connection after
            ' this request.
            request.UsePassive = True
            request.UseBinary = True
            request.KeepAlive = False
            ' The whole file is read into memory before the request stream is opened.
            Dim fs As System.IO.FileStream = File.OpenRead(sFile)
            Dim buffer() As Byte = New Byte(fs.Length - 1) {}
            fs.Read(buffer, 0, buffer.Length)
            fs.Close()
            Dim requestStream As System.IO.Stream = request.GetRequestStream()
            requestStream.Write(buffer, 0, buffer.Length)
            requestStream.Close()

            Return True

        Catch ex As Exception
            MessageBox.Show("Error uploading file: " & ex.Message, "Upload Error")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Records are joined with "~" and fields with strDelimiterType. Hidden rows are left out.
    ''' </summary>
    Public Function SaveDGVToString(ByRef MyGrid As DataGridView, Optional ByVal strDelimiterType As String = ",") As String
        Dim i As Integer
        Dim text As String = ""
        Dim sDelimiter As String = strDelimiterType
        Dim lLastCol As Integer = MyGrid.Columns.Count - 1
        Dim sRec As String = ""
        Dim bRecordWritten As Boolean = False

        For i = 0 To MyGrid.Rows.Count - 1
            sRec = ""
            If MyGrid.Rows.Item(i).Visible Then
                Dim j As Integer
                For j = 0 To lLastCol
                    ' Only the field delimiter is stripped from cell values. A "~" inside a
                    ' cell stays and splits the record when it is reloaded.
                    sRec += Replace(MyGrid.Rows.Item(i).Cells(j).Value, sDelimiter, "") & IIf(j < lLastCol, sDelimiter, "")
                Next
                ' The "~" goes only between the records written, so hidden rows add none.
                If bRecordWritten Then
                    text += "~"
                End If
                text += sRec
                bRecordWritten = True
            End If
        Next

        Return text
    End Function

    ''' <summary>
    ''' Appends one comma-joined line per grid row without clearing MyList first.
    ''' </summary>
    Public Function LoadArrayFromGrid(ByVal DataGridView As DataGridView, ByVal MyList As ArrayList)

        Dim sCellData As String = ""
        Dim i As Integer 'LOOPING INTEGER
        Dim j As Integer

        For i = 0 To DataGridView.Rows.Count - 1
            sCellData = ""
            For j = 0 To DataGridView.Columns.Count - 2
                sCellData = sCellData & DataGridView.Rows(i).Cells(j).Value & ","
            Next
            ' When the inner loop ends, j is one past its last value, Columns.Count - 1, so
            ' this adds the last column without a trailing comma. With one column the loop
            ' never runs and j stays 0.
            sCellData = sCellData & DataGridView.Rows(i).Cells(j).Value
            MyList.Add(sCellData)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Appends to myList. The count returned includes the two header lines skipped when the
    ''' flag is set.
    ''' </summary>
    Public Function LoadArrayFromFile(ByVal filetable As String, ByRef myList As ArrayList, ByVal dNeedToSkipHeader As Boolean)
        'read in file line by line and put each line into a member of an arraylist
        'used in schedule processing
        Dim iLineCount As Integer = 0
        Dim strHolder As String = ""
        If File.Exists(filetable) Then

            Dim strmReader As StreamReader = New StreamReader(filetable)
            Do While strmReader.Peek <> -1
                strHolder = strmReader.ReadLine()
                If dNeedToSkipHeader And iLineCount <= 1 Then
                    'do nothing
                Else
                    myList.Add(strHolder)
                End If
                iLineCount = iLineCount + 1
            Loop
            strmReader.Close()
        Else
            ' The list is left unchanged and 0 is returned.
            MsgBox("File Does Not Exist - " & filetable & " - This is OK if no Results have been Posted.")
        End If


        Return iLineCount
    End Function

    Public Function GetTotalValueOfDataGridColumnLessLastRow(ByVal DataGridView As DataGridView, ByVal iCol As Integer) As String
        'gets total amount of values in an entire column
        Dim dTotal As Double = 0.0
        Dim i As Integer
        For i = 0 To DataGridView.Rows.Count - 2 'unti one less than the total number of rows
            ' Hidden rows are skipped. The loop bound already leaves out the last row.
            If DataGridView.Rows.Item(i).Cells(iCol).Value <> "" And DataGridView.Rows.Item(i).Visible = True Then
                dTotal = dTotal + Val(DataGridView.Rows.Item(i).Cells(iCol).Value.ToString)
            End If
        Next
        ' Val reads only a leading number, so "12.5x" counts as 12.5 and "$5" counts as 0. The
        ' format turns 1234.5 into "$1234.50".
        GetTotalValueOfDataGridColumnLessLastRow = Format(dTotal, "$0.00")
    End Function

    Public Sub SetAllColumnValues(ByVal DataGridView As DataGridView, ByVal iCol As Integer, ByVal iStr As String)

        Dim i As Integer 'LOOPING INTEGER

        For i = 0 To DataGridView.Rows.Count - 1
            DataGridView.Rows.Item(i).Cells(iCol).Value = iStr
        Next
    End Sub

    Public Sub SetBlankColumnValues(ByVal DataGridView As DataGridView, ByVal iCol As Integer, ByVal sStr As String)

        If DataGridView.CurrentCell Is Nothing Then
            'DO NOTHING
        Else
            Dim i As Integer 'LOOPING INTEGER


            For i = 0 To DataGridView.Rows.Count - 1
                ' Moving CurrentCell to each row leaves the current cell on the last row of
                ' iCol. A grid with no current cell is left untouched.
                DataGridView.CurrentCell = DataGridView.Item(iCol, i)
                ' Under VB comparison rules Nothing also equals "" and numeric 0, so cells
                ' holding an empty string or a zero are filled as well.
                If DataGridView.Rows.Item(i).Cells(iCol).Value = Nothing Then
                    DataGridView.Rows.Item(i).Cells(iCol).Value = sStr
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Emits one span per run of equal color, font and size, with b and i tags toggled where
    ''' those change. An empty box returns "" with no html wrapper.
    ''' </summary>
    Public Function ConvertToHTML(ByVal Box As RichTextBox) As String
        Dim text As String = ""
        Dim blnBold As Boolean
        Dim blnItalic As Boolean


        Dim sColor As String = ""
        Dim sFont As String = ""
        Dim shortSize As Short


        If Box.Text.Length = 0 Then Return text   'exit early if nothing to process else rspec type will be set to rich


        Dim start As Long = 0
        Dim finish As Long = Box.TextLength

        Box.Select(0, 1)
        text = "<html>"

        ' ToKnownColor returns 0 for colors that are not named, so such colors come out as
        ' "0".
        sColor = Box.SelectionColor.ToKnownColor().ToString()   'store the color
        blnBold = Box.SelectionFont.Bold  'Get the Bold property
        blnItalic = Box.SelectionFont.Italic  'Get the Italic property
        sFont = Box.SelectionFont.FontFamily.Name
        ' Assigning the Single size to a Short rounds it to a whole number.
        shortSize = Box.SelectionFont.Size

        text += "<span style=" & Chr(34) & "font-family: " & sFont & "; font-size: " & shortSize & "pt" & "; color: " & sColor & Chr(34) & ">"

        If blnBold Then text += "<b>"
        If blnItalic Then text += "<i>"

        text += Box.Text.Substring(0, 1)

        Dim i As Integer


        ' i is 1-based for Mid, and i - 1 is the 0-based position used by Select and
        ' Substring. Each character is selected in turn so its formatting can be read.
        For i = 2 To Box.Text.Length
            Box.Select(i - 1, 1)
            ' A line feed gets "<br>" and is still appended as text below.
            If Box.Text.Substring(i - 1, 1) = vbLf Then
                text += "<br>"
            End If
            ' A new span starts only when color, font or size changes. Bold and italic are
            ' tracked separately with their own tags.
            If Box.SelectionColor.ToKnownColor().ToString() <> sColor Or Box.SelectionFont.FontFamily.Name <> sFont Or Box.SelectionFont.Size <> shortSize Then
                text += "</span><span style=" & Chr(34) & "font-family: " & Box.SelectionFont.FontFamily.Name & "; font-size: " & Box.SelectionFont.Size & "pt; color: " & Box.SelectionColor.ToKnownColor().ToString() & Chr(34) & ">"
            End If
            If Box.SelectionFont.Bold <> blnBold Then
                If Box.SelectionFont.Bold = False Then
                    text += "</b>"
                Else
                    text += "<b>"
                End If
            End If


            If Box.SelectionFont.Italic <> blnItalic Then
                If Box.SelectionFont.Italic = False Then
                    text += "</i>"
                Else
                    text += "<i>"
                End If
            End If

            ' Spaces are written as backquotes.
            text += Mid(Box.Text.Replace(" ", "`"), i, 1)

            sColor = Box.SelectionColor.ToKnownColor().ToString()   'store the color
            blnBold = Box.SelectionFont.Bold  'Get the Bold property
            blnItalic = Box.SelectionFont.Italic  'Get the Italic property
            sFont = Box.SelectionFont.FontFamily.Name
            shortSize = Box.SelectionFont.Size

        Next

        If blnBold Then text += "</b>"
        If blnItalic Then text += "</i>"
        text += "</span></html>"
        ' Select(0, TextLength) leaves the whole text selected rather than the caller's
        ' earlier selection.
        Box.Select(start, finish)

        'Return the text
        Return text
    End Function

    ''' <summary>
    ''' Clears the list first and skips empty pieces, so "a~~b~" split on "~" adds two items.
    ''' Returns the number added.
    ''' </summary>
    Public Function LoadArrayFromDelimitedString(ByVal sText As String, ByVal sDelimiter As String, ByRef myList As ArrayList) As Integer
        Dim iLineCount = 0
        myList.Clear()
        Dim strSplit() As String = Split(sText, sDelimiter)

        Dim SplitString As String
        For Each SplitString In strSplit
            If strSplit(iLineCount) <> "" Then myList.Add(strSplit(iLineCount))
            iLineCount = iLineCount + 1
        Next
        Return myList.Count

    End Function

    Public Sub LoadDGVFromDelimitedString(ByVal sText As String, ByRef Grid As DataGridView, ByVal sDelimiter As String, ByVal iColToExclude As Integer)
        Grid.Rows.Clear()
        ' An empty sText still yields one element, so one empty row is added. Fields are
        ' always split on "|", whatever sDelimiter is.
        Dim strSplit() As String = Split(sText, sDelimiter)
        Dim strHolderArray() As String 'array variable
        Dim SplitString As String
        For Each SplitString In strSplit
            strHolderArray = Split(SplitString, "|")
            If iColToExclude > -1 Then
                strHolderArray(iColToExclude) = ""
            End If
            Grid.Rows.Add(strHolderArray)
        Next


    End Sub

    Public Function ReadFileToArrayList(ByVal sFile As String) As ArrayList
        Dim arrayfromfile As New ArrayList

        Using reader As New System.IO.StreamReader(sFile)
            Dim line As String = ""
            line = reader.ReadLine()
            ' Only the lines read are added; an empty file gives an empty list.
            Do While line IsNot Nothing
                arrayfromfile.Add(line)
                line = reader.ReadLine()
            Loop
        End Using
        Return arrayfromfile
    End Function

    Public Function ReadFileToString(ByVal sFile As String) As String

        ReadFileToString = ""
        Using reader As New System.IO.StreamReader(sFile)
            Dim line As String = ""
            line = reader.ReadLine()
            ' Every line read gets vbCrLf: lines "a" and "b" give "a" CrLf "b" CrLf. An empty
            ' file gives "".
            Do While line IsNot Nothing
                ReadFileToString = ReadFileToString & line & vbCrLf
                line = reader.ReadLine()
            Loop
        End Using

    End Function

    Public Function WriteTextStringToFile(ByVal sFilePath As String, ByVal sText As String) As Boolean
        Try
            If File.Exists(sFilePath) Then
                File.Delete(sFilePath)
            End If
            Dim DirectoryObj As DirectoryInfo
            ' A path with no backslash gives "" here, which DirectoryInfo rejects, so the call
            ' ends in the catch.
            DirectoryObj = New DirectoryInfo(GetFolderFromFileName(sFilePath))
            If DirectoryObj.Exists = False Then
                DirectoryObj.Create()
            End If
            Dim fi As FileStream = File.Create(sFilePath)
            ' GetBytes never emits the byte order mark, so the file has none despite the True
            ' flag.
            Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(sText)

            fi.Write(info, 0, info.Length)
            fi.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return False
        End Try
    End Function

    Public Function GetFolderFromFileName(ByVal FileFullPath As String) As String
        ' The string "\" converts to a one-character array. The result keeps the trailing
        ' separator: "C:\a\b.txt" gives "C:\a\". With no backslash, -1 + 1 = 0 gives "".
        ' Forward slashes are not treated as separators.
        Dim i As Integer = FileFullPath.LastIndexOfAny("\")
        i = i + 1
        Return (FileFullPath.Substring(0, i))
    End Function

    Public Function GetNameOnlyFromFullPath(ByVal FileFullPath As String) As String
        ' "C:\a\b.txt" gives "b.txt". With no backslash the whole string comes back.
        Dim i As Integer = FileFullPath.LastIndexOfAny("\")
        i = i + 1
        Return (FileFullPath.Substring(i, Len(FileFullPath) - i))
    End Function

    Public Sub SortArrayListByFieldValueHighToLow(ByRef myList As ArrayList, ByVal iFieldNum As Integer)

        Dim sTempVal() As String
        Dim sValToCompareTo() As String
        Dim sSaveVal As String = ""
        Dim i As Integer
        Dim j As Integer

        For i = 0 To myList.Count - 1
            For j = 0 To myList.Count - 2
                sTempVal = Split(myList(j), ",") 'now put the first value in a vb array, (fields are comma delimited)
                sValToCompareTo = Split(myList(j + 1), ",") 'now put the next value in a vb array, (fields are comma delimited)
                sSaveVal = myList(j) 'save old data
                ' Bubble sort by Val of the zero-based field, highest first. Equal values keep
                ' their order. Each comparison re-splits both lines, and a line without that
                ' field throws.
                If Val(sValToCompareTo(iFieldNum)) > Val(sTempVal(iFieldNum)) Then      'create sort on the fly

                    myList(j) = myList(j + 1)
                    myList(j + 1) = sSaveVal
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Builds a list indexed by member number from "number,field1,field2" records.
    ''' </summary>
    Public Function CreateIndexedArrayListOfMembers(ByRef myList As ArrayList) As ArrayList
        ' Sorts the caller's list in place, ascending by field 0. An empty list throws on the
        ' next line's lookup of the last item.
        SortArrayListByFieldValueLowToHigh(myList, 0, ",")


        Dim IndexedMemberList As New ArrayList
        Dim i As Integer
        Dim sTempVal() As String

        sTempVal = Split(myList(myList.Count - 1), ",", -1, CompareMethod.Binary)


        ' After the sort, sTempVal(0) is the highest member number; a highest number of 7 adds
        ' slots 0 to 7, eight in all.
        For i = 0 To sTempVal(0) 'adds the number of blank memmbers equal to the highest member number
            IndexedMemberList.Add("")   'Add the blank entries into the arraylist, to the full length of the number of members

        Next
        For i = 0 To myList.Count - 1 'now fill in the data for each member
            sTempVal = Split(myList(i), ",", -1, CompareMethod.Binary)

            ' "7,Smith,Ann" puts "Ann Smith" at index 7. Numbers with no record stay "", and a
            ' repeated number keeps the later record.
            IndexedMemberList(sTempVal(0)) = sTempVal(2) & " " & sTempVal(1)  'found it!
        Next
        Return IndexedMemberList
    End Function

    Public Sub SortArrayListByFieldValueLowToHigh(ByRef myList As ArrayList, ByVal iFieldNum As Integer, ByVal sSeperator As String)
        'accepts a comman delimited arraylist and the field to compare. iFieldNum is zero based
        Dim sTempVal() As String
        Dim sValToCompareTo() As String
        Dim sSaveVal As String = ""
        Dim i As Integer
        Dim j As Integer

        For i = 0 To myList.Count - 1
            For j = 0 To myList.Count - 2
                sTempVal = Split(myList(j), sSeperator, -1, CompareMethod.Binary) 'now put the first value in a vb array, (fields are comma delimited)
                sValToCompareTo = Split(myList(j + 1), sSeperator, -1, CompareMethod.Binary) 'now put the next value in a vb array, (fields are comma delimited)
                sSaveVal = myList(j + 1) 'save old data
                ' Same bubble sort, lowest first, with a caller-given separator.
                If Val(sValToCompareTo(iFieldNum)) < Val(sTempVal(iFieldNum)) Then      'create sort on the fly

                    myList(j + 1) = myList(j)
                    myList(j) = sSaveVal
                End If
            Next
        Next
    End Sub

    Public Function CenterText(ByVal MaxLength As Integer, ByVal sText As String) As String

        ' The pad width uses banker's rounding. MaxLength 10 and "abc" give 3 + (10 - 3) / 2 =
        ' 6.5, rounded to 6, so the result is "   abc". Only the left side is padded, and
        ' text longer than MaxLength comes back unchanged.
        Dim sPaddedText As String = ""    'Holds the padded text.

        'pads spaces to text depending on the maxlength property
        sPaddedText = sText.PadLeft(sText.Length + (MaxLength - sText.Length) / 2)


        Return sPaddedText
    End Function

    Public Sub ReadXMLFile(ByVal sFileToRead As String, ByRef sFileNames As String, ByRef sVersion As String)
        Dim textFileReader As StreamReader
        Dim tr As New Xml.XmlTextReader(sFileToRead)
        ' DTDs are skipped rather than processed or rejected.
        tr.DtdProcessing = Xml.DtdProcessing.Ignore

        Try

            ' Element names match anywhere in the document. A later match overwrites an
            ' earlier one, and outputs not found keep the caller's values.
            While tr.Read()
                If (tr.Name = "FileNames") Then
                    sFileNames = Trim(tr.ReadString)
                End If
                If tr.Name = "AvailableVersion" Then
                    sVersion = Trim(tr.ReadString)
                End If
            End While

        Catch e As System.Net.WebException

            ' A connection that fails outright has no response to read.
            If e.Response IsNot Nothing Then
                textFileReader = New StreamReader(e.Response.GetResponseStream)

                Dim sDetailedErrorMsg As String = textFileReader.ReadToEnd
            End If
            MsgBox("Unable to Read XML File")
        Finally
            tr.Close()
        End Try
    End Sub

    Public Function CompareFileVersion(ByVal strFileName1 As String, ByVal strFileName2 As String) As Integer
        'returns:
        '0  The files have the same version numbers.
        '1  The first file has a higher version number.
        '-1  The second file has a higher version number.
        Dim intResult As Integer
        Dim astrTemp1() As String
        Dim astrTemp2() As String
        Dim i As Integer

        intResult = 0

        astrTemp1 = Split(strFileName1, ".")
        astrTemp2 = Split(strFileName2, ".")
        For i = 0 To UBound(astrTemp1)

            ' Parts compare as integers, so "1.2.10" is higher than "1.2.9". Parts are read by
            ' index from both arrays, so the second string needs as many parts as the first
            ' unless an earlier part already differs. A non-numeric part throws.
            If CInt(astrTemp1(i)) > CInt(astrTemp2(i)) Then
                intResult = 1
            ElseIf CInt(astrTemp1(i)) < CInt(astrTemp2(i)) Then
                intResult = -1
            End If
            If intResult <> 0 Then
                Exit For
            End If
        Next i


        ' When the parts compared are equal and the second string has extra parts, only its
        ' last part is checked: "1.2" against "1.2.0" stays 0, and "1.2" against "1.2.5" gives -1.
        If intResult = 0 And UBound(astrTemp2) > UBound(astrTemp1) And CDbl(astrTemp2(UBound(astrTemp2))) <> 0 Then
            intResult = -1
        End If
        Return intResult
    End Function

    Public Function GetRandomNumber(ByVal vnMinimumNumber As Integer, ByVal vnMaximumNumber As Integer)
        Randomize()

        ' Rnd is in [0, 1), so Int yields min through max inclusive; for 1 and 6, Int(6 * Rnd
        ' + 1) gives 1 to 6.
        Return CInt(Int((vnMaximumNumber - vnMinimumNumber + 1) * Rnd() + vnMinimumNumber))
    End Function

    Public Function IsValidEmail(ByVal email As String) As Boolean
        Dim sPattern = "^[-a-zA-Z0-9][-.a-zA-Z0-9]*@[-.a-zA-Z0-9]+(\.[-.a-zA-Z0-9]+)*\.(com|edu|info|gov|int|mil|net|org|biz|name|museum|coop|aero|pro|tv|[a-zA-Z]{2})$"

        Dim oRegEx = New System.Text.RegularExpressions.Regex(sPattern, Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)
        Dim bValid As Boolean = False
        ' Empty or Nothing input returns False without running the regex.
        If String.IsNullOrEmpty(email) Or (InStr(email, "@") < 1) Then
            bValid = False
        Else
            bValid = oRegEx.IsMatch(email)
        End If
        Return bValid
    End Function

    Public Sub SetWebBrowserMarginsToGLPNeeds()
        'This sets the registry entries for the margins for the webbrowswer control if they are not appropriate, makes one call vs. reading in the registry and setting the printdialog object
        Dim oPrintDialog As New PrintDialog
        Dim dTopMargin = 0.0
        Dim dBottomMargin = 0.0
        Dim dLeftMargin = 0.0
        Dim dRightMargin = 0.0
        ' PrintableArea is in hundredths of an inch.
        dTopMargin = oPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Top
        ' Bottom margin is paper height minus the printable bottom edge: 1100 - 1082 = 18,
        ' written as 0.18.
        dBottomMargin = oPrintDialog.PrinterSettings.DefaultPageSettings.PaperSize.Height - oPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Bottom
        dLeftMargin = oPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Left
        dRightMargin = oPrintDialog.PrinterSettings.DefaultPageSettings.PaperSize.Width - oPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Right
        ' A top offset of 18 becomes 0.18, which is below 0.5 and is raised to "0.5". The
        ' other margins are written as the printer reports them. Only HKEY_CURRENT_USER is
        ' changed.
        If dTopMargin / 100 < 0.5 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_top", "0.5", Microsoft.Win32.RegistryValueKind.String)
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_top", CStr(dTopMargin / 100), Microsoft.Win32.RegistryValueKind.String)
        End If

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_bottom", CStr(dBottomMargin / 100), Microsoft.Win32.RegistryValueKind.String)

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_left", CStr(dLeftMargin / 100), Microsoft.Win32.RegistryValueKind.String)

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_right", CStr(dRightMargin / 100), Microsoft.Win32.RegistryValueKind.String)
        'this sets the document mode to the newest possible value in SetValue keyname, widthout this registry setting the IE controls drop down to the previous version
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION", "GolfLeaguePro.Exe", 8000, Microsoft.Win32.RegistryValueKind.DWord)
        oPrintDialog = Nothing
    End Sub

    Public Sub GetWebBrowserMargins(ByRef MarginLeft As String, ByRef MarginRight As String, ByRef MarginTop As String, ByRef MarginBottom As String)
        ' "1.00" applies when a value is missing. If the PageSetup key itself is absent,
        ' GetValue returns Nothing.
        MarginTop = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_top", "1.00")
        MarginBottom = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_bottom", "1.00")
        MarginLeft = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_left", "1.00")
        MarginRight = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_right", "1.00")
    End Sub

    Public Sub SetWebBrowserMargins(ByVal MarginLeft As String, ByVal MarginRight As String, ByVal MarginTop As String, ByVal MarginBottom As String)
        ' SetValue creates the key if needed and stores these strings as REG_SZ.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_top", MarginTop)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_bottom", MarginBottom)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_left", MarginLeft)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PageSetup\", "margin_right", MarginRight)
    End Sub
End Module
