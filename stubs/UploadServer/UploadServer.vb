' Stand-in for the web server that the uploader sends its files to, which is not to be had here.
' Run: mono UploadServer.exe PORT MAXMB FOLDER. It listens on 127.0.0.1 only.
' GET / starts a session and answers its upload address and the server's limit in MB; a multipart
' POST to the session's address stores the file as FOLDER/ID/FILENAME; a GET on it lists the files.
Module UploadServer

    Sub Main(ByVal args() As String)
        Dim port As String = args(0), maxMB As String = args(1), folder As String = args(2)
        Dim sessions As New HashSet(Of String)
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & port & "/")
        Do
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim path As String = context.Request.Url.AbsolutePath
            Dim id As String = Mid(path, Len("/session/") + 1)
            Dim answer As String = ""
            If path = "/" Then
                id = Guid.NewGuid().ToString("N")
                sessions.Add(id)
                IO.Directory.CreateDirectory(IO.Path.Combine(folder, id))
                answer = "<strURL>http://127.0.0.1:" & port & "/session/" & id & "</strURL><intMaxMB>" & maxMB & "</intMaxMB>"
            ElseIf Not path.StartsWith("/session/") OrElse Not sessions.Contains(id) Then
                context.Response.StatusCode = 404
            ElseIf context.Request.HttpMethod = "POST" Then
                Try
                    SaveFile(context.Request, IO.Path.Combine(folder, id))
                Catch ex As Exception
                    ' A cancelled upload leaves a body that is cut short: nothing is stored.
                    context.Response.StatusCode = 400
                End Try
            Else
                answer = "<html><body><ul>"
                For Each file As IO.FileInfo In New IO.DirectoryInfo(IO.Path.Combine(folder, id)).GetFiles()
                    answer &= "<li>" & Net.WebUtility.HtmlEncode(file.Name) & " " & file.Length & " bytes</li>"
                Next
                answer &= "</ul></body></html>"
            End If
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(answer)
            context.Response.ContentType = "text/html"
            Try
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch ex As Exception
                ' The client has gone, as after a cancelled upload.
            End Try
        Loop
    End Sub

    ' Stores the one file of a multipart/form-data body in the session's folder.
    Private Sub SaveFile(ByVal request As Net.HttpListenerRequest, ByVal sessionFolder As String)
        Dim body() As Byte
        Using buffer As New IO.MemoryStream
            request.InputStream.CopyTo(buffer)
            body = buffer.ToArray()
        End Using
        ' Latin-1 gives one character a byte, so positions in the text are positions in the body.
        Dim text As String = System.Text.Encoding.GetEncoding(28591).GetString(body)
        Dim boundary As String = vbCrLf & "--" & Split(request.ContentType, "boundary=")(1).Trim(""""c)
        Dim dataStart As Integer = text.IndexOf(vbCrLf & vbCrLf, StringComparison.Ordinal) + 4
        Dim dataEnd As Integer = text.IndexOf(boundary, dataStart, StringComparison.Ordinal)
        Dim name As String = Split(Split(text.Substring(0, dataStart), "filename=""")(1), """")(0)
        Dim data(dataEnd - dataStart - 1) As Byte
        Array.Copy(body, dataStart, data, 0, data.Length)
        IO.File.WriteAllBytes(IO.Path.Combine(sessionFolder, IO.Path.GetFileName(name)), data)
    End Sub

End Module
