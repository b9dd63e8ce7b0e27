Public Class FileUploaderForm

    Private SessionID As String

    Private TotalBytes As Long

    Private LargestFileSizeBytes As Long

    ''' <summary>
    ''' Set by Cancel or by any failed upload.
    ''' </summary>
    Private Abort As Boolean

    Private Structure TUploadFile
        Dim SourceFile As String
        Dim UploadFileName As String
        Dim Contents As String
    End Structure

    Private Function NiceBytes(ByVal bytes As Long) As String
        ' Groups thousands with no fractional digits, so 1234567 gives 1,234,567.
        Return Format(bytes, "#,0.")
    End Function

    Private Sub AddFiles(ByVal path As String, ByVal mask As String)

        Dim strFile As String
        Dim strFiles() As String

        strFiles = IO.Directory.GetFiles(path, mask)
        For Each strFile In strFiles
            AddFile(strFile)
        Next

    End Sub

    Private Sub FileUploaderForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cancel sits exactly over the upload button, so only one of them is shown at a time.
        btnCancel.Visible = False
        statusMain.Text = "Gathering file information..."
        ' Shows and paints the form before the file scan so the status text is visible.
        Me.Show()
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()

        '--- Make an initial pass at all the files, reading from a command line file ---

        TotalBytes = 0
        ' A path with spaces comes quoted, and the quotes are no part of it.
        Dim strCommand As String = Microsoft.VisualBasic.Command().Trim(""""c)
        If strCommand = "" Then

        Else
            'read from a command file containing path names

            Dim strUploadURL As String = ""
            Dim reader As IO.StreamReader
            reader = New IO.StreamReader(strCommand)
            Dim strLine As String = ""
            Do While Not strLine Is Nothing
                strLine = reader.ReadLine
                If Not strLine Is Nothing And Not strLine = "" Then
                    If strUploadURL = "" Then
                        'first non-blank line contains the destination URL
                        strUploadURL = strLine
                    Else
                        If Strings.Left(strLine, 1) <> ";" Then
                            'anything starting with a semicolon is treated as a comment
                            AddFile(strLine)
                        End If
                    End If
                End If
            Loop
            reader.Close()
            dstURL.Text = strUploadURL

        End If

        statusTotal.Text = "Total size " & NiceBytes(TotalBytes) & " bytes (" & Format(TotalBytes / 1024 / 1024, "###.###") & "MB)"
        statusMain.Text = ""

        '--- Only show the upload button if there are actually files to upload ---
        UploadFilesButton.Visible = FileList.Items.Count > 0

    End Sub

    Private Sub AddFile(ByVal file As String)

        Dim item As ListViewItem
        Dim bytes As Long

        ' A file that can't be found is reported and left out of the list.
        Try
            bytes = FileLen(file)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        item = FileList.Items.Add(file)
        item.Tag = bytes
        item.SubItems.Add(NiceBytes(bytes))
        item.SubItems.Add(Format(bytes / 1024 / 1024, "###.###"))

        TotalBytes = TotalBytes + bytes

        item.Checked = True

    End Sub


    Public Function OpenDocument(ByVal DocName As String) As Boolean
        Dim objBrowser As New WebBrowser
        objBrowser.Navigate(DocName, True)
    End Function

    Private Sub UploadFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UploadFilesButton.Click

        '--- Contact the server. It will spit out the dynamic URL that we should use
        '--- to form our upload request.

        Dim response As Net.HttpWebResponse
        Try
            Dim request As Net.HttpWebRequest = Net.HttpWebRequest.Create(dstURL.Text)
            response = request.GetResponse
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        Dim reader As New System.IO.StreamReader(response.GetResponseStream)
        Dim whole As String = reader.ReadToEnd
        response.Close()

        Dim pos1 As Integer, pos2 As Integer
        pos1 = InStr(whole, "<strURL>", CompareMethod.Text)
        pos2 = InStr(whole, "</strURL>", CompareMethod.Text)
        If pos1 = 0 Or pos2 = 0 Then
            MsgBox("URL redirect not found in server's response:" & vbCrLf & vbCrLf & _
                   Strings.Left(whole, 100), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' InStr and Mid are 1-based, and 8 is the length of "<strURL>".
        SessionID = Mid(whole, pos1 + 8, pos2 - pos1 - 8)

        '--- Now look for the max upload file size the server provides
        pos1 = InStr(whole, "<intMaxMB>", CompareMethod.Text)
        pos2 = InStr(whole, "</intMaxMB>", CompareMethod.Text)

        Dim MaxMB As Integer

        If pos1 = 0 Or pos2 = 0 Then
            'assume a 16mb limit if we were unable to obtain the limit
            'from the webserver
            MaxMB = 16
        Else
            Try
                ' 10 is the length of "<intMaxMB>". The text is converted to Integer implicitly,
                ' so a non-numeric value throws and falls back to 16.
                MaxMB = Mid(whole, pos1 + 10, pos2 - pos1 - 10)
            Catch ex As Exception
                MaxMB = 16
            End Try

        End If

        ' Each checked file is sent on its own, so the largest of them must fit.
        LargestFileSizeBytes = 0
        For Each item As ListViewItem In FileList.CheckedItems
            If item.Tag > LargestFileSizeBytes Then LargestFileSizeBytes = item.Tag
        Next
        If LargestFileSizeBytes / 1024 / 1024 > MaxMB Then
            If MsgBox("The size of one of your files exceeds the server's maximum upload file size of " & MaxMB & "MB" & vbCrLf & _
                      "Upload failed. More information?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                OpenDocument("http://www.uploadguide.example/drupal/?q=uploadlimits")
            End If
            Exit Sub
        End If

        UploadFilesButton.Visible = False
        btnCancel.Visible = True
        Dim File(1) As TUploadFile

        Dim i As Integer = 0
        For Each item As ListViewItem In FileList.Items
            If item.Checked Then
                If i > UBound(File) Then
                    ReDim Preserve File(i + 100)
                End If
                File(i).SourceFile = item.Text
                i = i + 1
            End If
        Next

        ReDim Preserve File(i - 1)

        Dim strFilePathName As String

        Abort = False

        For Each item As ListViewItem In FileList.Items

            If item.Checked Then

                strFilePathName = item.Text

                item.EnsureVisible()
                item.Selected = True
                statusMain.Text = "Uploading " & File_Name(strFilePathName) & "..."

                ' UploadFile blocks, so Cancel is only handled between files: a click during an
                ' upload is taken after it, and Abort is checked after each file.
                System.Windows.Forms.Application.DoEvents()

                Try
                    ' Files of 150 KB (153600 bytes) or more get the progress dialog. Cancelling
                    ' it throws, which the Catch treats as an abort.
                    Dim showUI As Boolean = FileLen(strFilePathName) >= 153600
                    ' The session URL from the server is the upload address. Credentials are
                    ' empty, and the timeout is 1800000 ms, which is 30 minutes.
                    My.Computer.Network.UploadFile(strFilePathName, SessionID, "", "", showUI, 1800000)

                Catch ex As Exception
                    Abort = True
                    MsgBox(ex.Message)

                End Try
                System.Windows.Forms.Application.DoEvents()

                item.Selected = False
            End If

            If Abort Then
                Exit For
            End If

        Next

        btnCancel.Visible = False
        ' Abort is also True after an upload error, so the browser opens only when every checked
        ' file was sent.
        If Not Abort Then
            Dim objBrowser As New System.Windows.Forms.WebBrowser
            statusMain.Text = "Opening web browser to complete the process..."
            System.Windows.Forms.Application.DoEvents()
            ' The same session URL that received the files is opened to finish the process.
            objBrowser.Navigate(SessionID, True)
            Me.Close()
        Else
            statusMain.Text = "Canceled. "
        End If
        UploadFilesButton.Visible = True
    End Sub

    Public Shared Sub UploadFileInBackground2(ByVal address As String, ByVal fileName As String)

    End Sub

    Public Function File_Name(ByVal FilePathName As String) As String

        Dim intPos As Integer
        Dim strC As String

        ' Scans back to the last slash or backslash. With none, a drive prefix is stripped, so
        ' "C:b.txt" gives "b.txt".
        For intPos = Len(FilePathName) To 1 Step -1

            strC = Mid(FilePathName, intPos, 1)
            If strC = "\" Or strC = "/" Then
                File_Name = Mid(FilePathName, intPos + 1)
                Exit Function
            End If

        Next intPos

        If Mid(FilePathName, 2, 1) = ":" Then
            File_Name = Mid(FilePathName, 3)
        Else
            File_Name = FilePathName
        End If

    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Abort = True
    End Sub

    Private Sub FileList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileList.SelectedIndexChanged

    End Sub

End Class
