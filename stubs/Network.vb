' Stand-in for one member of Visual Basic's runtime that fails under Mono: Network.UploadFile with
' showUI True, whose progress dialog throws NullReferenceException from its constructor there.
' Compiled into the program by its .vbproj when it is built off Windows.
Namespace My

    Partial Friend Class MyComputer

        Private ReadOnly UploadNetwork As New ProgressNetwork

        Public Shadows ReadOnly Property Network() As ProgressNetwork
            Get
                Return UploadNetwork
            End Get
        End Property

    End Class

    Friend Class ProgressNetwork
        Inherits Microsoft.VisualBasic.Devices.Network

        ' Without showUI the runtime's own upload runs. With it, the file is sent while a small
        ' dialog shows its progress; Cancel stops the upload and throws OperationCanceledException.
        ' connectionTimeout bounds the runtime's own request; WebClient's asynchronous one has none.
        Public Shadows Sub UploadFile(ByVal sourceFileName As String, ByVal address As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer)
            If Not showUI Then
                MyBase.UploadFile(sourceFileName, address, userName, password, False, connectionTimeout)
                Exit Sub
            End If

            Dim dialog As New Form With {.Text = "Uploading", .ControlBox = False, .ClientSize = New Drawing.Size(400, 110), .StartPosition = FormStartPosition.CenterScreen}
            Dim sending As New Label With {.Text = "Uploading " & sourceFileName & " to " & address, .Location = New Drawing.Point(10, 10), .Size = New Drawing.Size(380, 30)}
            Dim progress As New ProgressBar With {.Location = New Drawing.Point(10, 45), .Size = New Drawing.Size(380, 20)}
            Dim cancel As New Button With {.Text = "Cancel", .Location = New Drawing.Point(160, 75)}
            dialog.Controls.AddRange(New Control() {sending, progress, cancel})

            Dim client As New Net.WebClient With {.Credentials = New Net.NetworkCredential(userName, password)}
            Dim result As ComponentModel.AsyncCompletedEventArgs = Nothing
            AddHandler cancel.Click, Sub() client.CancelAsync()
            ' Mono's WebClient leaves TotalBytesToSend at -1, so the file's length is the total.
            Dim total As Long = Math.Max(FileLen(sourceFileName), 1)
            AddHandler client.UploadProgressChanged, Sub(sender As Object, e As Net.UploadProgressChangedEventArgs) progress.Value = CInt(Math.Min(100, 100 * e.BytesSent / total))
            AddHandler client.UploadFileCompleted,
                Sub(sender As Object, e As Net.UploadFileCompletedEventArgs)
                    result = e
                    dialog.Close()
                End Sub
            client.UploadFileAsync(New Uri(address), sourceFileName)
            dialog.ShowDialog()
            dialog.Dispose()

            If result.Cancelled Then Throw New OperationCanceledException()
            If result.Error IsNot Nothing Then Throw result.Error
        End Sub

    End Class

End Namespace
