' Sends one email at a time through either an SMTP server or the Gmail API, chosen by IsGmail,
' which only the OAuth constructor sets. A caller builds the sender with one of the two
' parameterized constructors and fills Destinatario, Asunto, CuerpoMensaje, bccDestinatario and
' Adjuntos. It then calls SendMail, which copies those values onto one shared MailMessage and
' either hands it to SmtpClient or rebuilds it as MIME in SendEmailFromGoogle. On the Gmail path,
' the ServiceGmail getter builds the service lazily through GetCredential. GetCredential reuses,
' refreshes or interactively obtains an OAuth token and writes any new token back into the
' instance properties.
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Auth.OAuth2.Flows
Imports Google.Apis.Auth.OAuth2.Responses
Imports Google.Apis.Gmail.v1
Imports Google.Apis.Gmail.v1.Data
Imports Google.Apis.Services
Imports MimeKit
Imports System.Threading


''' <summary>
''' One instance holds a single MailMessage that is reused across sends, and SendMail resets the
''' per-send recipients and attachments on it each time.
''' </summary>
Public Class ClsEnvioMail
    Implements ICloneable
    Private _IsBodyHtml As Boolean
    ''' <summary>
    ''' Objeto cliente
    ''' </summary>
    Private _cliente As SmtpClient
    Private _mail As MailMessage
    Private _asunto As String
    Private _cuerpoMensaje As String
    Private _destinatario As String
    Private _bcc_destinatario As String
    ''' <summary>
    ''' Semicolon-separated list of blind-copy addresses. Reading it never yields Nothing, because a
    ''' null backing field is replaced by an empty string, so SendMail can check Length directly.
    ''' </summary>
    Public Property bccDestinatario As String
        Get
            If _bcc_destinatario Is Nothing Then _bcc_destinatario = ""
            Return _bcc_destinatario
        End Get
        Set(value As String)
            _bcc_destinatario = value
        End Set
    End Property
    Private _ServiceGmail As GmailService
    ''' <summary>
    ''' Only the send scope is requested, so credentials built by GetCredential and AuthenticateUser
    ''' are limited to sending mail.
    ''' </summary>
    Private scopes As String() = New String() {GmailService.Scope.GmailSend}
    Private _applicationName As String = "Gmail - Zentanix ERP"
    Private _clientId As String
    Private _clientSecret As String
    Private _token As String
    Private _refreshToken As String
    ''' <summary>
    ''' Absolute expiry of the access token. GetToken passes it into the token response, and
    ''' ActualizarCredenciales recomputes it after a refresh or a new sign-in.
    ''' </summary>
    Private _expiryToken As Date
    ''' <summary>
    ''' Clock supplied by the caller. Every expiry comparison and every newly computed expiry uses
    ''' this value instead of the system time.
    ''' </summary>
    Private _fechaActual As Date
    Private _GmailMesagge As Message
    ''' <summary>
    ''' Set to True by ActualizarCredenciales when Token, RefreshToken and ExpiryToken were
    ''' replaced, so a caller can read the new values back and store them.
    ''' </summary>
    Private _saveCredential As Boolean
    Private _isGmail As Boolean
    ''' <summary>
    ''' Lista de archivos adjuntos a enviar
    ''' </summary>
    Private _adjuntos As List(Of Attachment)

    ''' <summary>
    ''' Created lazily so SendMail can call Any() without a null check. SendMail's Finally sets it
    ''' back to Nothing, so the next read yields a fresh empty list.
    ''' </summary>
    Public Property Adjuntos As List(Of Attachment)
        Get
            If _adjuntos Is Nothing Then
                _adjuntos = New List(Of Attachment)
            End If

            Return _adjuntos
        End Get
        Set(value As List(Of Attachment))
            _adjuntos = value
        End Set
    End Property


    Private _error As String
    Public Property msgError As String
        Get
            Return _error
        End Get
        Set(value As String)
            _error = value
        End Set
    End Property

    ''' <summary>
    ''' Obtiene o establece el correo electrónico del destinatario
    ''' </summary>
    ''' <value>Un string </value>
    Public Property Destinatario As String
        Get
            Return _destinatario
        End Get
        Set(ByVal value As String)
            _destinatario = value
        End Set
    End Property
    ''' <summary>
    ''' Obtiene o establece el cuerpo del mensaje
    ''' </summary>
    ''' <value>Un string </value>
    Public Property CuerpoMensaje As String
        Get
            Return _cuerpoMensaje
        End Get
        Set(ByVal value As String)
            _cuerpoMensaje = value
        End Set
    End Property
    ''' <summary>
    ''' Obtiene o establece el asunto del mensaje
    ''' </summary>
    ''' <value>Un string</value>
    Public Property Asunto As String
        Get
            Return _asunto
        End Get
        Set(ByVal value As String)
            _asunto = value
        End Set
    End Property

    Public Property ApplicationName As String
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
        End Set
    End Property

    Public Property ClientId As String
        Get
            Return _clientId
        End Get
        Set(value As String)
            _clientId = value
        End Set
    End Property

    Public Property ClientSecret As String
        Get
            Return _clientSecret
        End Get
        Set(value As String)
            _clientSecret = value
        End Set
    End Property

    Public Property Token As String
        Get
            Return _token
        End Get
        Set(value As String)
            _token = value
        End Set
    End Property

    Public Property RefreshToken As String
        Get
            Return _refreshToken
        End Get
        Set(value As String)
            _refreshToken = value
        End Set
    End Property

    Public Property ExpiryToken As Date
        Get
            Return _expiryToken
        End Get
        Set(value As Date)
            _expiryToken = value
        End Set
    End Property

    Public Property SaveCredential As Boolean
        Get
            Return _saveCredential
        End Get
        Set(value As Boolean)
            _saveCredential = value
        End Set
    End Property


    Public Property FechaActual As Date
        Get
            Return _fechaActual
        End Get
        Set(value As Date)
            _fechaActual = value
        End Set
    End Property

    Public Property IsGmail As Boolean
        Get
            Return _isGmail
        End Get
        Set(value As Boolean)
            _isGmail = value
        End Set
    End Property
    ''' <summary>
    ''' The constructors copy this flag into the MailMessage while it is still False on the new
    ''' instance, so a value set afterwards has to be pushed into the existing message, which the
    ''' setter does.
    ''' </summary>
    Public Property IsBodyHtml As Boolean
        Get
            Return _IsBodyHtml
        End Get
        Set(value As Boolean)
            _IsBodyHtml = value

            If _mail IsNot Nothing Then
                _mail.IsBodyHtml = value
            End If
        End Set
    End Property

    ''' <summary> Objeto mail
    ''' </summary>
    Private Property mail As MailMessage
        Get
            Return _mail
        End Get
        Set(ByVal value As MailMessage)
            _mail = value
        End Set
    End Property
    Private Property cliente As SmtpClient
        Get
            Return _cliente
        End Get
        Set(ByVal value As SmtpClient)
            _cliente = value
        End Set
    End Property
    ''' <summary>
    ''' Built only on first read. GetCredential may block here on a token refresh or an interactive
    ''' sign-in, and the resulting service is kept for later sends from this instance.
    ''' </summary>
    Public Property ServiceGmail As GmailService
        Get
            If _ServiceGmail Is Nothing Then
                Dim credential As UserCredential = GetCredential(Me)
                _ServiceGmail = New GmailService(New BaseClientService.Initializer() With {
                    .HttpClientInitializer = credential,
                    .ApplicationName = ApplicationName
                })

            End If

            Return _ServiceGmail
        End Get
        Set(value As GmailService)
            _ServiceGmail = value
        End Set
    End Property

    Public Property GmailMessage As Message
        Get
            Return _GmailMesagge
        End Get
        Set(value As Message)
            _GmailMesagge = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal mailOrigen As String, ByVal usuario As String, ByVal password As String, ByVal servidorSMTP As String, ByVal puerto As Integer, ByVal nombreDesde As String, isEnabledSsl As Boolean)
        ' Throws before building anything when a required sender field is empty or the port is 0.
        ' Sign-in uses usuario together with password.
        If String.IsNullOrEmpty(password) OrElse String.IsNullOrEmpty(puerto) OrElse puerto = 0 OrElse String.IsNullOrEmpty(usuario) OrElse String.IsNullOrEmpty(nombreDesde) OrElse String.IsNullOrEmpty(servidorSMTP) Then
            Throw New Exception("Los datos del remitente no estan completos, verifique y vuelta a intentarlo")
        Else
            ' SMTP path: IsGmail keeps its default False, so SendMail sends through this client.
            cliente = New SmtpClient(servidorSMTP, puerto)
            With cliente
                .Credentials = New System.Net.NetworkCredential(usuario, password)
                .EnableSsl = isEnabledSsl
            End With
            ' The message keeps only sender, encoding and HTML flag; SendMail fills recipients,
            ' subject, body and attachments on every send.
            mail = New MailMessage
            With mail
                .From = New MailAddress(mailOrigen, nombreDesde, System.Text.Encoding.UTF8)
                .BodyEncoding = System.Text.Encoding.UTF8
                .IsBodyHtml = Me.IsBodyHtml

            End With
        End If

    End Sub
    Public Sub New(mailOrigen As String, nombreDesde As String, clientId As String, clientSecret As String, token As String, refresToken As String, expiryDateTime As Date, ByRef fechaHoraActual As Date)
        ' Only the sender address and OAuth client identity are required. Token, refresh token and
        ' expiry may be empty, and then GetToken returns Nothing and GetCredential goes straight
        ' to interactive sign-in.
        If String.IsNullOrEmpty(mailOrigen) OrElse String.IsNullOrEmpty(clientId) OrElse String.IsNullOrEmpty(clientSecret) Then
            Throw New Exception("Los datos del remitente (para un correo de Gmail) no estan completos, verifique y vuelta a intentarlo")
        Else
            ' fechaHoraActual is only read here; it becomes the clock for token expiry checks.
            Me.FechaActual = fechaHoraActual
            Me.ClientId = clientId
            Me.ClientSecret = clientSecret
            Me.Token = token
            Me.RefreshToken = refresToken
            Me.ExpiryToken = expiryDateTime
            ' SaveCredential starts False and turns True only when GetCredential replaces the
            ' token.
            Me.SaveCredential = False
            Me.IsGmail = True
            mail = New MailMessage
            With mail
                .From = New MailAddress(mailOrigen, nombreDesde, System.Text.Encoding.UTF8)
                .BodyEncoding = System.Text.Encoding.UTF8
                .IsBodyHtml = Me.IsBodyHtml

            End With

        End If
    End Sub


    ''' <summary>
    ''' Returns True when the SMTP server or Gmail API accepted the message; otherwise it returns
    ''' False with msgError set. msgError is cleared on success.
    ''' </summary>
    Public Function SendMail() As Boolean
        Dim success As Boolean = False

        With mail
            .Subject = Asunto
            ' To and Bcc are cleared first, so a reused instance sends only to the current
            ' recipients. Address parsing here runs before the Try, so a malformed address throws
            ' to the caller instead of setting msgError.
            .[To].Clear()
            .[To].Add(Destinatario)
            .Bcc.Clear()
            If bccDestinatario.Length > 0 Then
                ' Empty pieces are dropped, so "a;;b;" yields two Bcc entries, a and b.
                Dim addresses As String() = bccDestinatario.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                For Each address As String In addresses
                    .Bcc.Add(address)
                Next
            End If
            .Body = CuerpoMensaje
            ' Attachments are re-added from Adjuntos on every call after clearing whatever a
            ' previous send left on the message.
            .Attachments.Clear()
            If Adjuntos.Any() Then
                For Each item In Adjuntos
                    .Attachments.Add(item)
                Next
            End If
            .BodyEncoding = System.Text.Encoding.UTF8
        End With
        Try
            If IsGmail Then
                ' Destinatario is passed as both display name and address, and the Bcc collection
                ' built above is forwarded. Reading ServiceGmail here may run credential setup,
                ' and its errors are caught below like send errors.
                SendEmailFromGoogle(ServiceGmail, mail.From.Address, mail.From.DisplayName, Destinatario, Destinatario, mail.Subject, mail.Body, mail.IsBodyHtml, Adjuntos, mail.Bcc)
            Else
                cliente.Send(mail)
            End If
            msgError = ""
            success = True
            Return True


        Catch ex As Exception
            msgError = ex.Message
            success = False
            Return False
        Finally
            ' Runs after both success and failure. The attachments are disposed, which releases
            ' their streams, the list is dropped and To is cleared, so the next send starts without
            ' them. Subject and Body stay on the shared MailMessage; Bcc is set anew by each send.
            Adjuntos = Nothing
            For Each adjunto In mail.Attachments
                adjunto.Dispose()
            Next
            mail.Attachments.Clear()
            mail.To.Clear()
        End Try
        Return success
    End Function


    ''' <summary>
    ''' Shallow copy. The clone shares cliente, mail, the Adjuntos list and the Gmail service with
    ''' the original, so a send on one clears To and attachments for the other. The service is copied
    ''' as it stands, so cloning never builds a credential.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' IsBodyHtml is assigned before mail in this initializer, so its setter finds no message
        ' yet; the shared message already carries the flag.
        Dim cls As ClsEnvioMail = New ClsEnvioMail With {
            .IsBodyHtml = Me.IsBodyHtml,
            .cliente = Me.cliente,
            .mail = Me.mail,
            .Asunto = Me.Asunto,
            .CuerpoMensaje = Me.CuerpoMensaje,
            .Destinatario = Me.Destinatario,
            ._error = Me._error,
            .Adjuntos = Me.Adjuntos,
            .FechaActual = Me.FechaActual,
            .Token = Me.Token,
            .ServiceGmail = Me._ServiceGmail,
            .RefreshToken = Me.RefreshToken,
            .ExpiryToken = Me.ExpiryToken,
            .ClientId = Me.ClientId,
            .ClientSecret = Me.ClientSecret,
            .SaveCredential = Me.SaveCredential,
            .IsGmail = Me.IsGmail}
        Return cls
    End Function


    ''' <summary>
    ''' Chooses between the stored token, a refreshed token and an interactive sign-in. It requires
    ''' objMail.mail, which only the parameterized constructors create, because the sender address
    ''' serves as the OAuth user id. Example: a token is present, FechaActual is past ExpiryToken
    ''' and RefreshToken is set, so a refresh is tried, and on success the new token is written back
    ''' into objMail.
    ''' </summary>
    Shared Function GetCredential(ByRef objMail As ClsEnvioMail) As UserCredential
        Dim userId As String = objMail.mail.From.Address

        Dim respuestaToken As TokenResponse = GetToken(objMail)
        Dim initializer As New GoogleAuthorizationCodeFlow.Initializer()
        initializer.ClientSecrets = New ClientSecrets With {
            .ClientId = objMail.ClientId,
            .ClientSecret = objMail.ClientSecret
        }

        initializer.Scopes = objMail.scopes

        ' The flow carries the client id, secret and scopes. UserCredential uses it to refresh,
        ' and AuthenticateUser reuses its secrets and scopes.
        Dim flow As New GoogleAuthorizationCodeFlow(initializer)
        Dim credential As UserCredential

        If respuestaToken IsNot Nothing Then
            credential = New UserCredential(flow, userId, respuestaToken)
            If IsTokenExpired(objMail, credential.Token) Then
                If Not String.IsNullOrEmpty(credential.Token.RefreshToken) Then
                    ' Intentar renovar el token
                    Dim refreshTask = credential.RefreshTokenAsync(System.Threading.CancellationToken.None)
                    ' Result blocks the calling thread until the refresh finishes. True means
                    ' credential.Token now holds the new access token, which
                    ' ActualizarCredenciales copies back.
                    If refreshTask.Result Then
                        ActualizarCredenciales(objMail, credential)
                    Else
                        ' Si falla la renovación, re-autenticar
                        credential = AuthenticateUser(userId, flow, objMail)
                    End If
                Else
                    ' No hay refresh token, iniciar proceso de autenticación
                    credential = AuthenticateUser(userId, flow, objMail)
                End If
            End If
        Else
            ' No hay token válido, iniciar proceso de autenticación
            credential = AuthenticateUser(userId, flow, objMail)
        End If

        Return credential
    End Function


    ''' <summary>
    ''' Builds a token response from the stored strings, or returns Nothing when no access token is
    ''' stored. IssuedUtc is loaded with the stored expiry time and ExpiresInSeconds is left unset,
    ''' so IsTokenExpired takes its second branch and compares the clock with that stored expiry.
    ''' </summary>
    Private Shared Function GetToken(objMail As ClsEnvioMail) As TokenResponse
        If Not String.IsNullOrWhiteSpace(objMail.Token) Then
            Dim respuestaToken As New TokenResponse With {
                .AccessToken = objMail.Token
            }

            If Not String.IsNullOrWhiteSpace(objMail.RefreshToken) Then
                respuestaToken.RefreshToken = objMail.RefreshToken
            End If


            respuestaToken.IssuedUtc = objMail.ExpiryToken.ToUniversalTime()

            Return respuestaToken
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Expiry is inclusive: equal times count as expired. Example with ExpiresInSeconds: IssuedUtc
    ''' 10:00 UTC plus 3600 seconds gives 11:00, so FechaActual 11:00 UTC returns True and 10:59
    ''' returns False.
    ''' </summary>
    Private Shared Function IsTokenExpired(ByRef objMail As ClsEnvioMail, tokenRespuesta As TokenResponse) As Boolean
        If tokenRespuesta.ExpiresInSeconds.HasValue Then
            Return objMail.FechaActual.ToUniversalTime() >= tokenRespuesta.IssuedUtc.AddSeconds(tokenRespuesta.ExpiresInSeconds.Value).ToUniversalTime()
        Else
            ' Si ExpiresInSeconds no está asignado, se compara directamente con la fecha guardada.
            Return objMail.FechaActual.ToUniversalTime() >= tokenRespuesta.IssuedUtc.ToUniversalTime()
        End If
    End Function

    ''' <summary>
    ''' Runs interactive authorization, blocks until it completes, then writes the new token into
    ''' objMail. Every failure leaves as a plain Exception with a Spanish message, and OAuth
    ''' failures carry the error code from the token response.
    ''' </summary>
    Private Shared Function AuthenticateUser(userId As String, flow As GoogleAuthorizationCodeFlow, objMail As ClsEnvioMail) As UserCredential
        Dim credential As UserCredential = Nothing

        Try
            ' Crear el inicializador y autorizar
            Dim initializer As New GoogleAuthorizationCodeFlow.Initializer()
            initializer.ClientSecrets = flow.ClientSecrets
            initializer.Scopes = flow.Scopes

            ' Result wraps task failures in AggregateException, which the first Catch unpacks into
            ' a single message.
            credential = GoogleWebAuthorizationBroker.AuthorizeAsync(initializer, flow.Scopes, userId, CancellationToken.None, Nothing, Nothing).Result

            ' Verificar si la credencial se obtuvo correctamente
            If credential Is Nothing OrElse String.IsNullOrEmpty(credential.Token.AccessToken) Then
                Throw New Exception("Error: No se pudo obtener credenciales válidas.")
            End If

            ' Si todo funciona, actualizamos las credenciales
            ActualizarCredenciales(objMail, credential)

        Catch ex As AggregateException
            ' Capturar múltiples excepciones generadas por tareas asincrónicas
            Dim errorMessage As String = "Error de autenticación múltiple: "
            For Each innerException As Exception In ex.InnerExceptions
                If TypeOf innerException Is TokenResponseException Then
                    Dim tokenEx As TokenResponseException = CType(innerException, TokenResponseException)
                    errorMessage &= $"Error OAuth: {tokenEx.Error}."
                Else
                    errorMessage &= innerException.Message & ". "
                End If
            Next
            Throw New Exception(errorMessage, ex) ' Incluir todas las excepciones

        Catch ex As TokenResponseException
            ' Manejo específico de excepciones de OAuth
            Throw New Exception($"Error de autenticación OAuth: {ex.Error}", ex)

        Catch ex As Exception
            ' Capturar cualquier otro error y re-lanzar con un mensaje más informativo
            If ex.Message.StartsWith("Error:") Then
                Throw ' Re-lanzar si ya es un error manejado
            End If
            Throw New Exception("Error al autenticar usuario: " & ex.Message, ex)
        End Try

        Return credential
    End Function


    ''' <summary>
    ''' Copies the new token into the instance and derives the expiry from the caller's clock.
    ''' Example: FechaActual 10:00 UTC and ExpiresInSeconds 3599 give ExpiryToken 10:59:59 UTC.
    ''' ExpiresInSeconds must have a value, because .Value is read.
    ''' </summary>
    Shared Sub ActualizarCredenciales(ByRef objMail As ClsEnvioMail, ByRef credential As UserCredential)
        objMail.Token = credential.Token.AccessToken
        objMail.RefreshToken = credential.Token.RefreshToken
        Dim fecha As Date = objMail.FechaActual.ToUniversalTime().AddSeconds(credential.Token.ExpiresInSeconds.Value).ToUniversalTime()
        objMail.ExpiryToken = fecha
        objMail.SaveCredential = True

    End Sub


    ''' <summary>
    ''' Rebuilds the mail as a MIME message, encodes it and sends it through the Gmail API as
    ''' userId. The body is either HTML or plain text, never both, and Bcc entries keep only their
    ''' address. Errors from the API call are rewrapped with a Spanish prefix, while errors raised
    ''' while building the message propagate as they are.
    ''' </summary>
    Public Sub SendEmailFromGoogle(service As GmailService, userId As String, userName As String, destinatarioName As String, toAddress As String, subject As String, body As String, isHtml As Boolean, attachments As List(Of System.Net.Mail.Attachment), Optional bccAddresses As MailAddressCollection = Nothing)
        Dim mensajeGmail As New Message()

        ' Crear un mensaje MIME con MimeKit
        Dim mensajeMime As New MimeMessage()
        mensajeMime.From.Add(New MailboxAddress(userName, userId))
        mensajeMime.To.Add(New MailboxAddress(destinatarioName, toAddress))
        mensajeMime.Subject = subject

        ' Agregar los destinatarios en BCC si los hay
        If bccAddresses IsNot Nothing AndAlso bccAddresses.Count > 0 Then
            For Each item As MailAddress In bccAddresses
                mensajeMime.Bcc.Add(New MailboxAddress("", item.Address))
            Next
        End If

        ' Crear el cuerpo del mensaje
        Dim bodyBuilder As New BodyBuilder()
        If isHtml Then
            bodyBuilder.HtmlBody = body
        Else
            bodyBuilder.TextBody = body
        End If

        ' Agregar archivos adjuntos si los hay
        If attachments IsNot Nothing AndAlso attachments.Count > 0 Then
            For Each adjunto As System.Net.Mail.Attachment In attachments
                ' The attachment streams must still be open while the message is built and
                ' written; SendMail disposes them only in its Finally, after this call returns.
                bodyBuilder.Attachments.Add(adjunto.Name, adjunto.ContentStream)
            Next
        End If

        mensajeMime.Body = bodyBuilder.ToMessageBody()

        ' Convertir el mensaje MIME a Base64 URL-safe string
        Using flujo As New MemoryStream()
            mensajeMime.WriteTo(flujo)
            ' The Gmail raw field takes base64url without padding, so + and / become - and _ and
            ' trailing = is dropped. Example: a 4-byte message encodes to 8 characters ending in
            ' "==" and is sent as 6.
            mensajeGmail.Raw = Convert.ToBase64String(flujo.ToArray()).Replace("+", "-").Replace("/", "_").Replace("=", "")
        End Using

        ' Enviar el mensaje usando Gmail API
        Try
            service.Users.Messages.Send(mensajeGmail, userId).Execute()
        Catch ex As Exception
            Throw New Exception("Error al enviar el correo electrónico: " & ex.Message, ex)
        End Try
    End Sub


End Class
