' These test routines send one fixed message each so that mail settings can be checked by hand.
' The first two build a MailMessage and an SmtpClient on port 587 with SSL, and differ only in
' credentials: one asks the user for a password, the other uses the logged-on Windows user's
' default network credentials. The third calls fncSendMail twice instead and shows each returned
' string. All of them wait on input or message boxes, so they need a user at the screen.
Imports System.Net
Imports System.Net.Mail
Imports System.IO
Module modTestCode

    Public Sub SendMailTesterSMTP()
        Dim strTo As String = "recipient@mail.example"
        Dim strFrom As String = "sender@company.example"
        Dim strSubject As String = "This is the Subject-Office365"
        Dim strBody As String = "This is the body-Office365"

        ' The four-argument constructor takes sender, recipient, subject and body in that order.
        Dim MyMailMessage As New MailMessage(strFrom, strTo, strSubject, strBody)

        'Change the address and port number accordingly to your SMTP provider.


        Dim SMTPClientMark As New SmtpClient("smtp.office365.com", 587)

        '-----------------------------------------------------------------------------
        ' Read the password
        '-----------------------------------------------------------------------------
        Dim strPassword As String = InputBox("What is the SMTP Server password for sender@company.example", "ENTER SMTP Server Password")
        '-----------------------------------------------------------------------------

        'Change the username and password according to your own credentials.
        SMTPClientMark.EnableSsl = True

        ' If the password box is cancelled, InputBox gives an empty string, and that empty string
        ' is still passed here as the password.
        SMTPClientMark.Credentials = New NetworkCredential("Sender@company.example", strPassword)

        ' Network delivery hands the message straight to the named host instead of writing it to a
        ' pickup folder.
        SMTPClientMark.DeliveryMethod = SmtpDeliveryMethod.Network

        ' Send blocks until the server accepts or fails. On failure the whole exception text is
        ' shown, and Exit Sub skips the success messages below.
        Try
            Console.WriteLine("Sending message now")
            SMTPClientMark.Send(MyMailMessage)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try

        Console.WriteLine("Your message was sucessfully sent.")
        MsgBox("Your message was sucessfully sent.")

    End Sub

    Public Sub SendMailTesterExchangeServer()
        Dim strTo As String = "exchuser@corp.example"
        Dim strFrom As String = "exchuser@corp.example"
        Dim strSubject As String = "This is the Subject-Exchange Server"
        Dim strBody As String = "This is the body-Exchange Server"

        '-----------------------------------------------------------------------------

        Dim MyMailMessage As New MailMessage(strFrom, strTo, strSubject, strBody)

        'Change the address and port number accordingly to your SMTP provider.

        Dim SMTPClientMark As New SmtpClient("mailhost.example", 587)

        'Change the username and password according to your own credentials.
        SMTPClientMark.Credentials = CredentialCache.DefaultNetworkCredentials
        ' The default credentials carry the current Windows account, which is why this routine has
        ' no password prompt.
        SMTPClientMark.EnableSsl = True
        SMTPClientMark.DeliveryMethod = SmtpDeliveryMethod.Network

        Try
            Console.WriteLine("Sending message now using Exchange Server")
            SMTPClientMark.Send(MyMailMessage)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try

        Console.WriteLine("Your message was sucessfully sent using Exchange Server.")
        MsgBox("Your message was sucessfully sent using Exchange Server.")

    End Sub

    ''' <summary>
    ''' Both calls use the same recipient, sender and attachment path. They differ only in subject,
    ''' host, one Boolean flag, and the user name and password. The password is asked for before
    ''' either send.
    ''' </summary>
    Public Sub subSendMailTest()
        Dim strPassword As String = InputBox("What is the SMTP Server password for smtpuser@isp.example", "ENTER SMTP Server Password")

        ' The first call passes an empty user name and password. Each result waits in its own
        ' message box, so the second send starts only after the first box is closed.
        MsgBox(fncSendMail("recipient@mail.example", "EXCHUSER@corp.example", "", "", "Subject-ExchangeEMail using Exchange and default Windows authentication",
               "This is the Body", True, "mailhost.example", 25, True, "",
               "", "C:\Temp\Test File.txt", "", ""))

        MsgBox(fncSendMail("recipient@mail.example", "EXCHUSER@corp.example", "", "", "Subject-ExchangeEMail using Earthlink SMTP",
       "This is the Body", True, "smtpauth.earthlink.net", 25, False, "smtpuser@isp.example",
       strPassword, "C:\Temp\Test File.txt", "", ""))
    End Sub

End Module
