<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileUploaderForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileUploaderForm))
        Me.UploadFilesButton = New System.Windows.Forms.Button
        Me.dstURL = New System.Windows.Forms.Label
        Me.FileList = New System.Windows.Forms.ListView
        Me.File = New System.Windows.Forms.ColumnHeader
        Me.Bytes = New System.Windows.Forms.ColumnHeader
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.statusMain = New System.Windows.Forms.ToolStripStatusLabel
        Me.statusTotal = New System.Windows.Forms.ToolStripStatusLabel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.MB = New System.Windows.Forms.ColumnHeader
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UploadFilesButton
        '
        Me.UploadFilesButton.Location = New System.Drawing.Point(172, 308)
        Me.UploadFilesButton.Name = "UploadFilesButton"
        Me.UploadFilesButton.Size = New System.Drawing.Size(219, 47)
        Me.UploadFilesButton.TabIndex = 0
        Me.UploadFilesButton.Text = "Upload files"
        Me.UploadFilesButton.UseVisualStyleBackColor = True
        '
        'dstURL
        '
        Me.dstURL.AutoSize = True
        Me.dstURL.Location = New System.Drawing.Point(12, 360)
        Me.dstURL.Name = "dstURL"
        Me.dstURL.Size = New System.Drawing.Size(95, 13)
        Me.dstURL.TabIndex = 1
        Me.dstURL.Text = "Upload destination"
        '
        'FileList
        '
        Me.FileList.CheckBoxes = True
        Me.FileList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.File, Me.Bytes, Me.MB})
        Me.FileList.Location = New System.Drawing.Point(15, 12)
        Me.FileList.Name = "FileList"
        Me.FileList.Size = New System.Drawing.Size(522, 290)
        Me.FileList.TabIndex = 3
        Me.FileList.UseCompatibleStateImageBehavior = False
        Me.FileList.View = System.Windows.Forms.View.Details
        '
        'File
        '
        Me.File.Text = "File"
        Me.File.Width = 381
        '
        'Bytes
        '
        Me.Bytes.Text = "Size"
        Me.Bytes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Bytes.Width = 72
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusMain, Me.statusTotal})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 382)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(549, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'statusMain
        '
        Me.statusMain.Name = "statusMain"
        Me.statusMain.Size = New System.Drawing.Size(521, 17)
        Me.statusMain.Spring = True
        Me.statusMain.Text = "status"
        Me.statusMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'statusTotal
        '
        Me.statusTotal.Name = "statusTotal"
        Me.statusTotal.Size = New System.Drawing.Size(13, 17)
        Me.statusTotal.Text = "0"
        Me.statusTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(172, 308)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(219, 47)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'MB
        '
        Me.MB.Text = "MB"
        Me.MB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FileUploaderForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 404)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.FileList)
        Me.Controls.Add(Me.dstURL)
        Me.Controls.Add(Me.UploadFilesButton)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FileUploaderForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "A2J Author Interview Uploader"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UploadFilesButton As System.Windows.Forms.Button
    Friend WithEvents dstURL As System.Windows.Forms.Label
    Friend WithEvents FileList As System.Windows.Forms.ListView
    Friend WithEvents File As System.Windows.Forms.ColumnHeader
    Friend WithEvents Bytes As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statusMain As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents statusTotal As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MB As System.Windows.Forms.ColumnHeader
End Class
