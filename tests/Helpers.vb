Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-ins and the built program for the tests, and answers message boxes.
''' </summary>
Friend Module Helpers
    Friend ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory
    Friend ReadOnly Root As String = Path.GetFullPath(Path.Combine(Here, "..", "..", "..", ".."))

    Private ReadOnly Configuration As String = New DirectoryInfo(Here).Parent.Name

    Private ReadOnly Folders As New List(Of String)

    ''' <summary>A new temporary folder, deleted when the tests are unloaded.</summary>
    Friend Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "MelreDexTest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        If Folders.Count = 0 Then AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Folders.ForEach(Sub(Made) Directory.Delete(Made, True))
        Folders.Add(Folder)
        Return Folder
    End Function

    Friend Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Return Port
    End Function

    ''' <summary>Starts a server and waits until it takes connections on Port.</summary>
    Friend Function StartServer(ByVal FileName As String, ByVal Arguments As String, ByVal Port As Integer) As Process
        Dim Server As Process = Process.Start(New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False})
        For Attempt As Integer = 1 To 100
            Try
                Using Client As New TcpClient("127.0.0.1", Port)
                    Return Server
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Server.Kill()
        Throw New Exception(FileName & " " & Arguments & " did not start")
    End Function

    ''' <summary>Runs Action, then stops Server.</summary>
    Friend Sub WhileServing(ByVal Server As Process, ByVal Action As Action)
        Using Server
            Try
                Action()
            Finally
                Server.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>The update-site stand-in, serving Folder.</summary>
    Friend Function StartSite(ByVal Folder As String, ByVal Port As Integer, Optional ByVal Credentials As String = "") As Process
        Return StartServer("python3", """" & Path.Combine(Root, "stubs", "site.py") & """ " & Port & " """ & Folder & """ " & Credentials, Port)
    End Function

    ''' <summary>
    ''' Runs Action while a timer closes each message box that it shows; returns their count.
    ''' </summary>
    Friend Function CloseMessageBoxes(ByVal Action As Action) As Integer
        Dim Closed As Integer = 0
        Using Closer As New Timer With {.Interval = 200}
            AddHandler Closer.Tick, Sub()
                                        For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            Box.Close()
                                            Closed += 1
                                        Next
                                    End Sub
            Closer.Start()
            Action()
        End Using
        Return Closed
    End Function

    ''' <summary>
    ''' Copies the built program into a new folder (inside a folder of its own, so that writes
    ''' beside it show) with the given Telvano.ini, if any; returns the program's folder.
    ''' </summary>
    Friend Function CopyProgram(ByVal TelvanoIni As String) As String
        Dim Program As String = Path.Combine(NewFolder(), "program")
        Directory.CreateDirectory(Program)
        For Each Name As String In {"MelreDex.exe", "MelreDex.exe.config", "libkernel32.so"}
            File.Copy(Path.Combine(Root, "src", "bin", Configuration, "net48", Name), Path.Combine(Program, Name))
        Next
        If TelvanoIni IsNot Nothing Then File.WriteAllText(Path.Combine(Program, "Telvano.ini"), TelvanoIni)
        Return Program
    End Function

    ''' <summary>
    ''' Runs the program as a user would, through a proxy on ProxyPort, answers the message boxes
    ''' titled Title with Key (xdotool), and returns its exit code and, in Boxes, how many
    ''' boxes it answered.
    ''' </summary>
    Friend Function RunProgram(ByVal Program As String, ByVal ProxyPort As Integer, ByVal Title As String, ByVal Key As String, Optional ByRef Boxes As Integer = 0) As Integer
        Dim Start As New ProcessStartInfo("mono", """" & Path.Combine(Program, "MelreDex.exe") & """") With {.UseShellExecute = False}
        Start.EnvironmentVariables("MONO_IOMAP") = "all"
        Start.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & ProxyPort
        Using Run As Process = Process.Start(Start)
            ' The key is sent again while the box stays open: a box can be found before it takes keys.
            ' One xdotool call focuses the box and sends the key, so that no key goes to the next box unseen;
            ' only shown windows are searched, as the tests' own closed boxes may share the title.
            Dim Deadline As Date = Now.AddSeconds(60), Answered As New HashSet(Of String)
            Do Until Run.WaitForExit(500) OrElse Now > Deadline
                Dim Window As String = Xdotool("search --onlyvisible --name '" & Title & "'").Split(vbLf(0))(0).Trim()
                If Window <> "" Then
                    Answered.Add(Window)
                    Xdotool("windowfocus --sync " & Window & " key " & Key)
                End If
            Loop
            Boxes = Answered.Count
            If Not Run.HasExited Then
                Run.Kill()
                Run.WaitForExit()
            End If
            Return Run.ExitCode
        End Using
    End Function

    Private Function Xdotool(ByVal Arguments As String) As String
        Using Tool As Process = Process.Start(New ProcessStartInfo("sh", "-c ""xdotool " & Arguments & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = Tool.StandardOutput.ReadToEnd()
            Tool.WaitForExit()
            Return Output
        End Using
    End Function
End Module
