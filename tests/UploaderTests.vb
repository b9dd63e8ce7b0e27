' Starts the built program as a user does, under the X server of xvfb-run, and drives its windows
' with xdotool. The upload tests run the stand-in server of stubs/UploadServer on 127.0.0.1.
Public Class UploaderTests
    Implements IDisposable

    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Private ReadOnly Received As String = IO.Path.Combine(Folder, "received")
    Private ReadOnly Started As New List(Of Process)
    ' A message box of the program is a window named after the assembly.
    Private Shared ReadOnly MessageBoxTitle As String = GetType(A2JAuthorInterviewUploader.FileUploaderForm).Assembly.GetName().Name
    ' The program as built beside the tests, not xunit's shadow copy of it.
    Private Shared ReadOnly Program As String = IO.Path.Combine(AppContext.BaseDirectory, MessageBoxTitle & ".exe")
    Private Shared ReadOnly FormTitle As String = New A2JAuthorInterviewUploader.FileUploaderForm().Text

    Public Sub New()
        IO.Directory.CreateDirectory(Received)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each started As Process In Me.Started
            If Not started.HasExited Then started.Kill()
        Next
        IO.Directory.Delete(Folder, True)
    End Sub

    Private Function Start(ByVal exe As String, ByVal args As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Started.Add(Process.Start(info))
        Return Started.Last()
    End Function

    ' Starts the stand-in server on a free port and answers its URL.
    Private Function StartServer(ByVal maxMB As Integer) As String
        Dim port As Integer = FreePort()
        Start(IO.Path.Combine(AppContext.BaseDirectory, "UploadServer.exe"), port & " " & maxMB & " """ & Received & """").StandardOutput.ReadLine()
        Return "http://127.0.0.1:" & port & "/"
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Private Function MakeFile(ByVal name As String, ByVal bytes As Integer) As String
        Dim data(bytes - 1) As Byte
        Dim random As New Random(bytes)
        random.NextBytes(data)
        MakeFile = IO.Path.Combine(Folder, name)
        IO.File.WriteAllBytes(MakeFile, data)
    End Function

    ' Starts the program with a command file, whose quoted path has a space: the URL, a comment,
    ' a blank line and the files.
    Private Function StartProgram(ByVal url As String, ByVal ParamArray files() As String) As Process
        Dim commandFile As String = IO.Path.Combine(Folder, "command file.txt")
        IO.File.WriteAllLines(commandFile, {url, "; the files to send", ""}.Concat(files))
        Return Start(Program, """" & commandFile & """")
    End Function

    Private Shared Function Xdotool(ByVal args As String) As String
        Using xdo As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Xdotool = xdo.StandardOutput.ReadToEnd().Trim()
            xdo.WaitForExit()
        End Using
    End Function

    ' Waits for a window of that title and answers its id, or "" when none comes up.
    Private Shared Function WindowOf(ByVal title As String) As String
        For attempt As Integer = 1 To 60
            Dim found As String = Xdotool("search --name ""^" & title & "$""")
            If found <> "" Then
                ' Lets the form finish loading before it is used.
                Threading.Thread.Sleep(1500)
                Return found.Split(CChar(vbLf))(0)
            End If
            Threading.Thread.Sleep(500)
        Next
        Return ""
    End Function

    ' Clicks the middle of "Upload files", as the form is laid out under Mono.
    Private Sub PressUploadFiles()
        Xdotool("mousemove --window " & WindowOf(FormTitle) & " 328 357 click 1")
    End Sub

    Private Sub AssertRefusedWithMessage()
        PressUploadFiles()
        Assert.NotEqual("", WindowOf(MessageBoxTitle))
        Assert.Empty(IO.Directory.GetFiles(Received, "*", IO.SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub StartsWithCommandFileAndStaysUp()
        Dim uploader As Process = StartProgram("http://127.0.0.1/", MakeFile("a.txt", 10), IO.Path.Combine(Folder, "missing.txt"), MakeFile("b.txt", 20))
        Assert.NotEqual("", WindowOf(FormTitle))
        ' The missing file is reported.
        Assert.NotEqual("", WindowOf(MessageBoxTitle))
        Threading.Thread.Sleep(2000)
        Assert.False(uploader.HasExited)
    End Sub

    <Fact>
    Public Sub StartsWithoutCommandFileWithUploadFilesHidden()
        Dim uploader As Process = Start(Program, "")
        Xdotool("windowfocus --sync " & WindowOf(FormTitle) & " key space")
        Threading.Thread.Sleep(2000)
        Assert.False(uploader.HasExited)
    End Sub

    <Fact>
    Public Sub FileNameNamesTheFileAfterItsFolderOrDrive()
        Dim form As New A2JAuthorInterviewUploader.FileUploaderForm()
        Assert.Equal("a.txt", form.File_Name("/home/user/a.txt"))
        Assert.Equal("b.txt", form.File_Name("C:\files\b.txt"))
        Assert.Equal("b.txt", form.File_Name("C:b.txt"))
    End Sub

    <Fact>
    Public Sub UploadsTheCheckedFilesInOneSession()
        ' Each file sent is under the limit of 1 MB though both are over it together, and the
        ' unchecked file alone is over it.
        Dim small As String = MakeFile("small.bin", 10000), large As String = MakeFile("large.bin", 1040000)
        Dim uploader As Process = StartProgram(StartServer(1), small, large, MakeFile("unchecked.bin", 1100000))
        ' The third row's check box.
        Xdotool("mousemove --window " & WindowOf(FormTitle) & " 28 73 click 1")
        PressUploadFiles()
        Assert.True(uploader.WaitForExit(60000))
        Dim session As String = IO.Directory.GetDirectories(Received).Single()
        Assert.Equal({"large.bin", "small.bin"}, IO.Directory.GetFiles(session).Select(AddressOf IO.Path.GetFileName).OrderBy(Function(name) name))
        Assert.Equal(IO.File.ReadAllBytes(small), IO.File.ReadAllBytes(IO.Path.Combine(session, "small.bin")))
        Assert.Equal(IO.File.ReadAllBytes(large), IO.File.ReadAllBytes(IO.Path.Combine(session, "large.bin")))
    End Sub

    Private Shared Function NextRequest(ByVal server As Net.HttpListener) As Net.HttpListenerContext
        Dim request As Threading.Tasks.Task(Of Net.HttpListenerContext) = server.GetContextAsync()
        Assert.True(request.Wait(30000))
        Return request.Result
    End Function

    <Fact>
    Public Sub CancelDuringTheLastUploadKeepsTheProgramOpen()
        ' A server of the test's own, which holds the upload until Cancel has been pressed.
        Dim url As String = "http://127.0.0.1:" & FreePort() & "/"
        Dim server As New Net.HttpListener
        server.Prefixes.Add(url)
        server.Start()
        Dim uploader As Process = StartProgram(url, MakeFile("a.txt", 10))
        PressUploadFiles()
        Dim ask As Net.HttpListenerContext = NextRequest(server)
        Dim answer() As Byte = System.Text.Encoding.ASCII.GetBytes("<strURL>" & url & "session</strURL>")
        ask.Response.OutputStream.Write(answer, 0, answer.Length)
        ask.Response.Close()
        Dim upload As Net.HttpListenerContext = NextRequest(server)
        ' Cancel stands where "Upload files" was.
        PressUploadFiles()
        upload.Response.Close()
        Threading.Thread.Sleep(3000)
        Assert.False(uploader.HasExited)
        server.Stop()
    End Sub

    <Fact>
    Public Sub RefusesFilesOverTheServersLimit()
        StartProgram(StartServer(1), MakeFile("big.bin", 1500000))
        AssertRefusedWithMessage()
    End Sub

    <Fact>
    Public Sub StopsWhenTheServerGivesNoUploadAddress()
        Dim answer As String = New Net.WebClient().DownloadString(StartServer(16))
        Dim sessionPage As String = Split(Split(answer, "<strURL>")(1), "</strURL>")(0)
        StartProgram(sessionPage, MakeFile("a.txt", 10))
        AssertRefusedWithMessage()
    End Sub

    <Fact>
    Public Sub ReportsAServerThatIsNotThere()
        Dim uploader As Process = StartProgram("http://127.0.0.1:" & FreePort() & "/", MakeFile("a.txt", 10))
        PressUploadFiles()
        Assert.NotEqual("", WindowOf(MessageBoxTitle))
        Assert.False(uploader.HasExited)
    End Sub

End Class
