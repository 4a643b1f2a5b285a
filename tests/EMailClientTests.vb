Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' CometEMailClient.exe run as its users run it, with its switches on the command line, against the
''' SQL Server stand-in (started here on a free port with its own SQLite file) and the SMTP server on
''' port 25 that tests/run starts (Maildir /tmp/comet-mail).
''' </summary>
Public Class EMailClientTests

    Private Shared ReadOnly msExe As String = TestRunner.RepoPath("out/CometEMailClient/CometEMailClient.exe")
    Private Const MailDir As String = "/tmp/comet-mail"

    ''' <summary>With no switches nothing is read, the missing one is named and the exit code is 1.</summary>
    Public Shared Sub TestNoSwitchesNamesTheMissingServer()
        Dim sOutput As String = ""
        Dim iExit As Integer = TestRunner.RunProgram(msExe, "", TestRunner.NewFolder(), sOutput)
        TestRunner.CheckHas(sOutput, "No SQLServerName command line arguement provided as /SQLServerName=")
        TestRunner.Check(iExit = 1, "exit code " & iExit)
    End Sub

    ''' <summary>Starts the SQL Server stand-in on a free port over a new SQLite file in psFolder.</summary>
    Private Shared Function StartSqlServer(psFolder As String, ByRef piPort As Integer) As Process
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        piPort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim p As Process = TestRunner.StartProgram(TestRunner.RepoPath("out/SqlServerStandIn/SqlServerStandIn.exe"), """" & Path.Combine(psFolder, "comet.db") & """ comet secret " & piPort, psFolder)
        TestRunner.CheckHas(p.StandardOutput.ReadLine(), "listening")
        Return p
    End Function

    ''' <summary>Runs one statement through the stand-in with values @p0, @p1 ... and returns its rows.</summary>
    Private Shared Function Sql(piPort As Integer, psSql As String, ParamArray pValues() As Object) As DataTable
        Using cn As New SqlConnection("Server=127.0.0.1," & piPort & ";Database=Comet;UID=comet;PWD=secret;Pooling=false")
            cn.Open()
            Dim cmd As New SqlCommand(psSql, cn)
            For i As Integer = 0 To pValues.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, pValues(i))
            Next
            Dim table As New DataTable
            table.Load(cmd.ExecuteReader())
            Return table
        End Using
    End Function

    Private Shared Sub QueueEMail(piPort As Integer, psTo As String, psFrom As String, psSubject As String, psAttachment1 As String, psAttachment2 As String, Optional psCC As String = "", Optional psBCC As String = "", Optional piReadyToSend As Integer = 1)
        Sql(piPort, "INSERT INTO tblEMailLog (TO_tblEMailLog, From_tblEMailLog, CC_tblEMailLog, BC_tblEMailLog, Subject_tblEMailLog, Body_tblEMailLog, FileAttachment01_tblEMailLog, FileAttachment02_tblEMailLog, ReadyToSend_tblEMailLog) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
            psTo, psFrom, psCC, psBCC, psSubject, "Body of " & psSubject & vbCrLf, psAttachment1, psAttachment2, piReadyToSend)
    End Sub

    Private Shared Function EMailRow(piPort As Integer, piID As Integer) As DataRow
        Return Sql(piPort, "SELECT * FROM tblEMailLog WHERE ID_tblEMailLog = @p0", piID).Rows(0)
    End Function

    ''' <summary>The message in the Maildir with this subject, as stored (headers X-MailFrom, X-RcptTo added).</summary>
    Private Shared Function ReceivedMail(psSubject As String) As String
        For Each sFile As String In Directory.GetFiles(MailDir, "*", SearchOption.AllDirectories)
            Dim sMail As String = File.ReadAllText(sFile)
            If sMail.Contains("Subject: " & psSubject & vbLf) Then Return sMail
        Next
        Throw New Exception("no message """ & psSubject & """ in " & MailDir)
    End Function

    Private Shared Function Tag() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' With the SQL login: the queued rows are sent and written back, the row not queued is left
    ''' alone. A good row goes to every To (split on ';' and ','), CC and BCC address with its
    ''' attachment; a row with no sender, or with a sender that is no e-mail address, goes out on the
    ''' retry from the default sender; a row whose only recipient has no '@' (and no sender) fails on
    ''' the retry too and stays queued with the error.
    ''' </summary>
    Public Shared Sub TestSendsTheQueuedEMailAndWritesEachOutcome()
        Dim sFolder As String = TestRunner.NewFolder()
        Dim iPort As Integer
        Dim pSql As Process = StartSqlServer(sFolder, iPort)
        Try
            Dim sTag As String = Tag()
            Dim sAttachment As String = Path.Combine(sFolder, "report.txt")
            File.WriteAllText(sAttachment, "report " & sTag)
            Sql(iPort, "INSERT INTO tlkpLookupVariablesServS VALUES ('EMail Default Send From Address', @p0)", "default@comet.example")
            QueueEMail(iPort, "a@x.example; b@x.example,c@x.example", "sender@comet.example", "Good " & sTag, sAttachment, "", "cc@x.example", "bcc@x.example")
            QueueEMail(iPort, "nobody", "", "No recipient " & sTag, "", "")
            QueueEMail(iPort, "d@x.example", "", "No sender " & sTag, "", "")
            QueueEMail(iPort, "f@x.example", "Sales Team", "Bad sender " & sTag, "", "")
            QueueEMail(iPort, "e@x.example", "sender@comet.example", "Not queued " & sTag, "", "", piReadyToSend:=0)

            Dim sOutput As String = ""
            Dim iExit As Integer = TestRunner.RunProgram(msExe, "/SQLServerName=127.0.0.1," & iPort & " /SQLDatabaseName=Comet /SMTPServerAddress=127.0.0.1 /UseWindowsAuthenticationForSQL=No /SQLUserName=comet /SQLPassword=secret", sFolder, sOutput)
            TestRunner.CheckHas(sOutput, "E-mails processed=4" & vbLf & "Send list:" & vbCrLf & "1/Good " & sTag & vbCrLf & "2/No recipient " & sTag & vbCrLf & "3/No sender " & sTag & vbCrLf & "4/Bad sender " & sTag & vbLf)
            TestRunner.CheckHas(sOutput, "Error with e-mail ID#2/ Send error :")
            TestRunner.Check(iExit = 1, "exit code " & iExit)

            Dim rowGood As DataRow = EMailRow(iPort, 1)
            TestRunner.Check(rowGood("SendResults_tblEMailLog") = "SENT" AndAlso rowGood("ReadyToSend_tblEMailLog") = 0 AndAlso rowGood("Sent_tblEMailLog") = 1 AndAlso rowGood("HTMLFormatUsed_tblEMailLog") = 0, "row 1 not SENT")
            TestRunner.Check(Not IsDBNull(rowGood("DateTimeSent_tblEMailLog")), "row 1 has no DateTimeSent")
            Dim sGood As String = ReceivedMail("Good " & sTag)
            TestRunner.CheckHas(sGood, "X-RcptTo: a@x.example, b@x.example, c@x.example, cc@x.example, bcc@x.example" & vbLf)
            TestRunner.CheckHas(sGood, "filename=report.txt")
            TestRunner.CheckHas(sGood, Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("report " & sTag)))

            Dim rowFailed As DataRow = EMailRow(iPort, 2)
            TestRunner.Check(rowFailed("SendResults_tblEMailLog") = "FAIL" AndAlso rowFailed("ReadyToSend_tblEMailLog") = 1 AndAlso Not IsDBNull(rowFailed("DateTimeAttempted_tblEMailLog")), "row 2 not FAIL")
            TestRunner.CheckHas(rowFailed("ErrorMessages_tblEMailLog"), "Send error :System.Net.Mail.SmtpException")

            TestRunner.Check(EMailRow(iPort, 3)("SendResults_tblEMailLog") = "SENT", "row 3 not SENT")
            TestRunner.CheckHas(ReceivedMail("No sender " & sTag), "X-MailFrom: default@comet.example" & vbLf)
            TestRunner.Check(EMailRow(iPort, 4)("SendResults_tblEMailLog") = "SENT", "row 4 not SENT")
            TestRunner.CheckHas(ReceivedMail("Bad sender " & sTag), "X-MailFrom: default@comet.example" & vbLf)
            TestRunner.Check(IsDBNull(EMailRow(iPort, 5)("SendResults_tblEMailLog")), "row 5 was sent")
        Finally
            pSql.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Switch rules: a wrong password stops at the connection with SQL Server's message, a missing
    ''' /SQLPassword= or an /SMTPPort= that is not a number is named before anything is read; the
    ''' queued row stays as it was.
    ''' </summary>
    Public Shared Sub TestSqlLoginAndPortErrorsSendNothing()
        Dim sFolder As String = TestRunner.NewFolder()
        Dim iPort As Integer
        Dim pSql As Process = StartSqlServer(sFolder, iPort)
        Try
            QueueEMail(iPort, "a@x.example", "sender@comet.example", "Held " & Tag(), "", "")
            Dim sSwitches As String = "/SQLServerName=127.0.0.1," & iPort & " /SQLDatabaseName=Comet /SMTPServerAddress=127.0.0.1 /UseWindowsAuthenticationForSQL=No /SQLUserName=comet"
            Dim sOutput As String = ""
            Dim iExit As Integer = TestRunner.RunProgram(msExe, sSwitches & " /SQLPassword=wrong", sFolder, sOutput)
            TestRunner.CheckHas(sOutput, "Could not connect to SQL Database to read log:Login failed for user 'comet'.")
            TestRunner.Check(iExit = 1, "exit code " & iExit)

            iExit = TestRunner.RunProgram(msExe, sSwitches, sFolder, sOutput)
            TestRunner.CheckHas(sOutput, "Using SQL Authentication and no value provided for command line /SQLPassword= provided")
            TestRunner.Check(iExit = 1, "exit code " & iExit)

            iExit = TestRunner.RunProgram(msExe, sSwitches & " /SQLPassword=secret /SMTPPort=2S", sFolder, sOutput)
            TestRunner.CheckHas(sOutput, "The SMTP port provided in command line /SMTPPort= is not a number: 2S")
            TestRunner.Check(iExit = 1, "exit code " & iExit)
            TestRunner.Check(IsDBNull(EMailRow(iPort, 1)("SendResults_tblEMailLog")), "the row was touched")
        Finally
            pSql.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' With the Windows sign-in (no /UseWindowsAuthenticationForSQL=: Integrated Security through
    ''' gss-ntlmssp and stubs/WindowsSignIn.txt) and /UseHTMLMailFormat=Yes: the message goes out as
    ''' HTML, HTMLFormatUsed_tblEMailLog records 1, and a missing attachment adds its warning line.
    ''' </summary>
    Public Shared Sub TestWindowsSignInSendsHtmlWithMissingAttachmentWarning()
        Dim sFolder As String = TestRunner.NewFolder()
        Dim iPort As Integer
        Dim pSql As Process = StartSqlServer(sFolder, iPort)
        Try
            Dim sSubject As String = "Html " & Tag()
            Dim sMissing As String = Path.Combine(sFolder, "missing.pdf")
            QueueEMail(iPort, "a@x.example", "sender@comet.example", sSubject, "", sMissing)
            Dim sOutput As String = ""
            Dim iExit As Integer = TestRunner.RunProgram(msExe, "/SQLServerName=127.0.0.1," & iPort & " /SQLDatabaseName=Comet /SMTPServerAddress=127.0.0.1 /UseHTMLMailFormat=Yes", sFolder, sOutput, "NTLM_USER_FILE", TestRunner.RepoPath("stubs/WindowsSignIn.txt"))
            TestRunner.CheckHas(sOutput, "Using Windows Authentication for SQL set to true-command line switch omitted")
            TestRunner.CheckHas(sOutput, "*** SUCCESS ***")
            TestRunner.Check(iExit = 0, "exit code " & iExit)

            Dim row As DataRow = EMailRow(iPort, 1)
            TestRunner.Check(row("SendResults_tblEMailLog") = "SENT" AndAlso row("HTMLFormatUsed_tblEMailLog") = 1, "row not SENT as HTML")
            Dim sMail As String = ReceivedMail(sSubject)
            TestRunner.CheckHas(sMail, "Content-Type: text/html")
            TestRunner.CheckHas(sMail, "Warning: missing Attachment 2:" & sMissing)
        Finally
            pSql.Kill()
        End Try
    End Sub

End Class
