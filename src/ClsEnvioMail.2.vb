Imports System.Net.Mail

Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Web
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Gmail.v1
Imports Google.Apis.Gmail.v1.Data
Imports Google.Apis.Services
Imports Google.Apis.Util.Store
Imports Google.Apis.Auth.OAuth2.Flows
Imports Google.Apis.Auth.OAuth2.Responses
Imports System.Threading
Imports System.Runtime.ConstrainedExecution
Imports MimeKit
Imports Google.Apis.Requests

''' <summary>
''' Holds one outgoing message and sends it either through an SMTP client or, when IsGmail is True,
''' through the Gmail API, built with MimeKit. The Gmail path may renew or re-authorise the token
''' and then sets SaveCredential so the caller knows to store the new Token, RefreshToken and
''' ExpiryToken.
''' </summary>
Public Class ClsEnvioMail
    Implements ICloneable

    Private _IsBodyHtml As Boolean
    Private _cliente As SmtpClient
    Private _mail As MailMessage
    Private _asunto As String
    Private _cuerpoMensaje As String
    Private _destinatario As String
    Private _bcc_destinatario As String
    Private _ServiceGmail As GmailService
    Dim scopes() As String = {GmailService.Scope.GmailSend}
    Private _applicationName As String = "Gmail - Zentanix ERP"
    Private _clientId As String
    Private _clientSecret As String
    Private _token As String
    Private _refreshToken As String
    Private _expiryToken As Date
    Private _fechaActual As Date
    Private _GmailMesagge As Google.Apis.Gmail.v1.Data.Message
    Private _saveCredential As Boolean
    Private _isGmail As Boolean
    Private _error As String
    Private _adjuntos As List(Of Attachment)

    Property bccDestinatario As String
        Get
            ' An unset value becomes "" so SendMail can read Length without a null check.
            If _bcc_destinatario Is Nothing Then _bcc_destinatario = ""

            Return _bcc_destinatario
        End Get
        Set(value As String)
            _bcc_destinatario = value
        End Set
    End Property

    Property Adjuntos As List(Of Attachment)
        Get
            ' SendMail sets the list to Nothing after every attempt, so this creates a fresh empty
            ' list and attachments must be added again for each send.
            If IsNothing(_adjuntos) Then _adjuntos = New List(Of Attachment)
            Return _adjuntos
        End Get
        Set(Adjunto As List(Of Attachment))
            _adjuntos = Adjunto
        End Set
    End Property

    Property msgError As String
        Get
            Return _error
        End Get
        Set(msgError As String)
            _error = msgError
        End Set
    End Property

    Property Destinatario() As String
        Get
            Return _destinatario
        End Get
        Set(mailTo As String)
            _destinatario = mailTo
        End Set
    End Property


    Property CuerpoMensaje() As String
        Get
            Return _cuerpoMensaje
        End Get
        Set(value As String)
            _cuerpoMensaje = value
        End Set
    End Property

    Property Asunto() As String
        Get
            Return _asunto
        End Get
        Set(value As String)
            _asunto = value
        End Set
    End Property

    Property ApplicationName() As String
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
        End Set
    End Property

    Property ClientId() As String
        Get
            Return _clientId
        End Get
        Set(id As String)
            _clientId = id
        End Set
    End Property

    Property ClientSecret() As String
        Get
            Return _clientSecret
        End Get
        Set(secret As String)
            _clientSecret = secret
        End Set
    End Property

    Property Token() As String
        Get
            Return _token
        End Get
        Set(pass As String)
            _token = pass
        End Set
    End Property
    Property RefreshToken() As String
        Get
            Return _refreshToken
        End Get
        Set(pass As String)
            _refreshToken = pass
        End Set
    End Property
    Property ExpiryToken() As Date
        Get
            Return _expiryToken
        End Get
        Set(pass As Date)
            _expiryToken = pass
        End Set
    End Property
    Property SaveCredential() As Boolean
        Get
            Return _saveCredential
        End Get
        Set(pass As Boolean)
            _saveCredential = pass
        End Set
    End Property
    Property FechaActual() As Date
        Get
            Return _fechaActual
        End Get
        Set(pass As Date)
            _fechaActual = pass
        End Set
    End Property
    Property IsGmail() As Boolean
        Get
            Return _isGmail
        End Get
        Set(pass As Boolean)
            _isGmail = pass
        End Set
    End Property
    Property IsBodyHtml() As Boolean
        Get
            Return _IsBodyHtml
        End Get
        Set(isBody As Boolean)
            _IsBodyHtml = isBody
            ' The constructors copy IsBodyHtml into mail while it is still False, so a later
            ' change has to reach the existing MailMessage too.
            If Not IsNothing(mail) Then
                mail.IsBodyHtml = isBody
            End If
        End Set
    End Property

    Private Property mail() As MailMessage
        Get
            Return _mail
        End Get
        Set(mail As MailMessage)
            _mail = mail
        End Set
    End Property

    Private Property cliente() As SmtpClient
        Get
            Return _cliente
        End Get
        Set(cliente As SmtpClient)
            _cliente = cliente
        End Set
    End Property

    Public Property ServiceGmail() As GmailService
        Get
            ' Built on first read. GetCredential may renew the token or ask for authorisation
            ' here, and it updates the token properties.
            If IsNothing(_ServiceGmail) Then
                Dim credential As UserCredential = GetCredential(Me)
                Dim serviceInitializer = New BaseClientService.Initializer() With {.HttpClientInitializer = credential, .ApplicationName = ApplicationName}
                _ServiceGmail = New GmailService(serviceInitializer)
            End If
            Return _ServiceGmail
        End Get
        Set(ByVal value As GmailService)
            _ServiceGmail = value
        End Set
    End Property

    Public Property GmailMessage() As Google.Apis.Gmail.v1.Data.Message
        Get
            Return _GmailMesagge
        End Get
        Set(ByVal value As Google.Apis.Gmail.v1.Data.Message)
            _GmailMesagge = value
        End Set
    End Property
    Public Sub New()
    End Sub

    Public Sub New(mailOrigen As String, usuario As String, ByVal password As String, servidorSMTP As String, puerto As Integer, nombreDesde As String, isEnabledSsl As Boolean)


        ' Rejects an empty password, user, sender name or server, and port 0. The credential below
        ' logs in with mailOrigen; usuario only has to be non-empty.
        If Not (Not String.IsNullOrEmpty(password) AndAlso Not String.IsNullOrEmpty(puerto) AndAlso puerto <> Nothing AndAlso Not String.IsNullOrEmpty(usuario) AndAlso Not String.IsNullOrEmpty(nombreDesde)) OrElse String.IsNullOrEmpty(servidorSMTP) Then

            Throw New Exception("Los datos del remitente no estan completos, verifique y vuelta a intentarlo")
        End If

        '------------ Cliente SMTP
        cliente = New SmtpClient(servidorSMTP, CInt(puerto))
        With cliente
            .Credentials = New NetworkCredential(mailOrigen, password)
            .EnableSsl = isEnabledSsl
        End With

        mail = New MailMessage()
        With mail
            .From = New MailAddress(mailOrigen, nombreDesde, Encoding.UTF8)
            .BodyEncoding = Encoding.UTF8
            .IsBodyHtml = IsBodyHtml
        End With

    End Sub

    Public Sub New(mailOrigen As String, nombreDesde As String, idCliente As String, secretoCliente As String, tokenAcceso As String, refresToken As String, expiryDateTime As Date, ByRef fechaHoraActual As Date)
        ' Only the sender, client id and client secret are required. With an empty token, GetToken
        ' returns Nothing and authorisation is requested.
        If Not (Not String.IsNullOrEmpty(mailOrigen) AndAlso Not String.IsNullOrEmpty(idCliente)) OrElse String.IsNullOrEmpty(secretoCliente) Then
            Throw New Exception("Los datos del remitente (para un correo de Gmail) no estan completos, verifique y vuelta a intentarlo")
        End If
        ' Token expiry is judged against this stored time, not the clock at send time.
        FechaActual = fechaHoraActual
        ClientId = idCliente
        ClientSecret = secretoCliente
        Token = tokenAcceso
        RefreshToken = refresToken
        ExpiryToken = expiryDateTime
        SaveCredential = False
        IsGmail = True
        mail = New MailMessage()
        With mail
            .From = New MailAddress(mailOrigen, nombreDesde, Encoding.UTF8)
            .BodyEncoding = Encoding.UTF8
            .IsBodyHtml = IsBodyHtml
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the message was handed over, and False with msgError set when sending
    ''' failed.
    ''' </summary>
    Function SendMail() As Boolean
        Dim huboErrores As Boolean = False
        Dim bcc() As String

        With mail
            .Subject = Asunto
            .To.Clear()
            .To.Add(Destinatario)
            ' Bcc is cleared only when new addresses are given, and they are split on ";".
            If bccDestinatario.Length > 0 Then
                .Bcc.Clear()
                bcc = bccDestinatario.Split(";"c)
                For Each email As String In bcc
                    .Bcc.Add(email)
                Next
            End If
            .Body = CuerpoMensaje
            .Attachments.Clear()


            If Adjuntos.Any Then
                For Each item In Adjuntos
                    .Attachments.Add(item)
                Next
            End If

            .BodyEncoding = Encoding.UTF8
        End With


        Try

            If IsGmail Then
                ' Destinatario is passed as both the display name and the address.
                SendEmailFromGoogle(ServiceGmail, mail.From.Address, mail.From.DisplayName, Destinatario, Destinatario, mail.Subject, mail.Body, mail.IsBodyHtml, Adjuntos, mail.Bcc)
            Else
                cliente.Send(mail)
            End If
            msgError = ""
            huboErrores = True
        Catch ex As Exception
            msgError = ex.Message
            huboErrores = False
        Finally
            ' Runs after success and failure alike. Attachments and To are dropped, while Subject,
            ' Body, From and Bcc remain on mail.
            Adjuntos = Nothing

            With mail
                .Attachments.Clear()
                .To.Clear()
            End With
        End Try

        Return huboErrores
    End Function

    ''' <summary>
    ''' Shallow copy: the clone shares the same SmtpClient, MailMessage, attachment list and
    ''' GmailService. bccDestinatario and ApplicationName are not copied.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim objClone As New ClsEnvioMail
        objClone.IsBodyHtml = IsBodyHtml
        objClone.cliente = cliente
        objClone.mail = mail
        objClone.Asunto = Asunto
        objClone.CuerpoMensaje = CuerpoMensaje
        objClone.Destinatario = Destinatario
        objClone._error = _error
        objClone.Adjuntos = Adjuntos
        objClone.FechaActual = FechaActual
        objClone.Token = Token
        ' Reading ServiceGmail builds the service if it doesn't exist yet, which runs
        ' GetCredential.
        objClone.ServiceGmail = ServiceGmail
        objClone.RefreshToken = RefreshToken
        objClone.ExpiryToken = ExpiryToken
        objClone.ClientId = ClientId
        objClone.ClientSecret = ClientSecret
        objClone.SaveCredential = SaveCredential
        objClone.IsGmail = IsGmail

        Return objClone
    End Function


    ''' <summary>
    ''' Uses the stored token if it is still valid. Otherwise it tries the refresh token, and if
    ''' that is missing or the refresh fails it requests authorisation again.
    ''' </summary>
    Public Shared Function GetCredential(ByRef objMail As ClsEnvioMail) As UserCredential
        Dim userName As String = objMail.mail.From.Address
        Dim token As TokenResponse = GetToken(objMail)
        Dim flow As New GoogleAuthorizationCodeFlow(New GoogleAuthorizationCodeFlow.Initializer With {.ClientSecrets = New ClientSecrets() With {.ClientId = objMail.ClientId, .ClientSecret = objMail.ClientSecret}, .Scopes = objMail.scopes})


        Dim credential As UserCredential

        If Not token Is Nothing Then
            ' Tenemos un token almacenado
            credential = New UserCredential(flow, userName, token)
            If IsTokenExpired(objMail, credential.Token) Then
                If Not String.IsNullOrEmpty(credential.Token.RefreshToken) Then
                    ' El Access Token ha expirado, intentaremos renovarlo utilizando el Refresh Token
                    Dim refreshResult = credential.RefreshTokenAsync(CancellationToken.None).Result
                    If refreshResult Then
                        ' Renovación exitosa, actualizamos el Access Token
                        ActualizarCredenciales(objMail, credential)
                    Else
                        ' Renovación fallida, solicitamos autorización nuevamente
                        credential = AuthenticateUser(userName, flow, objMail)
                    End If
                Else
                    credential = AuthenticateUser(userName, flow, objMail)
                End If
            End If
        Else
            ' No tenemos un token almacenado, solicitar autorización
            credential = AuthenticateUser(userName, flow, objMail)
        End If
        Return credential

    End Function

    Private Shared Function GetToken(objMail As ClsEnvioMail) As TokenResponse
        If Not String.IsNullOrWhiteSpace(objMail.Token) Then
            Dim token As New TokenResponse()
            token.AccessToken = objMail.Token
            If Not String.IsNullOrWhiteSpace(objMail.RefreshToken) Then
                token.RefreshToken = objMail.RefreshToken
            End If
            ' IssuedUtc holds the stored expiry time. With ExpiresInSeconds unset, IsTokenExpired
            ' compares against this value directly.
            token.IssuedUtc = objMail.ExpiryToken.ToUniversalTime()
            Return token
        End If
        Return Nothing
    End Function

    Private Shared Function IsTokenExpired(ByRef objMail As ClsEnvioMail, token As TokenResponse) As Boolean
        ' A token from GetToken has no ExpiresInSeconds. Example: expiry 10:00 UTC and FechaActual
        ' 10:05 UTC means it has expired.
        If token.ExpiresInSeconds.HasValue Then
            Dim expirationDate = token.IssuedUtc.AddSeconds(CDbl(token.ExpiresInSeconds.Value)).ToUniversalTime()
            Return objMail.FechaActual.ToUniversalTime() >= expirationDate
        Else
            Return objMail.FechaActual.ToUniversalTime() >= token.IssuedUtc.ToUniversalTime()
        End If
    End Function

    Private Shared Function AuthenticateUser(userId As String, flow As GoogleAuthorizationCodeFlow, objMail As ClsEnvioMail) As UserCredential
        Dim userCred As UserCredential = Nothing

        ' .Result wraps failures in an AggregateException, so the first Catch handles most errors
        ' from the authorisation call.
        Try
            ' Autenticar al usuario, necesita permisos offline para obtener el refresh token
            userCred = GoogleWebAuthorizationBroker.AuthorizeAsync(New GoogleAuthorizationCodeFlow.Initializer With {
            .ClientSecrets = flow.ClientSecrets,
            .Scopes = flow.Scopes
        }, flow.Scopes, userId, CancellationToken.None, Nothing, Nothing).Result()

            ' This exception's message starts with "Error:", so the general Catch rethrows it
            ' unchanged.
            If userCred Is Nothing OrElse String.IsNullOrEmpty(userCred.Token.AccessToken) Then
                Throw New Exception("Error: No se pudo obtener credenciales válidas.")
            End If

            ' Guardar credenciales
            ActualizarCredenciales(objMail, userCred)

        Catch ex As AggregateException
            ' Manejo de excepciones agregadas
            Dim errorMsg As String = "Error de autenticación múltiple: "
            For Each innerException In ex.InnerExceptions
                If TypeOf innerException Is Google.Apis.Auth.OAuth2.Responses.TokenResponseException Then
                    Dim tokenResponseException As Google.Apis.Auth.OAuth2.Responses.TokenResponseException = CType(innerException, Google.Apis.Auth.OAuth2.Responses.TokenResponseException)
                    errorMsg &= $"Error OAuth: {tokenResponseException.Error}."
                Else
                    errorMsg &= $"{innerException.Message}. "
                End If
            Next
            Throw New Exception(errorMsg, ex)
        Catch ex As Google.Apis.Auth.OAuth2.Responses.TokenResponseException
            ' Manejo específico para errores de autenticación
            Throw New Exception($"Error de autenticación OAuth: {ex.Error}", ex)
        Catch ex As Exception
            ' Manejo de otras excepciones generales
            If ex.Message.StartsWith("Error:") Then
                Throw
            End If
            Throw New Exception($"Error al autenticar usuario: {ex.Message}", ex)
        End Try

        Return userCred
    End Function

    ''' <summary>
    ''' Copies the renewed token into objMail and marks it for saving. Example: FechaActual 12:00
    ''' UTC with ExpiresInSeconds 3600 gives ExpiryToken 13:00 UTC. ExpiresInSeconds must have a
    ''' value.
    ''' </summary>
    Public Shared Sub ActualizarCredenciales(ByRef objMail As ClsEnvioMail, ByRef credential As UserCredential)
        objMail.Token = credential.Token.AccessToken()
        objMail.RefreshToken = credential.Token.RefreshToken()
        Dim exvalid = CDate(objMail.FechaActual.ToUniversalTime().AddSeconds(CDbl(credential.Token.ExpiresInSeconds.Value))).ToUniversalTime()
        objMail.ExpiryToken = exvalid
        objMail.SaveCredential = True
    End Sub

    ''' <summary>
    ''' Builds the MIME message and sends it through the Gmail API for userId. Only one To address
    ''' is used; Bcc entries keep their address with no display name.
    ''' </summary>
    Sub SendEmailFromGoogle(ByVal service As GmailService, ByVal userId As String, ByVal userName As String, ByVal destinatarioName As String, ByVal toAddress As String, ByVal subject As String, ByVal body As String, ByVal isHtml As Boolean, ByVal attachments As List(Of Attachment), Optional ByVal bccAddresses As MailAddressCollection = Nothing)
        Dim message As New Google.Apis.Gmail.v1.Data.Message()
        Dim email As New MimeKit.MimeMessage()
        email.From.Add(New MimeKit.MailboxAddress(userName, userId))
        email.To.Add(New MimeKit.MailboxAddress(destinatarioName, toAddress))
        email.Subject = subject

        ' Agregar destinatarios ocultos (BCC)
        If bccAddresses IsNot Nothing AndAlso bccAddresses.Count > 0 Then
            For Each bcc In bccAddresses
                email.Bcc.Add(New MimeKit.MailboxAddress("", bcc.Address))
            Next
        End If

        'Body
        Dim builder As New MimeKit.BodyBuilder()
        If isHtml Then
            builder.HtmlBody = body
        Else
            builder.TextBody = body
        End If


        ' Agregar archivos adjuntos
        If attachments IsNot Nothing AndAlso attachments.Count > 0 Then

            For Each attachment In attachments
                ' Attachment.Name becomes the file name, and the content is taken from
                ' ContentStream.
                builder.Attachments.Add(attachment.Name, attachment.ContentStream)
            Next
        End If

        email.Body = builder.ToMessageBody()

        Using ms As New MemoryStream()
            email.WriteTo(ms)
            ' The Gmail API wants base64url without padding: "+" becomes "-", "/" becomes "_", and
            ' trailing "=" are removed.
            message.Raw = Convert.ToBase64String(ms.ToArray).Replace("+", "-").Replace("/", "_").Replace("=", "")
        End Using

        Try
            Dim request = service.Users.Messages.Send(message, userId)
            request.Execute()
        Catch ex As Exception
            Throw New Exception("Error al enviar el correo electrónico: " & ex.Message, ex)
        End Try
    End Sub
End Class
