<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnStart = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblGalleryRoot = New System.Windows.Forms.Label
        Me.txtURI = New System.Windows.Forms.TextBox
        Me.pbProgress = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.folderPicker = New System.Windows.Forms.FolderBrowserDialog
        Me.txtRoot = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnStart.Location = New System.Drawing.Point(577, 72)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(90, 33)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 87)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(38, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Ready"
        '
        'lblGalleryRoot
        '
        Me.lblGalleryRoot.AutoSize = True
        Me.lblGalleryRoot.Location = New System.Drawing.Point(13, 13)
        Me.lblGalleryRoot.Name = "lblGalleryRoot"
        Me.lblGalleryRoot.Size = New System.Drawing.Size(167, 13)
        Me.lblGalleryRoot.TabIndex = 2
        Me.lblGalleryRoot.Text = "Gallery URL (first thumbnail page):"
        '
        'txtURI
        '
        Me.txtURI.Location = New System.Drawing.Point(186, 10)
        Me.txtURI.Name = "txtURI"
        Me.txtURI.Size = New System.Drawing.Size(481, 20)
        Me.txtURI.TabIndex = 3
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 118)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(655, 23)
        Me.pbProgress.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(13, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(167, 23)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Save pictures to:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtRoot
        '
        Me.txtRoot.Location = New System.Drawing.Point(186, 37)
        Me.txtRoot.Name = "txtRoot"
        Me.txtRoot.Size = New System.Drawing.Size(385, 20)
        Me.txtRoot.TabIndex = 13
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(577, 37)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(90, 20)
        Me.btnBrowse.TabIndex = 14
        Me.btnBrowse.Text = "Browse...."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(679, 152)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtRoot)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.txtURI)
        Me.Controls.Add(Me.lblGalleryRoot)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnStart)
        Me.Name = "Form1"
        Me.Text = "SampleGallery.example Mirror Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblGalleryRoot As System.Windows.Forms.Label
    Friend WithEvents txtURI As System.Windows.Forms.TextBox
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents folderPicker As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents txtRoot As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button

End Class
