' Builds one MailMessage from the given fields, sends it through SmtpClient, and returns "***
' SUCCESS ***" or text describing what went wrong. A missing server or sender, or an empty To, CC
' and BCC together, ends it before sending. Each recipient list is split on ';' or ',' through
' fncParseUpCharacterDelimitedString, and attachments are checked with fncDoesFileExist. Missing
' attachments and empty fields do not stop the send; they become body warnings or default values.
Option Compare Text


Imports System.Net.Mail
Imports System.Data.SqlClient

Module modSMTPClient

    Public Function fncSendMail(ByVal psTo As String, ByVal psFrom As String, ByVal psCC As String, ByVal psBCC As String, ByVal psSubject As String,
                                ByVal psBody As String, ByVal pfUseHTML As Boolean, ByVal psSMTPServerAddress As String, ByVal piSMTPPortOrZeroFor25 As Integer, ByVal pfUseDesktopLoginCredentialsForEMail As Boolean,
                                ByVal psSMTPLoginName As String, ByVal psSMTPPassword As String, ByVal psAttachment1 As String, ByVal psAttachment2 As String, ByVal psAttachment3 As String) As String
        '6/22/2020 modified for multiple recipients
        Dim eBodyMailMessage As New MailMessage 'instance of mail message object
        Dim eSMTPClient As New SmtpClient 'instance of SMTPClient for authentication credentials
        ' This variable is shared by the To, CC and BCC blocks. It is passed to the index-0 call
        ' that opens each block and then bounds that block's loop.
        Dim lMailRecipientCount As Long = 0
        Dim lParseCounterIndex_IncomingIntoFunction As Long = 0
        Dim sResult As String
        'also allow multiple to addresss in CSV format
        Dim sInvalidEMailAddress As String = ""

        If psSMTPServerAddress = "" Then
            sResult = "No SMTP server name specified"
            Return sResult
        Else

            eSMTPClient.Host = psSMTPServerAddress
            ' Port 0 means 25. Only port 25 runs without SSL, so 587 or 465 set EnableSsl to True.
            If piSMTPPortOrZeroFor25 = 0 Then piSMTPPortOrZeroFor25 = 25
            If piSMTPPortOrZeroFor25 = 25 Then
                eSMTPClient.EnableSsl = False
            Else
                eSMTPClient.EnableSsl = True
            End If
            eSMTPClient.Port = piSMTPPortOrZeroFor25

            If pfUseDesktopLoginCredentialsForEMail Then
                ' The default credentials are those of the account running the program. Otherwise
                ' the given name and password are used, even if empty.
                eSMTPClient.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials

            Else
                eSMTPClient.Credentials = New System.Net.NetworkCredential(psSMTPLoginName, psSMTPPassword)

            End If
            eSMTPClient.DeliveryMethod = SmtpDeliveryMethod.Network

            ' An empty subject gets a fixed default text.
            If psSubject = "" Then psSubject = "Comet E-Mail Notification"
            eBodyMailMessage.Subject = psSubject

            ' A From address is required. MailAddress throws on a malformed one, and that message
            ' is returned.
            If psFrom <> "" Then
                Try
                    eBodyMailMessage.From = New MailAddress(psFrom)
                Catch ex As Exception
                    sResult = "Bad e-mail from address:" & psFrom & " " & ex.Message
                    Return sResult
                End Try
            Else
                sResult = "No E-Mail from specified"
                Return sResult
            End If

            'no e-mail of which to speak
            If psTo = "" And psCC = "" And psBCC = "" Then
                ' This is reached only when all three lists are empty. Lists whose entries all
                ' fail the checks below still go on to the send.
                sResult = "No To address provided"
                Return sResult
            End If

            'new way to check for multiple, one or zero recipients in TO, CC and BCC
            Dim sCommaDeliminatedList As String = psTo
            Dim lParseCounter As Long = 0

            'repeat for To, CC, BCC
            Dim sEMailAddress As String = ""

            'TO
            If sCommaDeliminatedList <> "" Then
                ' The loop asks for entries 1 through lMailRecipientCount. The index variable is
                ' reset to 0 before each call.
                sEMailAddress = fncParseUpCharacterDelimitedString(0, lMailRecipientCount, sCommaDeliminatedList, ";", ",")
                For lParseCounter = 1 To lMailRecipientCount
                    lParseCounterIndex_IncomingIntoFunction = 0
                    sEMailAddress = fncParseUpCharacterDelimitedString(lParseCounter, lParseCounterIndex_IncomingIntoFunction, sCommaDeliminatedList, ";", ",")
                    ' Empty entries and entries without "@" are dropped silently. Entries that
                    ' MailAddressCollection.Add rejects are joined, with nothing between them,
                    ' onto sInvalidEMailAddress for the final result.
                    If sEMailAddress <> "" Then
                        If InStr(sEMailAddress, "@") >= 1 Then
                            Try
                                eBodyMailMessage.To.Add(sEMailAddress)
                            Catch
                                sInvalidEMailAddress = sInvalidEMailAddress & sEMailAddress
                            End Try
                        End If
                    End If
                Next
            End If
            'CC
            sCommaDeliminatedList = psCC
            ' CC and BCC repeat the To steps on their own lists.
            If sCommaDeliminatedList <> "" Then
                sEMailAddress = fncParseUpCharacterDelimitedString(0, lMailRecipientCount, sCommaDeliminatedList, ";", ",")
                For lParseCounter = 1 To lMailRecipientCount
                    lParseCounterIndex_IncomingIntoFunction = 0
                    sEMailAddress = fncParseUpCharacterDelimitedString(lParseCounter, lParseCounterIndex_IncomingIntoFunction, sCommaDeliminatedList, ";", ",")
                    If sEMailAddress <> "" Then
                        If InStr(sEMailAddress, "@") >= 1 Then
                            Try
                                eBodyMailMessage.CC.Add(sEMailAddress)
                            Catch
                                sInvalidEMailAddress = sInvalidEMailAddress & sEMailAddress
                            End Try
                        End If
                    End If
                Next
            End If
            'BCC
            sCommaDeliminatedList = psBCC
            If sCommaDeliminatedList <> "" Then
                sEMailAddress = fncParseUpCharacterDelimitedString(0, lMailRecipientCount, sCommaDeliminatedList, ";", ",")
                For lParseCounter = 1 To lMailRecipientCount
                    lParseCounterIndex_IncomingIntoFunction = 0
                    sEMailAddress = fncParseUpCharacterDelimitedString(lParseCounter, lParseCounterIndex_IncomingIntoFunction, sCommaDeliminatedList, ";", ",")
                    If sEMailAddress <> "" Then
                        If InStr(sEMailAddress, "@") >= 1 Then
                            Try
                                eBodyMailMessage.Bcc.Add(sEMailAddress)
                            Catch
                                sInvalidEMailAddress = sInvalidEMailAddress & sEMailAddress
                            End Try
                        End If
                    End If
                Next
            End If


            ' An attachment is added only when fncDoesFileExist returns exactly the success text.
            ' Otherwise a warning line with the path is appended to the body and the mail still
            ' goes out.
            If psAttachment1 <> "" Then
                sResult = fncDoesFileExist(psAttachment1)
                If sResult = "*** SUCCESS ***" Then
                    eBodyMailMessage.Attachments.Add(New System.Net.Mail.Attachment(psAttachment1))
                Else
                    psBody = psBody & "Warning: missing Attachment 1:" & psAttachment1 & vbCrLf & vbCrLf
                End If
            End If
            If psAttachment2 <> "" Then
                sResult = fncDoesFileExist(psAttachment2)
                If sResult = "*** SUCCESS ***" Then
                    eBodyMailMessage.Attachments.Add(New System.Net.Mail.Attachment(psAttachment2))
                Else
                    psBody = psBody & "Warning: missing Attachment 2:" & psAttachment2 & vbCrLf & vbCrLf
                End If
            End If
            If psAttachment3 <> "" Then
                sResult = fncDoesFileExist(psAttachment3)
                If sResult = "*** SUCCESS ***" Then
                    eBodyMailMessage.Attachments.Add(New System.Net.Mail.Attachment(psAttachment3))
                Else
                    psBody = psBody & "Warning: missing Attachment 3:" & psAttachment3 & vbCrLf & vbCrLf
                End If
            End If

            ' This check runs after the warnings, so the default text appears only when there is
            ' no body and no missing attachment.
            If psBody = "" Then
                psBody = "There is no e-mail body in this notification"
            End If

            eBodyMailMessage.Body = psBody
            eBodyMailMessage.Priority = MailPriority.Normal
            eBodyMailMessage.IsBodyHtml = pfUseHTML

            Try
                eSMTPClient.Send(eBodyMailMessage)
            Catch ex As Exception
                ' On a send failure the exception text is returned, followed by any rejected
                ' addresses.
                If sInvalidEMailAddress <> "" Then
                    sResult = ex.ToString & " Invalid e-mail addresses found:" & sInvalidEMailAddress
                Else
                    sResult = "Send error :" & ex.ToString
                End If
                Return sResult
            Finally
                ' Releases the attachment files, whether the send went out or not.
                eBodyMailMessage.Dispose()
                eSMTPClient.Dispose()
            End Try

            ' Rejected addresses make the result an error even though the message to the accepted
            ' addresses has already been sent.
            If sInvalidEMailAddress = "" Then
                sResult = "*** SUCCESS ***"
            Else
                sResult = "Bad e-mail addresses found:" & sInvalidEMailAddress
            End If

        End If

        Return sResult
    End Function

End Module
