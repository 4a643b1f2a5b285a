Option Compare Text
Option Explicit On
Module modMiscVBDotNet
    ''' <summary>
    ''' Treats DBNull, Nothing and any value whose text is empty as empty. Text made only of spaces
    ''' is not empty and returns False.
    ''' </summary>
    Public Function fncNullOrZLSOREmpty(pvValue As Object) As Boolean
        'Checks not NULL, Zero Length String(ZLS), or Empty String

        Try
            ' DBNull.Value.Equals(Nothing) is False, so Nothing goes on to ToString, throws, and
            ' the Catch returns True.
            If DBNull.Value.Equals(pvValue) Then
                fncNullOrZLSOREmpty = True
            Else
                If pvValue.ToString = "" Then
                    fncNullOrZLSOREmpty = True
                Else
                    fncNullOrZLSOREmpty = False
                End If
            End If
        Catch
            fncNullOrZLSOREmpty = True
        End Try

    End Function

    Public Function fncDBNullToZLS(pvValue As Object) As String
        'Sets a DBNull.Value or Empty String to a Zero Length String (ZLS)

        Try
            If DBNull.Value.Equals(pvValue) Then
                fncDBNullToZLS = ""
            Else
                ' Nothing throws here, and the Catch turns it into "".
                fncDBNullToZLS = pvValue.ToString
            End If
        Catch
            fncDBNullToZLS = ""
        End Try

    End Function

    Public Function fncReturnVersion() As String

        fncReturnVersion = "Release " + My.Application.Info.Version.Major.ToString + "." + My.Application.Info.Version.Minor.ToString


    End Function

    Public Function fncDoesFileExist(psDPFE As String) As String
        'Returns success string when file exists or error message if it does not.

        If psDPFE = "" Then
            fncDoesFileExist = "No filename passed in fncDoesFileExist"
            Exit Function
        End If
        Try
            ' Callers must compare against the exact "*** SUCCESS ***" text. Any other string is a
            ' failure message. Nothing for psDPFE equals "" in VB, so it gets the no-filename
            ' message.
            If System.IO.File.Exists(psDPFE) Then
                fncDoesFileExist = "*** SUCCESS ***"
            Else
                fncDoesFileExist = "File does not exist"
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Problem checking if file exists")
            fncDoesFileExist = "Failure on fncDoesFileExist: " & ex.Message
            Exit Function
        End Try
    End Function

    Public Function fncDoesFolderExist(psDP As String) As String
        'Returns success string when folder exists or error message if it does not.

        If psDP = "" Then
            fncDoesFolderExist = "No folder passed in fncDoesFolderExist"
            Exit Function
        End If
        Try
            ' Success is the same "*** SUCCESS ***" text as the file check, so one comparison
            ' serves both.
            If System.IO.Directory.Exists(psDP) Then
                fncDoesFolderExist = "*** SUCCESS ***"
            Else
                fncDoesFolderExist = "File does not exist"
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Problem checking if file exists")
            fncDoesFolderExist = "Failure on fncDoesFolderExist"
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Splits psText on either delimiter. Index 0 only sets plCount to the number of entries; index n
    ''' returns entry n trimmed, or "" for an empty entry or an index past the end.
    ''' </summary>
    Public Function fncParseUpCharacterDelimitedString(ByVal plIndex As Long, ByRef plCount As Long, ByVal psText As String, ByVal psDelimiter1 As String, ByVal psDelimiter2 As String) As String
        Dim sEntries() As String = Split(Replace(psText, psDelimiter2, psDelimiter1), psDelimiter1)

        plCount = sEntries.Length
        If plIndex < 1 Or plIndex > sEntries.Length Then
            Return ""
        End If
        Return Trim(sEntries(CInt(plIndex) - 1))
    End Function
End Module
