' Looks up a command-line switch by its prefix and returns the trimmed text after it. Option
' Compare Text makes the prefix match ignore case. A second routine scans for /input= and shows
' the value it finds in a message box.
Option Compare Text

Imports System.Data.SqlClient

Module modCommandLineParse

    'verify Command line arguement
    Public Function fncLookupCommandLineArgument(ByVal psArgument As String) As String
        'pass in argument like /input=, /? or /help=

        Dim s As String

        If psArgument = "" Then
            Return ""
        End If

        Try
            For Each s In My.Application.CommandLineArgs
                ' The first argument that starts with the prefix wins, so later duplicates are
                ' ignored. An absent switch gives an empty string.
                If Left(s, Len(psArgument)) = psArgument Then
                    Return Trim(Mid(s, Len(psArgument) + 1))
                End If
            Next

            Return ""
        Catch ex As Exception
            Return ex.ToString
        End Try
    End Function
    Private Sub ParseCommandLineArgs()

        Dim findString = "/input="
        Dim inputName = ""

        ' Find the command line parameter
        For Each arg As String In My.Application.CommandLineArgs
            If arg.ToLower().StartsWith(findString) Then inputName = arg.Remove(0, findString.Length)
        Next

        ' Do something with the parameter
        If inputName = "" Then
            MsgBox("No input name")
        Else
            MsgBox("Input name: " & inputName)
        End If
    End Sub

End Module
