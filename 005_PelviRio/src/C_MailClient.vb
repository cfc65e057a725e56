' Builds and sends one email, optionally split into several, through either System.Net.Mail or
' MailKit. SendEmail validates this object, the settings and the mail data, and lets
' OnBeforeEmailSending veto the send. For each part, CreateMailContent turns the current _mailData
' into a MailMessage; Send_Client_Net sends it directly, and Send_Client_MailKit converts it to a
' MimeMessage first. When MaxEmailSize is not zero, SplitEmailSize first divides the attachments
' over several copies of the mail data, and _mailData is set to each part in turn. Failures are
' recorded in the inherited error list and reported by OnEmailSended with False, and success is
' reported with True.
Imports System.Net.Mail

Imports MimeKit
Imports MimeKit.Text

Imports MailKit.Net.Smtp
Imports MailKit.Security

Imports Microsoft.Identity.Client
Imports System.Reflection
Imports System.IO

Public Class C_MailClient
    Inherits C_ValidData

    ' Define the event handlers.
    Public Delegate Sub EmailSendedEventHandler(ByVal mailValues As C_MailData, ByVal sended As Boolean, ReturnErrorMsg As String)
    ''' <summary>
    ''' AllowSend is passed by reference and starts as True, so any handler can cancel the send by
    ''' setting it to False; SendEmail then returns False without raising OnEmailSended.
    ''' </summary>
    Public Delegate Sub EmailSendingEventHandler(ByVal mailValues As C_MailData, ByRef AllowSend As Boolean)
    ''' <summary>
    ''' Raised with sended False and the exception or error text by every failing step of the
    ''' senders, and with True and an empty message once a whole send, all parts included, has
    ''' succeeded.
    ''' </summary>
    Public Event OnEmailSended As EmailSendedEventHandler
    Public Event OnBeforeEmailSending As EmailSendingEventHandler
    ''' <summary>
    ''' Fixed at construction; every send reads host, port, credentials and mode from it.
    ''' </summary>
    Private ReadOnly _mailSettings As C_MailConfigaration
    ''' <summary>
    ''' Replaced by each split part while SendEmail runs, so after a split send EmailData refers to
    ''' the last part, not to the object passed in.
    ''' </summary>
    Private _mailData As C_MailData

    ''' <summary>
    ''' Zero, the value set by the constructor, means the mail is sent whole; any other value makes
    ''' SendEmail go through SplitEmailSize.
    ''' </summary>
    Private _mailMaxEmailSize As Decimal
    Public Property MaxEmailSize As Decimal
        Get
            Return _mailMaxEmailSize
        End Get
        Set(value As Decimal)
            _mailMaxEmailSize = value
        End Set
    End Property

    Sub New(mailSettings As C_MailConfigaration, mailData As C_MailData)
        _mailSettings = mailSettings
        _mailData = mailData

        _mailMaxEmailSize = 0
    End Sub
    Public Property EmailData As C_MailData
        Get
            Return _mailData
        End Get
        Set(value As C_MailData)
            _mailData = value
        End Set
    End Property

    Public ReadOnly Property SmtpSettings As C_MailConfigaration
        Get
            Return _mailSettings
        End Get
    End Property

    Public Sub ShowError()
        ' IsValid reflects the errors collected by the last ValidData or send, so this only raises
        ' the event when something was recorded.
        If Not IsValid Then
            RaiseEvent OnEmailSended(_mailData, False, ErrorMessage)
        End If
    End Sub
    ''' <summary>
    ''' Sende Email
    ''' </summary>
    ''' <returns>True: Email wurde erfolgreich gesendet</returns>
    ''' <remarks></remarks>
    Public Function SendEmail() As Boolean
        ' Errors from an earlier call are cleared first so that IsValid and ErrorMessage describe
        ' only this attempt.
        CleaErrors()

        SendEmail = False
        ' Checks in order: this object has settings and data, then the settings themselves, then
        ' the mail data; the first failure copies its message into this object's errors and stops.
        If Not ValidData() Then
            Exit Function
        End If
        If Not _mailSettings.ValidData Then
            AddErrorMsg(_mailSettings.ErrorMessage)
            Exit Function
        End If
        If Not _mailData.ValidData Then
            AddErrorMsg(_mailData.ErrorMessage)
            Exit Function
        End If
        ' Stelle fest, ob gesendet werden darf.
        Dim allowSend As Boolean = True
        RaiseEvent OnBeforeEmailSending(EmailData, allowSend)
        If Not allowSend Then
            Return False
        End If

        Dim mailSended As Boolean = False

        ' Without a size limit the current _mailData is sent as one message; a failed send has
        ' already raised OnEmailSended with False inside the sender, so only success is reported
        ' here.
        If _mailMaxEmailSize = 0 Then
            If _mailSettings.UseSmtpClient Then
                mailSended = Send_Client_Net(CreateMailContent)
            Else
                mailSended = Send_Client_MailKit(CreateMailContent)
            End If

            If mailSended Then
                RaiseEvent OnEmailSended(_mailData, True, "")
            End If
            SendEmail = mailSended
        Else
            ' Split Eail
            Dim maildataList As List(Of C_MailData)

            maildataList = SplitEmailSize(EmailData)
            If maildataList.Count = 0 Then
                Return False
            End If
            ' Liste befüllen
            Dim allAttachemntList = New List(Of String)
            ' Parts are sent in list order and the loop stops at the first failed part; parts
            ' already sent before that stay sent.
            For i As Integer = 0 To maildataList.Count - 1
                Dim mDataItem = maildataList.Item(i)
                _mailData = mDataItem
                ' Collects every attachment of every part so the final success event can show the
                ' full set on the last part.
                allAttachemntList.AddRange(_mailData.MailAttachment)
                If _mailSettings.UseSmtpClient Then
                    mailSended = Send_Client_Net(CreateMailContent)
                Else
                    mailSended = Send_Client_MailKit(CreateMailContent)
                End If
                If Not mailSended Then
                    Return False
                End If
            Next
            ' The last part's attachment list is overwritten with the combined list before the
            ' success event, so handlers see all files that went out.
            _mailData.MailAttachment = allAttachemntList
            RaiseEvent OnEmailSended(_mailData, True, "")
            SendEmail = True
        End If
    End Function
    ''' <summary>
    ''' Splitte Email Attachment nach Größe
    ''' </summary>
    ''' <param name="mDataItem"></param>
    ''' <remarks></remarks>
    Private Function SplitEmailSize(mDataItem As C_MailData) As List(Of C_MailData)
        ' Always returns at least one item: the input itself when there is no limit, otherwise a
        ' first part with an empty attachment list that receives files in their original order.
        Dim mailAttachemntList = New List(Of C_MailData)
        If _mailMaxEmailSize = 0 Then
            mailAttachemntList.Add(mDataItem)
            Return mailAttachemntList
        End If

        ' Splitte Attachment
        Dim newItem = mDataItem.CopyValues
        newItem.MailAttachment = New List(Of String)
        mailAttachemntList.Add(newItem)
        ' Maximun Byte
        Dim mailMaxEmailSizeByte As Int64 = _mailMaxEmailSize * 1024
        ' Berechnung der Attachment Größe
        Dim attachmentSize As Int64 = 0
        For i As Integer = 0 To mDataItem.MailAttachment.Count - 1
            Dim attachmentSizeItem As Int64 = 0
            Dim filepathItem = mDataItem.MailAttachment.Item(i)
            If File.Exists(filepathItem) Then

                attachmentSizeItem = FileLen(filepathItem) / 1024
                Dim modItem = False
                ' A file reaching the limit on its own, or one that would push the running total
                ' to the limit, starts a new mail unless the current one is still empty. Files that
                ' do not exist are dropped from every part.
                If attachmentSizeItem >= mailMaxEmailSizeByte Then
                    modItem = True
                ElseIf attachmentSize + attachmentSizeItem >= mailMaxEmailSizeByte Then
                    modItem = True
                End If
                If modItem AndAlso mailAttachemntList.Item(mailAttachemntList.Count - 1).MailAttachment.Count > 0 Then
                    ' neue Email erstellen
                    newItem = mDataItem.CopyValues
                    newItem.MailAttachment = New List(Of String)
                    mailAttachemntList.Add(newItem)
                    ' The running total restarts for the new part and then receives the current
                    ' file's size below.
                    attachmentSize = 0
                End If
                attachmentSize += attachmentSizeItem
                mailAttachemntList.Item(mailAttachemntList.Count - 1).AddAttachemnt(filepathItem)
            End If
        Next
        ' Only a real split gets numbered subjects, such as "Mail 2/3 : " followed by the original
        ' subject; a single part keeps its subject unchanged.
        If mailAttachemntList.Count > 1 Then
            For i As Integer = 0 To mailAttachemntList.Count - 1
                mailAttachemntList.Item(i).MailSubject = String.Format("Mail {0}/{1} : ", i + 1, mailAttachemntList.Count) & mailAttachemntList.Item(i).MailSubject
            Next
        End If
        Return mailAttachemntList
    End Function
    ''' <summary>
    ''' Reads the current _mailData, which may be one split part. The sender is MailFrom if set,
    ''' otherwise the settings' SmtpFrom, otherwise a fixed no-reply address.
    ''' </summary>
    Private Function CreateMailContent() As MailMessage
        Dim noreply = New MailAddress("noreply@ixrira.com")
        Dim SenderMail As MailAddress
        If _mailData.MailFrom <> "" Then
            SenderMail = New MailAddress(_mailData.MailFrom)
        Else
            If _mailSettings.SmtpFrom <> "" Then
                SenderMail = New MailAddress(_mailSettings.SmtpFrom)
            Else
                SenderMail = noreply
            End If

        End If
        Dim msg As New MailMessage
        With msg
            .From = SenderMail
            .Subject = _mailData.MailSubject
        End With
        ' To
        Dim mailToStr As String = _mailData.MailTo
        Dim mailTo() As String
        Dim validMsg As String = ""
        ' The address string is passed through C_MailChecking.ValidEmailAddress and split on ";";
        ' empty or whitespace-only entries are skipped, and each remaining entry must be accepted
        ' by the MailAddress constructor or an exception leaves this method.
        mailTo = Split(C_MailChecking.ValidEmailAddress(mailToStr, validMsg), ";")
        ' Prüfung der Emailadresse.
        For i As Integer = 0 To mailTo.Count - 1
            If Trim(mailTo(i)) = "" Then
                Continue For
            End If
            Dim email As MailAddress = New MailAddress(mailTo(i))
            msg.To.Add(email)
        Next
        mailTo = {}
        ' CC
        Dim cCString As String = _mailData.MailCC
        validMsg = ""
        ' CC and BCC follow the same steps as To.
        mailTo = Split(C_MailChecking.ValidEmailAddress(cCString, validMsg), ";")
        ' Prüfung der Emailadresse.
        For i As Integer = 0 To mailTo.Count - 1
            If Trim(mailTo(i)) = "" Then
                Continue For
            End If
            Dim email As MailAddress = New MailAddress(mailTo(i))
            msg.CC.Add(email)
        Next
        mailTo = {}
        ' BCC
        Dim bCCString As String = _mailData.MailBCC
        validMsg = ""
        mailTo = Split(C_MailChecking.ValidEmailAddress(bCCString, validMsg), ";")
        ' Prüfung der Emailadresse.
        For i As Integer = 0 To mailTo.Count - 1
            If Trim(mailTo(i)) = "" Then
                Continue For
            End If
            Dim email As MailAddress = New MailAddress(mailTo(i))
            msg.Bcc.Add(email)
        Next
        'Attach File 
        For i As Integer = 0 To _mailData.MailAttachment.Count - 1
            ' Paths that no longer exist are skipped, so a missing file never stops the mail from
            ' being built.
            If Not File.Exists(_mailData.MailAttachment.Item(i)) Then Continue For
            Dim attch As New Attachment(_mailData.MailAttachment.Item(i))
            msg.Attachments.Add(attch)
        Next

        'Notifcation Email setting
        msg.DeliveryNotificationOptions = If(_mailSettings.SmtpNotifyEmail, DeliveryNotificationOptions.OnSuccess, DeliveryNotificationOptions.Never)
        If _mailSettings.SmtpNotifyEmail Then
            msg.ReplyToList.Add(SenderMail)
        End If

        ' The body is always sent as HTML: either the prepared alternate view, or MailBody with
        ' each CRLF turned into a <br> so line breaks survive.
        msg.IsBodyHtml = True

        If _mailData.IsBodyView Then
            msg.AlternateViews.Add(_mailData.MailBodyView)
        Else
            msg.Body = Replace(_mailData.MailBody, vbCrLf, "<br>")
        End If
        Return msg
    End Function
    ''' <summary>
    ''' Sends through System.Net.Mail.SmtpClient and always disposes both the message and the
    ''' client, so each call needs a freshly built MailMessage, as SendEmail supplies through
    ''' CreateMailContent.
    ''' </summary>
    Private Function Send_Client_Net(msg As MailMessage) As Boolean
        Send_Client_Net = False
        Dim client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient
        Dim cred As System.Net.NetworkCredential = New System.Net.NetworkCredential() With {
            .UserName = _mailSettings.SmtpUserName,
            .Password = _mailSettings.SmtpPassword
        }
        ' The domain is only added when configured; an empty string leaves the credential without
        ' a domain.
        If _mailSettings.SmtpDomain <> "" Then cred.Domain = _mailSettings.SmtpDomain
        client.UseDefaultCredentials = Not _mailSettings.UseUserCredentials 'This line is important.
        If _mailSettings.UseUserCredentials Then
            client.UseDefaultCredentials = False
            client.Credentials = cred
        End If

        client.Host = _mailSettings.SmtpHost
        client.Port = _mailSettings.SmtpPort
        client.EnableSsl = _mailSettings.SmtpSSL

        Try
            client.Send(msg)
            ' The .eml copy is written only after the server accepted the message, and without the
            ' X-Unsent header.
            If _mailData.MailEmlFilePath <> "" Then
                SaveMsgFile(msg, _mailData.MailEmlFilePath, False)
            End If
            Send_Client_Net = True
            CleaErrors()
        Catch _SMTPEx As System.Net.Mail.SmtpException
            AddErrorMsg("Net.Smtp Fehler: " & vbNewLine & vbNewLine & _SMTPEx.ToString)
            RaiseEvent OnEmailSended(_mailData, False, _SMTPEx.Message)
        Catch ex As Exception
            AddErrorMsg("Net. Fehler: " & vbNewLine & vbNewLine & ex.ToString)
            RaiseEvent OnEmailSended(_mailData, False, ex.Message)
        Finally
            msg.Dispose()
            client.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' FileMode.Create truncates an existing file of that name. pFilename is by reference so a
    ''' failed export can clear the path the caller passed in.
    ''' </summary>
    Private Sub SaveMsgFile(pMessage As MailMessage, ByRef pFilename As String, Optional pAddUnsentHeader As Boolean = True)
        Try

            Using outStream As FileStream = File.Open(pFilename, FileMode.Create)
                ' The X-Unsent header line is written before the message so it ends up as the
                ' first header of the file.
                If pAddUnsentHeader Then
                    Dim binaryWriter As BinaryWriter = New BinaryWriter(outStream)
                    binaryWriter.Write(System.Text.Encoding.UTF8.GetBytes("X-Unsent: 1" + Environment.NewLine))
                End If

                ' Writes the message through non-public System.Net.Mail members found by
                ' reflection. If they are not found, the call throws, the catch below records the
                ' error and the caller's path is cleared.
                ' Mono's System.Net.Mail has no MailWriter: there MimeKit writes the same message.
                If GetType(System.Net.Mail.SmtpClient).Assembly.GetType("System.Net.Mail.MailWriter") Is Nothing Then MimeMessage.CreateFromMailMessage(pMessage).WriteTo(outStream) : Exit Try
                Dim mailWriterContructor As ConstructorInfo = _
                  GetType(System.Net.Mail.SmtpClient).Assembly _
                  .GetType("System.Net.Mail.MailWriter") _
                  .GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(Stream)}, Nothing)

                ' The internal writer wraps outStream, so the message is serialised straight into
                ' the file.
                Dim mailWriter As Object = mailWriterContructor.Invoke(New Object() {outStream})

                Dim sendMethod As MethodInfo = GetType(MailMessage).GetMethod("Send", BindingFlags.Instance Or BindingFlags.NonPublic)
                sendMethod.Invoke(pMessage, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {mailWriter, True, True}, Nothing)

                ' The writer is closed before the Using block disposes the stream, so its output
                ' is finished while the stream is still open.
                Dim closeMethod As MethodInfo = mailWriter.GetType().GetMethod("Close", BindingFlags.Instance Or BindingFlags.NonPublic)
                closeMethod.Invoke(mailWriter, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {}, Nothing)
            End Using
        Catch ex As Exception
            AddErrorMsg("Fehler: Export eml" & vbNewLine & ex.Message)
            pFilename = ""
        End Try
    End Sub

    ''' <summary>
    ''' Only checks that settings and mail data exist; their own contents are checked separately by
    ''' SendEmail.
    ''' </summary>
    Public Overrides Function ValidData() As Boolean
        CleaErrors()
        If _mailSettings Is Nothing Then
            AddErrorMsg("Mail Einstellungen sind nicht vorhanden.")
        End If
        If _mailData Is Nothing Then
            AddErrorMsg("Mail Data sind nicht vorhanden.")
        End If
        Return IsValid
    End Function

    ''' <summary>
    ''' Gets an OAuth2 token with the MSAL public client username/password flow, using the SMTP user
    ''' name and password from the settings, and wraps the account name and access token in a
    ''' MailKit SASL mechanism.
    ''' </summary>
    Private Async Function authenticateOAuth2Async() As Task(Of SaslMechanismOAuth2)
        ' https://auth0.com/docs/api-auth/which-oauth-flow-to-use
        Dim smtpUserName As String = _mailSettings.SmtpUserName
        Dim smtpPassword As String = _mailSettings.SmtpPassword
        Dim credent = New System.Net.NetworkCredential("", smtpPassword)
        Dim ret_password As System.Security.SecureString = credent.SecurePassword
        Dim IPublicClient As IPublicClientApplication

        Dim pcaOptions As PublicClientApplicationOptions = New PublicClientApplicationOptions
        pcaOptions.ClientId = _mailSettings.AplicationClientId
        pcaOptions.TenantId = _mailSettings.AplicationTenantId
        pcaOptions.RedirectUri = _mailSettings.OAuthRedirectUri
        IPublicClient = PublicClientApplicationBuilder.CreateWithApplicationOptions(pcaOptions).Build()
        ' OAuthScopes holds the scopes as one ";"-separated string.
        Dim scopes As String() = Split(_mailSettings.OAuthScopes, ";")
        Try
            Dim result As AuthenticationResult = Await IPublicClient.AcquireTokenByUsernamePassword(scopes, smtpUserName, smtpPassword).ExecuteAsync()
            Return New SaslMechanismOAuth2(result.Account.Username, result.AccessToken)
        Catch ex As Exception
            ' Any token failure is rethrown with an added prefix and the original exception kept
            ' as the inner exception, so the caller's catch reports it as an authentication error.
            Throw New Exception("Mail - OAuth Authentication" & vbNewLine & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Connect, authenticate and send each have their own try block; a failure in any of them
    ''' records the error, raises OnEmailSended with False and returns False. The Using block also
    ''' disposes the MailMessage passed in.
    ''' </summary>
    Private Function Send_Client_MailKit(msg As MailMessage) As Boolean
        Send_Client_MailKit = False

        ' The MimeMessage is created before the Using block, so MailKit sends this copy while msg
        ' stays available for the .eml export.
        Dim message As MimeMessage = MimeMessage.CreateFromMailMessage(msg)

        Using client = New MailKit.Net.Smtp.SmtpClient(), mailMsg As MailMessage = msg
            ' LocalDomain is the name the client announces to the server; it is only set when a
            ' domain is configured.
            If _mailSettings.SmtpDomain <> "" Then client.LocalDomain = _mailSettings.SmtpDomain
            Try
                ' SecureSocketOptions.Auto lets MailKit choose SSL or STARTTLS from the port and
                ' the server's capabilities.
                client.Connect(_mailSettings.SmtpHost, CInt(_mailSettings.SmtpPort), SecureSocketOptions.Auto)
                If Not client.IsConnected Then
                    AddErrorMsg("Connection-Fehler: The connection to the server is not established")
                    RaiseEvent OnEmailSended(_mailData, False, "The connection to the server is not established")
                    Return False
                End If
            Catch exSc As MailKit.Net.Smtp.SmtpCommandException
                AddErrorMsg("MailKit.Smtp-Connect Fehler: " & vbNewLine & vbNewLine & exSc.ToString)
                RaiseEvent OnEmailSended(_mailData, False, exSc.Message)
                Return False
            Catch exSp As MailKit.Net.Smtp.SmtpProtocolException
                AddErrorMsg("MailKit.Protocol-Connect Fehler: " & vbNewLine & vbNewLine & exSp.ToString)
                RaiseEvent OnEmailSended(_mailData, False, exSp.Message)
                Return False
            Catch ex As Exception
                AddErrorMsg("MailKit-Connect Fehler: " & vbNewLine & vbNewLine & ex.ToString)
                RaiseEvent OnEmailSended(_mailData, False, ex.Message)
                Return False
            End Try
            ' Note: only needed if the SMTP server requires authentication
            Try

                ' Without user credentials the mail is sent over an unauthenticated connection.
                If _mailSettings.UseUserCredentials Then
                    If (_mailSettings.UseOAuth2Client) Then
                        Dim oauth As SaslMechanismOAuth2 = Nothing
                        ' The async token request is run on the thread pool and waited for with
                        ' Result, so this method stays synchronous; its exceptions arrive wrapped
                        ' and are caught by the general handler below.
                        oauth = Task.Run(Async Function() Await authenticateOAuth2Async()).Result
                        client.Authenticate(oauth)
                    Else
                        client.Authenticate(_mailSettings.SmtpUserName, _mailSettings.SmtpPassword)
                    End If
                    If Not client.IsAuthenticated Then
                        AddErrorMsg("Authenticate-Fehler: User is not authenticated")
                        RaiseEvent OnEmailSended(_mailData, False, "User is not authenticated")
                        Return False
                    End If
                End If
            Catch exSc As MailKit.Net.Smtp.SmtpCommandException
                AddErrorMsg("MailKit.Smtp-Authenticate Fehler: " & vbNewLine & vbNewLine & exSc.ToString)
                RaiseEvent OnEmailSended(_mailData, False, exSc.Message)
                Return False
            Catch exSp As MailKit.Net.Smtp.SmtpProtocolException
                AddErrorMsg("MailKit.Protocol-Authenticate Fehler: " & vbNewLine & vbNewLine & exSp.ToString)
                RaiseEvent OnEmailSended(_mailData, False, exSp.Message)
                Return False
            Catch ex As Exception
                AddErrorMsg("MailKit-Authenticate Fehler: " & vbNewLine & vbNewLine & ex.ToString)
                RaiseEvent OnEmailSended(_mailData, False, ex.Message)
                Return False
            End Try

            Try
                client.Send(message)
                If _mailData.MailEmlFilePath <> "" Then
                    ' The .eml copy is written from the original MailMessage, which the Using
                    ' block has not disposed yet.
                    SaveMsgFile(msg, _mailData.MailEmlFilePath, False)
                End If
                ' Disconnect with True ends the SMTP session with QUIT before the client is
                ' disposed.
                client.Disconnect(True)
                CleaErrors()
                Send_Client_MailKit = True
            Catch exSc As MailKit.Net.Smtp.SmtpCommandException
                AddErrorMsg("MailKit.Smtp Fehler: " & vbNewLine & vbNewLine & exSc.ToString)
                RaiseEvent OnEmailSended(_mailData, False, exSc.Message)
            Catch exSp As MailKit.Net.Smtp.SmtpProtocolException
                AddErrorMsg("MailKit.Protocol Fehler: " & vbNewLine & vbNewLine & exSp.ToString)
                RaiseEvent OnEmailSended(_mailData, False, exSp.Message)
            Catch ex As Exception
                AddErrorMsg("MailKit Fehler: " & vbNewLine & vbNewLine & ex.ToString)
                RaiseEvent OnEmailSended(_mailData, False, ex.Message)
            End Try
        End Using
    End Function

End Class
