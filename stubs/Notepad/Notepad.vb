' Stand-in for Windows Notepad, the host program that CometRun starts (as Notepad.exe and as
' notepad.exe) to show its settings file and its log. It shows the text file named on its command
' line (backslashes read as slashes) in a window titled with the file name, until it is closed;
' with no file named, an empty Untitled window.
Module Notepad

    Sub Main(args As String())
        Dim sFile As String = String.Join(" ", args).Replace("\", "/")
        Dim sText As String = ""
        If sFile <> "" Then sText = If(File.Exists(sFile), File.ReadAllText(sFile), "Cannot find the file " & sFile)
        Dim frmNotepad As New Form With {.Text = If(sFile = "", "Untitled", Path.GetFileName(sFile)) & " - Notepad", .Size = New Size(640, 400)}
        Dim txtFile As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
            .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9), .Text = sText}
        frmNotepad.Controls.Add(txtFile)
        AddHandler frmNotepad.Shown, Sub() txtFile.Select(0, 0)
        Application.Run(frmNotepad)
    End Sub

End Module
