Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.A2JAuthorInterviewUploader.FileUploaderForm
        End Sub

    End Class

End Namespace
