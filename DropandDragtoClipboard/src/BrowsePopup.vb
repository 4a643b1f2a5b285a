''' <summary>
''' Lets the user pick one file, by dropping it on the text box or by browsing, then copies its full
''' path to the clipboard as text, shows it in the box, and can open it with its associated
''' application. The drop and browse handlers share msLastParentPath, so the next browse starts in
''' the folder of the last file taken. Until a file is taken, browsing falls back to
''' gsDefaultDPToOpenOnBrowse, which the Load handler fills by calling fncSetEXEFilenameGlobals.
''' </summary>
Public Class BrowsePopup
    ''' <summary>
    ''' Parent directory of the last file taken, as returned by fncReturnParentDirBS; empty until
    ''' the first pick or browse.
    ''' </summary>
    Dim msLastParentPath As String

    Private Sub txtDropAndDragHere_DragDrop(sender As Object, e As DragEventArgs) Handles txtDropAndDragHere.DragDrop
        Dim sFiles As String()
        Dim sFile As String
        Dim s As String
        Dim i As Integer

        ' DragEnter grants Copy only when FileDrop data is present, so by the time this runs the
        ' data is a list of file paths.
        sFiles = e.Data.GetData(DataFormats.FileDrop)
        i = sFiles.Count

        ' With three files dropped, for example, the warning shows and only the first non-empty
        ' path is used.
        If i > 1 Then
            MsgBox("At this time, only one file selection is allowed.  Only the first file will be copied", MsgBoxStyle.Exclamation, "Multiple Files Selected")
        End If

        ' Empty entries are skipped, and Exit For stops after the first usable path.
        For Each s In sFiles
            If s <> "" Then
                sFile = s
                Clipboard.SetText(sFile)

                txtDropAndDragHere.Text = sFile

                ' Remembered so the next Browse opens in this file's folder.
                msLastParentPath = fncReturnParentDirBS(sFile)

                Exit For
            End If
        Next

    End Sub

    Private Sub txtDropAndDragHere_DragEnter(sender As Object, e As DragEventArgs) Handles txtDropAndDragHere.DragEnter
        ' Without the Copy effect the cursor shows no-drop and DragDrop never fires, so plain text
        ' or other data is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) = True Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim fd As OpenFileDialog = New OpenFileDialog()
        Dim strFileName As String
        Dim sInitialDirectory As String

        strFileName = ""
        fd.Title = "Open File Dialog"

        ' The first browse before any file is taken uses the startup default and stores it, so
        ' later browses reopen there even if nothing is picked.
        If msLastParentPath <> "" Then
            sInitialDirectory = msLastParentPath
        Else
            sInitialDirectory = gsDefaultDPToOpenOnBrowse
            msLastParentPath = sInitialDirectory
        End If

        fd.InitialDirectory = sInitialDirectory
        fd.Multiselect = False
        fd.Filter = "All files (*.*)|*.*|All files (*.*)|*.*"
        ' FilterIndex counts from 1, so 2 selects the second of the two identical entries.
        fd.FilterIndex = 2
        fd.RestoreDirectory = True
        If fd.ShowDialog() = DialogResult.OK Then
            strFileName = fd.FileName
            If strFileName <> "" Then
                Clipboard.SetText(strFileName)

                txtDropAndDragHere.Text = strFileName

                msLastParentPath = fncReturnParentDirBS(strFileName)
            End If
        End If
        fd.Dispose()

    End Sub

    Private Sub BrowsePopup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sMessage As String

        lblVersion.Text = "Release " & fncReturnVersion()
        lblCopyright.Text = My.Application.Info.Copyright

        sMessage = fncSetEXEFilenameGlobals()
        ' The function returns SUCCESS or an exception message; on a message the form still loads,
        ' possibly with an empty default folder.
        If sMessage <> SUCCESS Then
            MessageBox.Show(sMessage, "Error setting path variables")
        End If

    End Sub

    Private Sub cmdExitApp_Click(sender As Object, e As EventArgs) Handles cmdExitApp.Click
        Application.Exit()
    End Sub

    Private Sub imgQuestionMark_Click(sender As Object, e As EventArgs) Handles imgQuestionMark.Click
        Dim sMessage As String

        sMessage = "Drop and drag a file into the box, or browse and select a file to put the path and filename in the clipboard. " &
                    "To copy the path into Comet, click the mouse where you want the path to go and select Edit Paste or " &
                    "CTRL-V or click the Paste icon on the toolbar."

        MsgBox(sMessage, MsgBoxStyle.Information, "How to copy Results")
    End Sub

    Private Sub cmdOpenFile_Click(sender As Object, e As EventArgs) Handles cmdOpenFile.Click
        Dim Message As String

        ' Works from the box's current text, not the clipboard.
        If fncNullOrZLSOrEmpty(txtDropAndDragHere.Text) Then
            MsgBox("Drop and drag a file into the box, or browse and select a file to put the path and filename in the clipboard", MsgBoxStyle.Exclamation, "No File Selected")
            Exit Sub
        End If

        If fncDoesFileExist(txtDropAndDragHere.Text) <> SUCCESS Then
            MsgBox("The file does not exist", MsgBoxStyle.Exclamation, "File does not exist")
            Exit Sub
        End If

        Try
            ' Opens the file with its associated application. A missing association or a launch
            ' failure lands in the Catch. Mono opens no document itself (it stops before calling
            ' the desktop's xdg-open), so on Unix xdg-open is started with the file, and reports a
            ' missing association itself.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' The quotes keep a path containing spaces as a single argument.
                Process.Start("xdg-open", """" & txtDropAndDragHere.Text & """")
            Else
                Process.Start(txtDropAndDragHere.Text)
            End If
        Catch Ex As Exception
            Message = "Could not open file: " & Ex.Message
            MsgBox(Message, MsgBoxStyle.Exclamation, "File open Error")
        End Try


    End Sub
End Class
