' Sends each e-mail row in tblEMailLog marked ReadyToSend_tblEMailLog = 1 and writes the outcome
' back to that row. Settings come first from command-line switches, and the first missing or
' invalid one ends the run with a message. Two connections are then opened from one connection
' string: one streams the pending rows through a reader while the other runs the UPDATE for each
' row. Each row goes to fncSendMail and is retried once with the default sender from
' tlkpLookupVariablesServS when that value is set. Errors are gathered into one returned text, and
' the row count and ID list go back through ByRef arguments.
Option Compare Text

Imports System.Net.Mail
Imports System.Data.SqlClient

Module modLoopThroughEMailLog

    ''' <summary>
    ''' Runs the send loop with throwaway counters and shows only the result text.
    ''' </summary>
    Public Sub TestLoop()
        Dim lEMailCount As Long
        Dim sSendList As String

        lEMailCount = 0
        sSendList = ""

        MsgBox(fncLoopThroughEMailToSend(lEMailCount, sSendList))

    End Sub
    ''' <summary>
    ''' Early exits return a single message before any row is read. Once rows are processed, the
    ''' result is either the success marker or all gathered error lines.
    ''' </summary>
    Public Function fncLoopThroughEMailToSend(ByRef passbacklEMailCount As Long, ByRef passbacksSendList As String) As String
        'sRESULTFlag = *** SUCCESS ***, or error message

        Dim sAllErrors As String = ""

        Dim sResult As String = ""

        Dim sSQLCmd As String
        Dim sSQLCmdUpdate As String

        Dim flagUseHTML As Boolean = False
        Dim flagUseDesktopLoginCredentials As Boolean = False
        Dim flagUseWindowsAuthenticationForSQL As Boolean = False

        Dim sSQLServerName As String = ""
        Dim sSQLDatabaseName As String = ""
        Dim sSQLUsername As String = ""
        Dim sSQLPassword As String = ""

        Dim sSMTPServerAddress As String = ""
        Dim sSMTPPortOrZeroFor25 As String = ""
        Dim sSMTPUserName As String = ""
        Dim sSMTPPassword As String = ""
        Dim sDefaultEMailSendFrom As String = ""

        Dim sTempHolder As String = ""

        Dim lRecordCountUpdate As Long = 0

        Dim sResultFromSMTPSend As String = ""

        Dim sLoginCredentials As String = ""

        Dim lSendLogID As Long

        ' These are reset first so the caller sees zero and an empty list even when a missing
        ' switch ends the function early.
        passbacklEMailCount = 0
        passbacksSendList = ""

        sSQLServerName = fncLookupCommandLineArgument("/SQLServerName=")

        If sSQLServerName = "" Then
            Return "No SQLServerName command line arguement provided as /SQLServerName="
        End If

        subAddToStatusText("SQL Server Name=" & sSQLServerName)

        sSQLDatabaseName = fncLookupCommandLineArgument("/SQLDatabaseName=")
        If sSQLDatabaseName = "" Then
            Return "No SQL Server database name command line arguement provided in /SQLDatabaseName="
        End If
        subAddToStatusText("SQL Database Name=" & sSQLDatabaseName)


        sSMTPServerAddress = fncLookupCommandLineArgument("/SMTPServerAddress=")
        If sSMTPServerAddress = "" Then
            Return "No SMTP Server database name command line arguement provided in /SMTPServerAddress="
        End If
        subAddToStatusText("SMTP Server Address=" & sSMTPServerAddress)


        ' An omitted switch means Windows authentication. Option Compare Text makes the Select
        ' Case ignore case, so "YES" or "true" also match. Any other text, such as "No", selects
        ' SQL authentication, which then requires both /SQLUserName= and /SQLPassword=.
        sTempHolder = fncLookupCommandLineArgument("/UseWindowsAuthenticationForSQL=")
        If sTempHolder = "" Then
            flagUseWindowsAuthenticationForSQL = True
            subAddToStatusText("Using Windows Authentication for SQL set to true-command line switch omitted")
        Else
            Select Case sTempHolder
                Case "Yes", "Y", "y", "yes", "True", "T", "t", "1"
                    flagUseWindowsAuthenticationForSQL = True
                    subAddToStatusText("Using Windows Authentication for SQL = true ")
                Case Else
                    flagUseWindowsAuthenticationForSQL = False
                    subAddToStatusText("Using standard SQL authentication")

                    sSQLUsername = fncLookupCommandLineArgument("/SQLUserName=")
                    If sSQLUsername = "" Then
                        gfErrorsFound = True
                        Return "Using SQL Authentication and no value provided for command line /SQLUserName= provided"
                    Else
                        subAddToStatusText("SQL Username=" & sSQLUsername)
                    End If

                    sSQLPassword = fncLookupCommandLineArgument("/SQLPassword=")
                    If sSQLPassword = "" Then
                        gfErrorsFound = True
                        Return "Using SQL Authentication and no value provided for command line /SQLPassword= provided"
                    Else
                        subAddToStatusText("SQL Password=" & "***********")
                    End If

            End Select
        End If

        ' This uses the same yes-like test, again defaulting to true. When it is false, the SMTP
        ' user name and password both become required.
        sTempHolder = fncLookupCommandLineArgument("/UseWindowsCredentialsForEMail=")
        If sTempHolder = "" Then
            flagUseDesktopLoginCredentials = True
        Else
            Select Case sTempHolder
                Case "Yes", "Y", "y", "yes", "True", "T", "t", "1"
                    flagUseDesktopLoginCredentials = True
                Case Else
                    flagUseDesktopLoginCredentials = False
            End Select
        End If

        subAddToStatusText("Using Windows Credentials for SMTP e-mail=" & flagUseDesktopLoginCredentials.ToString)
        If flagUseDesktopLoginCredentials = False Then

            sSMTPUserName = fncLookupCommandLineArgument("/SMTPUserName=")
            If sSMTPUserName = "" Then
                gfErrorsFound = True
                Return "Windows authentication not used, but no SMTP User name provided in command line as /SMTPUserName="
            Else
                subAddToStatusText("SMTP User Name=" & sSMTPUserName)
            End If

            sSMTPPassword = fncLookupCommandLineArgument("/SMTPPassword=")
            If sSMTPPassword = "" Then
                gfErrorsFound = True
                Return "Windows Credentials used for SMTP, but no SMTP password provided in command line as /SMTPPassword="
            Else
                subAddToStatusText("SMTP Password=" & "***********")
            End If


        End If

        ' An empty or zero port becomes 25. Other numbers are cut to whole numbers: "587.9" gives
        ' "587"; anything else is named and nothing is sent. The value is kept as text and turned
        ' back into an Integer for every send.
        sTempHolder = fncLookupCommandLineArgument("/SMTPPort=")

        If sTempHolder = "" Then
            sSMTPPortOrZeroFor25 = "25"
        Else
            If IsNumeric(sTempHolder) Then
                ' CLng rounds, so "0.4" also counts as zero and becomes 25. "0.6" rounds to 1 and
                ' passes this test, but it is then cut to "0", which fncSendMail still turns into
                ' 25.
                If CLng(sTempHolder) = 0 Then
                    sSMTPPortOrZeroFor25 = "25"
                Else
                    sSMTPPortOrZeroFor25 = Format$(Int(CDbl(sTempHolder)), "0")
                End If
            Else
                gfErrorsFound = True
                Return "The SMTP port provided in command line /SMTPPort= is not a number: " & sTempHolder
            End If

        End If

        ' HTML is off unless the switch is yes-like. This single flag applies to every row sent in
        ' this run.
        sTempHolder = fncLookupCommandLineArgument("/UseHTMLMailFormat=")

        If sTempHolder = "" Then
            flagUseHTML = False
        Else
            Select Case sTempHolder
                Case "Yes", "Y", "y", "yes", "True", "T", "t", "1"
                    flagUseHTML = True
                Case Else
                    flagUseHTML = False
            End Select
        End If


        ' With SQL authentication both the user name and the password were already required above,
        ' so both guards below add their parts.
        If flagUseWindowsAuthenticationForSQL Then
            sLoginCredentials = "Server=" & sSQLServerName & ";" & "Integrated Security=true;Database=" & sSQLDatabaseName
        Else
            sLoginCredentials = "Server=" & sSQLServerName & ";" & "Integrated Security=false;Database=" & sSQLDatabaseName
            If sSQLUsername <> "" Then
                sLoginCredentials = sLoginCredentials & ";" & "UID=" & sSQLUsername
            End If
            If sSQLPassword <> "" Then
                sLoginCredentials = sLoginCredentials & ";" & "PWD=" & sSQLPassword
            End If
        End If


        Dim cnSQLInfo As SqlConnection
        Dim cnSQLInfoForUpdating As SqlConnection

        'these both need to occur outside the loop, or they will cause concurrency issues
        Try
            ' The reader opened below keeps cnSQLInfo busy until it is closed. ADO.NET will not
            ' run another command on such a connection unless MARS is enabled, so the UPDATEs go
            ' through cnSQLInfoForUpdating.
            cnSQLInfo = New SqlConnection(sLoginCredentials)
            cnSQLInfo.Open()
        Catch ex As SqlException
            gfErrorsFound = True
            Return "Could not connect to SQL Database to read log:" & ex.Message
        End Try
        Try
            cnSQLInfoForUpdating = New SqlConnection(sLoginCredentials)
            cnSQLInfoForUpdating.Open()
        Catch ex As SqlException
            cnSQLInfo.Close()
            Return "Could not connect to SQL Database for updating:" & ex.Message
        End Try

        'get default send from address
        sSQLCmd = "SELECT TextValue_LookupVariables" & _
                    " FROM tlkpLookupVariablesServS" & _
                    " WHERE (Variable_LookupVariables = 'EMail Default Send From Address')"

        Dim cmdSQL As SqlCommand

        cmdSQL = New SqlCommand(sSQLCmd, cnSQLInfo)
        ' Only the first row is read. If the variable is absent, the default sender stays empty
        ' and failed sends are not retried.
        Dim rdr As SqlDataReader = cmdSQL.ExecuteReader()

        If rdr.HasRows Then
            rdr.Read()
            sDefaultEMailSendFrom = fncDBNullToZLS(rdr.Item("TextValue_LookupVariables"))
        Else
            sDefaultEMailSendFrom = ""
        End If
        rdr.Close()
        cmdSQL.Dispose()


        sSQLCmd = "SELECT tblEMailLog.*"
        sSQLCmd = sSQLCmd & " FROM tblEMailLog"
        sSQLCmd = sSQLCmd & " WHERE(ReadyToSend_tblEMailLog = 1)"

        cmdSQL = New SqlCommand(sSQLCmd, cnSQLInfo)
        rdr = cmdSQL.ExecuteReader()

        ' The outer loop walks further result sets through NextResult. This single SELECT yields
        ' one result set, so the loop runs once.
        Do
            Do While rdr.Read()
                lSendLogID = CLng(rdr.Item("ID_tblEMailLog"))

                ' The SMTP settings are the same for every row; only the addresses, subject, body
                ' and up to three attachment paths come from the row. The port text is turned into
                ' an Integer on each call.
                sResultFromSMTPSend = fncSendMail(fncDBNullToZLS(rdr.Item("TO_tblEMailLog")), fncDBNullToZLS(rdr.Item("From_tblEMailLog")), fncDBNullToZLS(rdr.Item("CC_tblEMailLog")), fncDBNullToZLS(rdr.Item("BC_tblEMailLog")), fncDBNullToZLS(rdr.Item("Subject_tblEMailLog")), fncDBNullToZLS(rdr.Item("Body_tblEMailLog")), flagUseHTML, sSMTPServerAddress, CInt(sSMTPPortOrZeroFor25), flagUseDesktopLoginCredentials, sSMTPUserName, sSMTPPassword, fncDBNullToZLS(rdr.Item("FileAttachment01_tblEMailLog")), fncDBNullToZLS(rdr.Item("FileAttachment02_tblEMailLog")), fncDBNullToZLS(rdr.Item("FileAttachment03_tblEMailLog")))

                ' Any result other than the exact success text triggers the retry, including the
                ' bad-address result fncSendMail gives after a message has gone out. The retry's
                ' result replaces the first one.
                If sResultFromSMTPSend <> "*** SUCCESS ***" And sDefaultEMailSendFrom <> "" Then
                    'do a second attempt with the backup send from address
                    sResultFromSMTPSend = fncSendMail(fncDBNullToZLS(rdr.Item("TO_tblEMailLog")), sDefaultEMailSendFrom, fncDBNullToZLS(rdr.Item("CC_tblEMailLog")), fncDBNullToZLS(rdr.Item("BC_tblEMailLog")), fncDBNullToZLS(rdr.Item("Subject_tblEMailLog")), fncDBNullToZLS(rdr.Item("Body_tblEMailLog")), flagUseHTML, sSMTPServerAddress, CInt(sSMTPPortOrZeroFor25), flagUseDesktopLoginCredentials, sSMTPUserName, sSMTPPassword, fncDBNullToZLS(rdr.Item("FileAttachment01_tblEMailLog")), fncDBNullToZLS(rdr.Item("FileAttachment02_tblEMailLog")), fncDBNullToZLS(rdr.Item("FileAttachment03_tblEMailLog")))
                End If

                ' The count goes up for every row tried, sent or not. Each list entry is a line
                ' break, the ID, a slash and up to 40 subject characters, so ID 17 gives
                ' "17/Monthly report".
                passbacklEMailCount = passbacklEMailCount + 1
                passbacksSendList = passbacksSendList & vbCrLf & rdr.Item("ID_tblEMailLog") & "/" & Left(fncDBNullToZLS(rdr.Item("Subject_tblEMailLog")), 40)

                If sResultFromSMTPSend = "*** SUCCESS ***" Then
                    sSQLCmdUpdate = "UPDATE tblEMailLog"
                    ' VB converts True to -1, so -1 * flagUseHTML stores 1 for True and 0 for
                    ' False. The time comes from Now on this machine.
                    sSQLCmdUpdate = sSQLCmdUpdate & " SET ReadyToSend_tblEMailLog = 0, Sent_tblEMailLog = 1, SendSuccessful_tblEMailLog = 1, SendResults_tblEMailLog='SENT', ErrorMessages_tblEMailLog=Null, DateTimeSent_tblEMailLog = CONVERT(DATETIME, '" & Format$(Now, "yyyy-MM-dd HH:mm:ss") & "',102), HTMLFormatUsed_tblEMailLog = " & (-1 * flagUseHTML)
                    sSQLCmdUpdate = sSQLCmdUpdate & " WHERE (ID_tblEMailLog = " & lSendLogID.ToString & ")"
                Else
                    sAllErrors = sAllErrors & vbCrLf & "Error with e-mail ID#" & lSendLogID & "/ " & sResultFromSMTPSend

                    sSQLCmdUpdate = "UPDATE tblEMailLog"
                    ' A failed row keeps ReadyToSend_tblEMailLog = 1, so the next run tries it
                    ' again. The error text travels as the @ErrorMessages parameter rather than
                    ' inside the SQL text.
                    sSQLCmdUpdate = sSQLCmdUpdate & " SET ReadyToSend_tblEMailLog = 1, Sent_tblEMailLog = 0, SendSuccessful_tblEMailLog = 0, SendResults_tblEMailLog='FAIL', DateTimeAttempted_tblEMailLog = CONVERT(DATETIME, '" & Format$(Now, "yyyy-MM-dd HH:mm:ss") & "',102), " & " ErrorMessages_tblEMailLog = @ErrorMessages"
                    sSQLCmdUpdate = sSQLCmdUpdate & " WHERE (ID_tblEMailLog = " & lSendLogID.ToString & ")"
                End If

                Try
                    Dim command As New SqlCommand(sSQLCmdUpdate, cnSQLInfoForUpdating)
                    ' The parameter is added on both paths, but the success statement does not
                    ' refer to it.
                    command.Parameters.AddWithValue("@ErrorMessages", sResultFromSMTPSend)

                    lRecordCountUpdate = command.ExecuteNonQuery()
                    ' Anything other than exactly one updated row is noted, and the loop goes on.
                    If lRecordCountUpdate <> 1 Then
                        sAllErrors = sAllErrors & "Unable to update that the e-mail was sent"
                    End If
                    command.Dispose()

                Catch ex As Exception
                    ' A failed write is recorded and the loop moves on to the next row, even
                    ' though that e-mail may already have been sent.
                    sAllErrors = sAllErrors & vbCrLf & "Can't write result to SQL table: " & ex.Message
                End Try

            Loop
        Loop While rdr.NextResult()


        ' Errors during cleanup are added to the result rather than thrown.
        Try
            cnSQLInfoForUpdating.Close()
            rdr.Close()
            cnSQLInfo.Close()
            cmdSQL.Dispose()
        Catch ex As Exception
            sAllErrors = sAllErrors & vbCrLf & ex.Message
        End Try

        If sAllErrors = "" Then
            sResult = "*** SUCCESS ***"
        Else
            sResult = sAllErrors
        End If

        Return sResult
    End Function

End Module
