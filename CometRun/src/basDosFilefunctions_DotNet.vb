Option Compare Text
Option Explicit On
Option Infer On

''*********************************************************************************************************************
''* IMPORTS
Imports System.IO

Module basDosFilefunctions_DotNet
''***********************************************************************************************
''* fncReturnParentDirBS
''*
''*
''***********************************************************************************************
Public Function fncReturnParentDirBS(ByVal psDP_Or_psDPFE As String) As String
    On Error GoTo ErrorHandler
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'By strings manipulation, retrieve the parent directory of the one passed in. A bit more complicated
    '  than you'd think, especially concerning Windows' root directories.
    'Last modified: 10/20/2008
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Dim sWork As String

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'If the string is already backslash terminated, there's usually no work to do, except if root
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If basMiscVB_DotNet.fncNullOrZLSOrEmpty(psDP_Or_psDPFE) = True Then
        fncReturnParentDirBS = ""
        GoTo PROC_EXIT
    End If
    ' A bare drive such as "C:" gets its backslash so it stands for the root "C:\".
    If Right$(psDP_Or_psDPFE, 1) = ":" Then
        fncReturnParentDirBS = psDP_Or_psDPFE & "\"
        GoTo PROC_EXIT

    ElseIf Right$(psDP_Or_psDPFE, 1) = "\" Then
        ' A path already ending in a backslash is returned as it is, not its parent.
        fncReturnParentDirBS = psDP_Or_psDPFE
        GoTo PROC_EXIT
    End If

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Not terminated ... get to work, letting the string shorten itself
    '  All of these VB string functions work with both file and directory names. Works fine to
    '  have a directory return in place of the file here
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    sWork = psDP_Or_psDPFE
    ' With no backslash or slash in the input this loop empties the string, and Left$ with length -1
    ' raises, so the handler returns "". For example, "C:\Data\a.txt" gives "C:\Data\", "/data/a.txt"
    ' (a path as Mono gives it) gives "/data/", and "\\server" shrinks to "\\" and is then rebuilt as "\\server\".
    Do While Right$(sWork, 1) <> "\" And Right$(sWork, 1) <> "/"
        sWork = Left$(sWork, Len(sWork) - 1)
    Loop
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'A last root check
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If sWork = "\\" Then sWork = psDP_Or_psDPFE & "\"
    fncReturnParentDirBS = sWork
PROC_EXIT:
    Exit Function
ErrorHandler:
    fncReturnParentDirBS = ""
    Resume PROC_EXIT
End Function
''***********************************************************************************************
''* fncExtractDrivePathFromDPFE
''*
''*
''***********************************************************************************************
Public Function fncExtractDrivePathFromDPFE(ByVal psDPFE As String, ByVal pfExtractFileExt As Boolean) As String
    On Error GoTo ErrorHandler
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'From a full path and filename, isolate the path part from the filename. If your value passed is a
    '  directory without a backslash at the end, you'll get one back for your trouble.
    'One check for host-named paths not working assuming unmapped drive letter ... no SAMBA checks/tests
    'UPDATED: 03/11/2020 - fix regression bug
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Dim iCounter As Integer, iBackslashLoc As Integer
    Dim sOneChar As String, sWork As String

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Error trapping
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If Len(psDPFE) < 3 Then
        ' Inputs shorter than three characters, "" included, come back unchanged.
        fncExtractDrivePathFromDPFE = psDPFE
        GoTo PROC_EXIT
    End If
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Trim down anything at the end of the passed string until there's a single backslash
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If Right$(psDPFE, 1) = "\" Then
        ' A single trailing backslash is dropped and the result returned at once, so "C:\Data\"
        ' gives "C:\Data". A drive root such as "C:\" and doubled trailing backslashes reach the
        ' loop below, and a drive root keeps its backslash there.
        If Mid$(psDPFE, Len(psDPFE) - 1, 1) <> "\" And Mid$(psDPFE, Len(psDPFE) - 1, 1) <> ":" Then
            fncExtractDrivePathFromDPFE = Left$(psDPFE, Len(psDPFE) - 1)
            GoTo PROC_EXIT
        End If
    End If
    ' psDPFE is ByVal, so this trimming changes only the local copy.
    Do While Right$(psDPFE, 1) = "\"
        psDPFE = Left$(psDPFE, Len(psDPFE) - 1)
    Loop
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Was passed only a drive letter and colon ...
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If Right$(psDPFE, 1) = ":" Then
        fncExtractDrivePathFromDPFE = psDPFE & "\"
        GoTo PROC_EXIT
    End If
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Starting at the back, look for the first \ ... grab everything before it
    '  Deal with any errors
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    For iCounter = Len(psDPFE) To 1 Step -1
        sOneChar = Mid$(psDPFE, iCounter, 1)
        ' A colon met before any backslash, as in "C:file.txt", makes the result this message text
        ' rather than "", so callers can't spot a failure by an empty return.
        If sOneChar = ":" Then
            fncExtractDrivePathFromDPFE = "There is an error in fncExtractDrivePathFromDPFE:" & _
                "the value passed does not have a final backslash. " & psDPFE
            GoTo PROC_EXIT
        ElseIf sOneChar = "\" Then
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'Ended a backslash; fetch
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Exit For
        End If
    Next
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Depending on the passed flag, either lop off the extension after the final backslash or not
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Select Case pfExtractFileExt
        Case False
            ' If neither a backslash nor a colon was found, iCounter ends at 0 and Left$ with -1
            ' raises, so the handler shows a message box and returns "". For example,
            ' "C:\Data\a.txt" gives "C:\Data".
            sWork = Left$(psDPFE, iCounter - 1)

        Case True
            ' With the flag set, this returns the whole file name after the last backslash, such
            ' as "a.txt". With no backslash, iCounter is 0 and the whole string comes back.
            fncExtractDrivePathFromDPFE = Right$(psDPFE, Len(psDPFE) - iCounter)
            GoTo PROC_EXIT

        Case Else

    End Select
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Quick root directory check; added trailing backslash in this case (of whatever it is, assume ok)
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If Right$(sWork, 1) = ":" Then
        fncExtractDrivePathFromDPFE = sWork & "\"
    Else
        fncExtractDrivePathFromDPFE = sWork
    End If

PROC_EXIT:
    Exit Function

ErrorHandler:
    MsgBox(Err.Description & " in function fncExtractDrivePathFromDPFE", vbExclamation Or MsgBoxStyle.ApplicationModal, "Problem working with path")
    fncExtractDrivePathFromDPFE = ""
    Resume PROC_EXIT
End Function
''***********************************************************************************************
''* fncDoesFileExist
''*
''* Asks whether a file exists and is accessible at that location with the passed user account.
''***********************************************************************************************
Public Function fncDoesFileExist(ByVal psDPFE As String) As String

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Make sure there's data
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If psDPFE = "" Then fncDoesFileExist = "No filename passed in fncDoesFileExist" : Exit Function
    Try
        ' Callers test for this exact text; any other return, including a failure message, means
        ' not found.
        If File.Exists(psDPFE) Then
            fncDoesFileExist = "** SUCCESS **"
        Else
            fncDoesFileExist = "File does not exist"
        End If

    Catch ex As Exception

        MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.ApplicationModal, "Problem checking if file exists")
        fncDoesFileExist = "Failure on fncDoesFileExist: " & ex.Message
    End Try
End Function
''***********************************************************************************************
''* fncDoesFolderExist
''*
''* Ask whether a folder exists successfully from the current user account
''***********************************************************************************************
Public Function fncDoesFolderExist(ByVal psDP As String) As String

    ' In VB a Nothing string equals "", so a null path also takes this early exit.
    If psDP = "" Then fncDoesFolderExist = "No folder passed in fncDoesFolderExist" : Exit Function
    Try
        If Directory.Exists(psDP) Then
            fncDoesFolderExist = "** SUCCESS **"
        Else
            ' A missing folder returns the same text as a missing file, so only "** SUCCESS **"
            ' means the folder exists.
            fncDoesFolderExist = "File does not exist"
        End If

    Catch ex As Exception

        MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.ApplicationModal, "Problem checking if file exists")
        fncDoesFolderExist = "Failure on fncDoesFolderExist"
    End Try
End Function
''***********************************************************************************************
''* fncExtractFEFromDPFE
''*
''* Strips at least the path from a passed "X:\Something.ext", if not the extension, too.
''* Doesn't handle Windows 'root' issue which basically forces you to input w/ the colon and slash
''***********************************************************************************************
Public Function fncExtractFEFromDPFE(ByVal psFilename As String, ByVal pfHideExtension As Boolean) As String
    On Error GoTo ErrorHandler

    Dim iCounter As Integer, iPeriodLoc As Integer, iBackslashLoc As Integer
    Dim iBackslashTake As Integer
    Dim sOneChar As String, sWork As String, bFlag As Boolean

    If psFilename = "" Then fncExtractFEFromDPFE = "" : Exit Function

    sWork = psFilename
    ' Scanning backward stops at the last backslash, so a period in a folder name is never taken
    ' for the extension. bFlag keeps only the last period of the file name.
    For iCounter = Len(sWork) To 1 Step -1
        sOneChar = Mid$(sWork, iCounter, 1)
        If bFlag = False Then
            If sOneChar = "." Then
                iPeriodLoc = iCounter
                iBackslashTake = Len(sWork) - iCounter + 1
                bFlag = True
            End If
        End If
        If sOneChar = "\" Then
            iBackslashLoc = iCounter
            Exit For
        End If
    Next

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'We know if the value is yay return Or nay
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    If pfHideExtension = False Then
        ' With no backslash, iBackslashLoc stays 0 and the whole input is returned.
        fncExtractFEFromDPFE = Mid$(sWork, iBackslashLoc + 1)
    Else
        ' For example, "C:\Data\a.b.txt" (15 characters) has its last period at 12 (iBackslashTake
        ' 4) and its backslash at 8, so Mid$(…, 9, 15 - 4 - 8) gives "a.b". With no period,
        ' iBackslashTake is 0 and the whole name is kept.
        fncExtractFEFromDPFE = Mid$(sWork, iBackslashLoc + 1, Len(sWork) - iBackslashTake - iBackslashLoc)
    End If
PROC_EXIT:
    Exit Function

ErrorHandler:
    fncExtractFEFromDPFE = ""
    Resume PROC_EXIT

End Function
''***********************************************************************************************
''* fncExtractFileNameFromFE
''* Just goes through to end of course, whether or not "." exists
''***********************************************************************************************
Public Function fncExtractFileNameFromFE(ByVal psFileExtension As String) As String

    Dim iCounter As Integer
    If Trim$(psFileExtension) = "" Then fncExtractFileNameFromFE = "" : Exit Function

    For iCounter = Len(psFileExtension) To 1 Step -1
        ' Returns the trimmed text before the last period, so "report.v2.txt" gives "report.v2". A
        ' name with no period falls through to "".
        If Mid$(psFileExtension, iCounter, 1) = "." Then fncExtractFileNameFromFE = Trim$(Left$(psFileExtension, iCounter - 1)) : Exit Function
    Next

    fncExtractFileNameFromFE = ""

End Function


''**********************************************************************************************************************
'' subOpenNotepad
''
''
'' Called by: All over, string really
''**********************************************************************************************************************
Public Sub subOpenNotepad(ByRef psDPFEOfTextFile As String)

    Dim lngResults As Integer
    On Error GoTo procErr


    ' Shell returns without waiting for Notepad to close.
    lngResults = Shell("Notepad.exe " & psDPFEOfTextFile, vbNormalFocus)
    '*******************************************************************************************************************
    '* formal exit rtne
    '*******************************************************************************************************************
procExit:
    Exit Sub
    '*******************************************************************************************************************
    '* formal error rtne
    '*******************************************************************************************************************
procErr:
    MsgBox(Err.Description & " in subOpenNotepad")
    Resume procExit
End Sub
''***********************************************************************************************
''* fncCreateTextFile
''*
''*
''***********************************************************************************************
Public Function fncCreateTextFile(ByRef psOutputDPFE As String, ByRef psContents As String, ByRef pfOpenNotepadOnCompletion As Boolean) As String

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Does the text file
    'UPDATED: 03/17/2020
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Was accused of being duped once by PRINTLN() failing when passed a zero-length or null string
    '  previous to this empirical observation, constantly made sure a string had SOMETHING in it before
    '  the subroutine was called. In the later .NET version, there might be some work around.
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    On Error GoTo PROC_ERR

    ' psContents is ByRef, so the caller's own empty or null string is replaced by a single space.
    If basMiscVB_DotNet.fncNullOrZLSOrEmpty(psContents) = True Then psContents = " "
    If psOutputDPFE = "" Then fncCreateTextFile = "No Output Filspec Passed" : Exit Function
    ' Only the exact "** SUCCESS **" text counts as found. Any other reply, including a failure
    ' message, skips the delete and leaves FileOpen to overwrite the file or fail.
    If fncDoesFileExist(psOutputDPFE) = "** SUCCESS **" Then Kill(psOutputDPFE)

    Dim iFH As Integer
    iFH = FreeFile()
    FileOpen(iFH, psOutputDPFE, OpenMode.Output)
    ' PrintLine writes a line terminator after the contents.
    PrintLine(iFH, psContents)
    FileClose(iFH)
    ' Notepad is started only after FileClose, so it reads the finished text.
    If pfOpenNotepadOnCompletion = True Then Shell("notepad.exe " & psOutputDPFE, vbNormalFocus)

    fncCreateTextFile = "** SUCCESS **"
PROC_EXIT:
    Exit Function

PROC_ERR:
    ' Errors come back as text and are never raised, so callers must compare against "** SUCCESS
    ' **".
    fncCreateTextFile = Err.Description & " in " & "fncCreateTextFile"
    Resume PROC_EXIT

End Function


''***********************************************************************************************
''* fncCleanUpFilename
''*
''* Copied from basDBUtilityFunctions
''***********************************************************************************************
Public Function fncCleanUpFilename(ByVal psDirtyString As String) As String

    Dim sTemp As String, iCounter As Integer
    Dim sOneChar As String
    Dim iASCII As Integer
    sTemp = ""

    If basMiscVB_DotNet.fncNullOrZLSOrEmpty(psDirtyString) Then fncCleanUpFilename = "" : Exit Function


    With psDirtyString
        If .Equals("") Then fncCleanUpFilename = Right(Format(Now(), "YYMMDDHHMMSS"), 64) : Exit Function


        For iCounter = 1 To Len(psDirtyString)
            sOneChar = Mid(psDirtyString, iCounter, 1)
            iASCII = Asc(sOneChar)
            ' Only ASCII digits and letters survive. Every other character, periods and non-ASCII
            ' ones included, becomes a space, so "a/b:c" gives "a b c" and the length is unchanged
            ' before the cut.
            If (iASCII >= 48 And iASCII <= 57) Or (iASCII >= 65 And iASCII <= 90) Or (iASCII >= 97 And iASCII <= 122) Then
                sTemp = sTemp & sOneChar
            Else
                sTemp = sTemp & " "
            End If
        Next
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Some filename area
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If sTemp = "" Then fncCleanUpFilename = Right(Format(Now(), "YYMMDDHHMMSS"), 64) : Exit Function  ' standard filename max
        ' Input longer than 64 characters is cut to its first 64.
        fncCleanUpFilename = Left(sTemp, 64)
        Exit Function

    End With
End Function


''***********************************************************************************************
''* fncDosFileCopy
''*
''* Copies a file over any file of the same name at the destination. With pfVerify set, the copy
''* must also have the source's size, like the DOS copy /V switch.
''***********************************************************************************************
Public Function fncDosFileCopy(ByVal psSourceDPFE As String, ByVal psDestinationDPFE As String, ByVal pfVerify As Boolean) As String
    Try
        File.Copy(psSourceDPFE, psDestinationDPFE, True)
        If pfVerify Then
            If New FileInfo(psDestinationDPFE).Length <> New FileInfo(psSourceDPFE).Length Then
                Return "The copy of " & psSourceDPFE & " to " & psDestinationDPFE & " is not complete"
            End If
        End If
        Return "** SUCCESS **"
    Catch ex As Exception
        Return ex.Message
    End Try
End Function


End Module
