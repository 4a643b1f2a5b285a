<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BrowsePopup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BrowsePopup))
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.txtDropAndDragHere = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.cmdExitApp = New System.Windows.Forms.Button()
        Me.imgQuestionMark = New System.Windows.Forms.PictureBox()
        Me.cmdOpenFile = New System.Windows.Forms.Button()
        CType(Me.imgQuestionMark, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'txtDropAndDragHere
        '
        Me.txtDropAndDragHere.AllowDrop = True
        Me.txtDropAndDragHere.Location = New System.Drawing.Point(12, 41)
        Me.txtDropAndDragHere.Name = "txtDropAndDragHere"
        Me.txtDropAndDragHere.Size = New System.Drawing.Size(451, 20)
        Me.txtDropAndDragHere.TabIndex = 0
        Me.txtDropAndDragHere.Text = "[Drag and drop your file here.  The path will be copied to the clipboard]"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.ForeColor = System.Drawing.Color.Blue
        Me.cmdBrowse.Location = New System.Drawing.Point(12, 7)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(75, 23)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "Browse..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblCopyright.Location = New System.Drawing.Point(239, 23)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(173, 13)
        Me.lblCopyright.TabIndex = 2
        Me.lblCopyright.Text = "[Copyright Filled during Load event]"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblVersion.Location = New System.Drawing.Point(239, 7)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(121, 13)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "[Version filled in on load]"
        '
        'cmdExitApp
        '
        Me.cmdExitApp.ForeColor = System.Drawing.Color.Red
        Me.cmdExitApp.Location = New System.Drawing.Point(420, 4)
        Me.cmdExitApp.Name = "cmdExitApp"
        Me.cmdExitApp.Size = New System.Drawing.Size(43, 23)
        Me.cmdExitApp.TabIndex = 4
        Me.cmdExitApp.Text = "Exit"
        Me.cmdExitApp.UseVisualStyleBackColor = True
        '
        'imgQuestionMark
        '
        Me.imgQuestionMark.Image = CType(resources.GetObject("imgQuestionMark.Image"), System.Drawing.Image)
        Me.imgQuestionMark.Location = New System.Drawing.Point(195, 4)
        Me.imgQuestionMark.Name = "imgQuestionMark"
        Me.imgQuestionMark.Size = New System.Drawing.Size(38, 31)
        Me.imgQuestionMark.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgQuestionMark.TabIndex = 5
        Me.imgQuestionMark.TabStop = False
        '
        'cmdOpenFile
        '
        Me.cmdOpenFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.cmdOpenFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdOpenFile.Location = New System.Drawing.Point(110, 7)
        Me.cmdOpenFile.Name = "cmdOpenFile"
        Me.cmdOpenFile.Size = New System.Drawing.Size(65, 23)
        Me.cmdOpenFile.TabIndex = 6
        Me.cmdOpenFile.Text = "Open File"
        Me.cmdOpenFile.UseVisualStyleBackColor = True
        '
        'BrowsePopup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 67)
        Me.Controls.Add(Me.cmdOpenFile)
        Me.Controls.Add(Me.imgQuestionMark)
        Me.Controls.Add(Me.cmdExitApp)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtDropAndDragHere)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(491, 106)
        Me.MinimumSize = New System.Drawing.Size(491, 106)
        Me.Name = "BrowsePopup"
        Me.Text = "Browse or Drag and Drop Popup"
        Me.TopMost = True
        CType(Me.imgQuestionMark, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtDropAndDragHere As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents cmdExitApp As System.Windows.Forms.Button
    Friend WithEvents imgQuestionMark As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOpenFile As System.Windows.Forms.Button
End Class
