Imports System.IO
Imports System.Net
Public Class Form1

    ''' <summary>
    ''' Kept with its trailing backslash so that GetUpdateFilePath's StartsWith test can only match
    ''' paths inside this folder, not a sibling folder whose name merely begins with "Updates".
    ''' </summary>
    Dim sWriteToPath As String = Application.StartupPath & "\Updates\"
    Dim sWebsitePath As String = "http://www.updates.example/"

    ''' <summary>
    ''' Runs the whole update check as soon as the form loads and never shows the form; every branch
    ''' ends with End, which terminates the process at once.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lResult As Int32 = 0
        Dim iResult As Integer = 0
        Dim iAttempts As Integer = 0
        Dim ConnectionGood As Boolean = False
        Using WaitCursor As New WaitCursor
            WaitCursor.SetCursorAllForms(Cursors.WaitCursor)

            Me.Visible = False

            ' The "0" default means a missing setting counts as not running; any other value goes
            ' to the final Else, which shows a message and exits.
            Dim sRunning As String = GetIniSetting("0", Application.StartupPath & "\Telvano.ini", "UnInstall", "Running")

            Dim sVersion As String = GetIniSetting("1.1.1.1", Application.StartupPath & "\Telvano.ini", "UnInstall", "Version")

            Dim blnNewVersionAvailable As Boolean = False
            Dim sFileNames As String = ""
            Dim sNewVersion As String = ""

            If sRunning = "0" Then

                If Not Directory.Exists(sWriteToPath) Then
                    Directory.CreateDirectory(sWriteToPath)
                End If

                ' Each pass of the While makes up to ten connection checks, and the For stops
                ' early once one succeeds.
                While (ConnectionGood = False)
                    For iAttempts = 1 To 10
                        ConnectionGood = IsConnectionAvailable(sWebsitePath)
                        If ConnectionGood Then
                            ' Setting the counter to 10 makes Next step it to 11, so no further
                            ' checks are made.
                            iAttempts = 10
                        End If
                    Next iAttempts
                    If ConnectionGood = False Then
                        iResult = MsgBox("We cannot seem to connect to the Telvano site.", MsgBoxStyle.OkCancel, "Connected to Web?")
                        ' Choosing OK sets ConnectionGood to True, which ends the While and lets
                        ' the download proceed even though no check succeeded; Cancel exits.
                        If iResult <> vbCancel Then
                            ConnectionGood = True
                            iAttempts = 0
                        Else
                            End
                        End If
                    End If
                End While

                If ConnectionGood Then

                    sFileNames = ""
                    blnNewVersionAvailable = False
                    sNewVersion = ""
                    ' ReadXMLFile is passed sFileNames and sNewVersion, which are read back on the
                    ' next lines.
                    ReadXMLFile("http://www.updates.example/Download/Files/Updates/UpdateVersion8.xml", sFileNames, sNewVersion)

                    If Mid(sVersion, 1, 1) <> Mid(sNewVersion, 1, 1) Then
                        MsgBox("You cannot update other Versions of Telvano with " & sNewVersion & "!")
                        End
                    End If
                    ' Only a result of -1 counts as a newer version; any other result falls
                    ' through to the equality test and then to the final message.
                    lResult = CompareFileVersion(sVersion, sNewVersion)
                    If (lResult = -1) Then
                        blnNewVersionAvailable = True
                    End If

                    If (blnNewVersionAvailable = True) Then
                        If CheckForUpdates(sFileNames, sVersion, sNewVersion) = True Then
                            Application.DoEvents()
                            End
                        Else
                            End
                        End If
                    ElseIf (sVersion = sNewVersion) Then
                        MsgBox("Your Telvano Version is up to date!")
                        End
                    Else
                        MsgBox("No MelreDex Information found!")
                        End
                    End If

                End If
            Else
                MsgBox("Telvano is Running in Visual CADD. Please restart Visual CADD and Check for Updates before Running any Telvano Tools")
                End
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Returns True only when at least one file ended up in the Updates folder and was started;
    ''' declining the prompt or every file failing leaves the default False.
    ''' </summary>
    Private Function CheckForUpdates(ByVal sFileNames As String, ByVal sOldVersion As String, ByVal sNewVersion As String) As Boolean

        Dim blnNewFilesLoaded As Boolean


        Dim iRes As Integer = 0
        Dim fileparts() As String
        Dim idx As Integer

        Dim myStringCollection As ArrayList
        iRes = MsgBox("There is a new Updated Version (From " & sOldVersion & " to " & sNewVersion & ") of Telvano is available." & vbCrLf & vbCrLf & "Would you like to Download this Update?", MsgBoxStyle.YesNo, "Continue?")

        If iRes = vbYes Then
            fileparts = Split(sFileNames, ",")
            myStringCollection = New ArrayList()
            ' Slot 0 holds the version, so the file names start at index 1, which is why the count
            ' test and the download loop both skip index 0.
            myStringCollection.Add(sNewVersion)
            For idx = 0 To (fileparts.Length - 1)
                myStringCollection.Add(fileparts(idx))
            Next idx
            If (myStringCollection.Count > 1) Then

                Dim dlclient As New WebClient
                Dim sWriteTo As String = ""
                Dim sgetfrom As String = ""
                For idx = 1 To (myStringCollection.Count - 1)


                    ' A name that resolves outside the Updates folder gives Nothing and is skipped
                    ' without any message.
                    sWriteTo = GetUpdateFilePath(CStr(myStringCollection.Item(idx)))
                    If sWriteTo Is Nothing Then
                        Continue For
                    End If
                    sgetfrom = "http://www.updates.example/Download/Files/Updates/" & sNewVersion & "/" & myStringCollection.Item(idx)

                    Application.DoEvents()
                    Try
                        If Not (System.IO.File.Exists(sgetfrom)) Then
                            dlclient.DownloadFile(sgetfrom, sWriteTo)
                        End If
                    Catch ex As WebException
                        MsgBox("Error accessing " + sgetfrom + " - " + ex.Message)
                        ' Each failed download shows its own message and moves on, so one bad file
                        ' does not stop the rest.
                        Continue For
                    Catch e As Exception
                        MsgBox("Error accessing " + sgetfrom + " - " + e.Message)
                        Continue For
                    End Try
                    Application.DoEvents()

                    If System.IO.File.Exists(sWriteTo) Then

                        ' Each file that is present after the download step is started before the
                        ' next one is fetched.
                        Process.Start(sWriteTo)
                        blnNewFilesLoaded = True

                    End If
                Next idx
                dlclient.Dispose()

            Else
                MsgBox("No File Names were found to Update")
                End
            End If
        End If

        Return (blnNewFilesLoaded)
    End Function

    ''' <summary>
    ''' Combines the name with the Updates folder and returns the full path only if it lies strictly
    ''' inside that folder; "setup.exe" gives the folder plus "setup.exe", "..\x.exe" resolves
    ''' outside and gives Nothing, and an empty name resolves to the folder itself, fails the length
    ''' test and also gives Nothing.
    ''' </summary>
    Private Function GetUpdateFilePath(ByVal sFileName As String) As String
        Try
            Dim sBase As String = Path.GetFullPath(sWriteToPath)
            Dim sFull As String = Path.GetFullPath(Path.Combine(sBase, sFileName))
            If sFull.Length > sBase.Length AndAlso sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then
                Return sFull
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Sub Label1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
