Option Compare Text

''' <summary>
''' Start of CometEMailClient.exe. Sends the queued e-mail, writes each status line to the console
''' and ends with exit code 0 only when every row went out.
''' </summary>
Module modMain

    ''' <summary>
    ''' Set by modLoopThroughEMailLog when a switch is missing or the log can't be read.
    ''' </summary>
    Public gfErrorsFound As Boolean

    Public Sub subAddToStatusText(ByVal psText As String)
        Console.WriteLine(psText)
    End Sub

    Public Sub Main()
        Dim lEMailCount As Long = 0
        Dim sSendList As String = ""
        Dim sResult As String

        sResult = fncLoopThroughEMailToSend(lEMailCount, sSendList)

        subAddToStatusText("E-mails processed=" & lEMailCount)
        subAddToStatusText("Send list:" & sSendList)
        subAddToStatusText(sResult)

        If sResult = "*** SUCCESS ***" And gfErrorsFound = False Then
            Environment.ExitCode = 0
        Else
            Environment.ExitCode = 1
        End If
    End Sub

End Module
