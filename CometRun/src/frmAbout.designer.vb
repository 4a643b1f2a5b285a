<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAbout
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.cmdCloseForm = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblHyperlinkToRallerio = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblDisclaimer = New System.Windows.Forms.Label()
        Me.txtMessages = New System.Windows.Forms.TextBox()
        Me.cmdOpenSettingsFile = New System.Windows.Forms.Button()
        Me.cmdTryToLoadAgain = New System.Windows.Forms.Button()
        Me.cmdOpenLogFile = New System.Windows.Forms.Button()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.SystemColors.Control
        Me.picIcon.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picIcon.Cursor = System.Windows.Forms.Cursors.Default
        Me.picIcon.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picIcon.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picIcon.Image = CType(resources.GetObject("picIcon.Image"), System.Drawing.Image)
        Me.picIcon.Location = New System.Drawing.Point(12, 12)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picIcon.Size = New System.Drawing.Size(160, 159)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picIcon.TabIndex = 8
        Me.picIcon.TabStop = False
        '
        'cmdCloseForm
        '
        Me.cmdCloseForm.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCloseForm.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCloseForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCloseForm.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCloseForm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCloseForm.Location = New System.Drawing.Point(371, 10)
        Me.cmdCloseForm.Name = "cmdCloseForm"
        Me.cmdCloseForm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCloseForm.Size = New System.Drawing.Size(84, 23)
        Me.cmdCloseForm.TabIndex = 7
        Me.cmdCloseForm.Text = "Close"
        Me.cmdCloseForm.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'lblHyperlinkToRallerio
        '
        Me.lblHyperlinkToRallerio.BackColor = System.Drawing.SystemColors.Control
        Me.lblHyperlinkToRallerio.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHyperlinkToRallerio.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHyperlinkToRallerio.ForeColor = System.Drawing.Color.Blue
        Me.lblHyperlinkToRallerio.Location = New System.Drawing.Point(180, 126)
        Me.lblHyperlinkToRallerio.Name = "lblHyperlinkToRallerio"
        Me.lblHyperlinkToRallerio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHyperlinkToRallerio.Size = New System.Drawing.Size(273, 17)
        Me.lblHyperlinkToRallerio.TabIndex = 13
        Me.lblHyperlinkToRallerio.Text = "http://www.examplevendor.example/CometUpdate.html"
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(180, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(185, 36)
        Me.lblTitle.TabIndex = 11
        Me.lblTitle.Text = "Comet™ Rights Licensing Application Loader"
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.SystemColors.Control
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(180, 48)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(183, 50)
        Me.lblVersion.TabIndex = 12
        Me.lblVersion.Text = "[Version filled in by code]"
        '
        'lblDisclaimer
        '
        Me.lblDisclaimer.BackColor = System.Drawing.SystemColors.Control
        Me.lblDisclaimer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDisclaimer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisclaimer.ForeColor = System.Drawing.Color.Black
        Me.lblDisclaimer.Location = New System.Drawing.Point(12, 174)
        Me.lblDisclaimer.Name = "lblDisclaimer"
        Me.lblDisclaimer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDisclaimer.Size = New System.Drawing.Size(168, 77)
        Me.lblDisclaimer.TabIndex = 10
        Me.lblDisclaimer.Text = "© Example Vendor 2001-2020.  All Rights Reserved.  This application is pr" &
    "otected by United States and International copyright law"
        '
        'txtMessages
        '
        Me.txtMessages.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtMessages.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtMessages.Location = New System.Drawing.Point(186, 146)
        Me.txtMessages.Multiline = True
        Me.txtMessages.Name = "txtMessages"
        Me.txtMessages.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessages.Size = New System.Drawing.Size(269, 95)
        Me.txtMessages.TabIndex = 14
        '
        'cmdOpenSettingsFile
        '
        Me.cmdOpenSettingsFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenSettingsFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOpenSettingsFile.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOpenSettingsFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpenSettingsFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOpenSettingsFile.Location = New System.Drawing.Point(371, 39)
        Me.cmdOpenSettingsFile.Name = "cmdOpenSettingsFile"
        Me.cmdOpenSettingsFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOpenSettingsFile.Size = New System.Drawing.Size(84, 23)
        Me.cmdOpenSettingsFile.TabIndex = 15
        Me.cmdOpenSettingsFile.Text = "Settings"
        Me.cmdOpenSettingsFile.UseVisualStyleBackColor = False
        '
        'cmdTryToLoadAgain
        '
        Me.cmdTryToLoadAgain.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTryToLoadAgain.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTryToLoadAgain.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdTryToLoadAgain.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTryToLoadAgain.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTryToLoadAgain.Location = New System.Drawing.Point(371, 97)
        Me.cmdTryToLoadAgain.Name = "cmdTryToLoadAgain"
        Me.cmdTryToLoadAgain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTryToLoadAgain.Size = New System.Drawing.Size(84, 23)
        Me.cmdTryToLoadAgain.TabIndex = 16
        Me.cmdTryToLoadAgain.Text = "Try Again"
        Me.cmdTryToLoadAgain.UseVisualStyleBackColor = False
        '
        'cmdOpenLogFile
        '
        Me.cmdOpenLogFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenLogFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOpenLogFile.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOpenLogFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpenLogFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOpenLogFile.Location = New System.Drawing.Point(371, 68)
        Me.cmdOpenLogFile.Name = "cmdOpenLogFile"
        Me.cmdOpenLogFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOpenLogFile.Size = New System.Drawing.Size(84, 23)
        Me.cmdOpenLogFile.TabIndex = 17
        Me.cmdOpenLogFile.Text = "View Log"
        Me.cmdOpenLogFile.UseVisualStyleBackColor = False
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 253)
        Me.Controls.Add(Me.cmdOpenLogFile)
        Me.Controls.Add(Me.cmdTryToLoadAgain)
        Me.Controls.Add(Me.cmdOpenSettingsFile)
        Me.Controls.Add(Me.txtMessages)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.cmdCloseForm)
        Me.Controls.Add(Me.lblHyperlinkToRallerio)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblDisclaimer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmAbout"
        Me.Text = "Comet Rights Licensing App Loader"
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents picIcon As System.Windows.Forms.PictureBox
    Public WithEvents cmdCloseForm As System.Windows.Forms.Button
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lblHyperlinkToRallerio As System.Windows.Forms.Label
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Public WithEvents lblDisclaimer As System.Windows.Forms.Label
    Friend WithEvents txtMessages As System.Windows.Forms.TextBox
    Public WithEvents cmdOpenSettingsFile As System.Windows.Forms.Button
    Public WithEvents cmdTryToLoadAgain As System.Windows.Forms.Button
    Public WithEvents cmdOpenLogFile As System.Windows.Forms.Button
End Class
