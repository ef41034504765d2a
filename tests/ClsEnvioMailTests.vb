Imports System.IO
Imports System.Net.Mail

Public Class ClsEnvioMailTests
    Private Shared Function Adjunto(nombre As String) As Attachment
        ' Builds an in-memory attachment; the name given becomes its name.
        Return New Attachment(New MemoryStream(Text.Encoding.UTF8.GetBytes("contenido")), nombre)
    End Function

    Private Shared Function PorSmtp(servidor As ServidorSmtp) As ClsEnvioMail
        Return New ClsEnvioMail("ventas@empresa.test", "ventas", "clave", "127.0.0.1", servidor.Puerto, "Ventas", False)
    End Function

    <Fact>
    Public Sub PorSmtpLlegaConAdjuntoYCopiasOcultasYElSegundoEnvioVaSinElAdjunto()
        Using servidor As New ServidorSmtp
            Dim mje As String = ""
            ' CrearMail returns Nothing and fills mje when the sender data is rejected, as the
            ' next test shows; here the data is complete.
            Dim envio = FuncUtiles.CrearMail("ventas@empresa.test", "ventas", "clave", "127.0.0.1", servidor.Puerto, "Ventas", False, mje)
            ' The last argument ends up as the attachment's Content-ID, and the .pdf extension
            ' gives application/pdf; both are checked below.
            FuncUtiles.AgregarAdjuntoAMail(envio, Text.Encoding.UTF8.GetBytes("%PDF"), "factura.pdf", "", "factura")
            ' The Bcc string has an empty entry and a trailing semicolon, yet only the two real
            ' addresses reach the server. msgError is the assert message, so a failure shows the
            ' reason.
            Assert.True(FuncUtiles.EnviarMail(envio, "cliente@destino.test", "Factura 0001", "Adjuntamos su factura.", False, "a@x.test;;b@x.test;"), envio.msgError)
            Assert.Equal("", envio.msgError)
            ' The same envio is reused, and its attachment does not go out again, as the empty
            ' Attachments below shows.
            Assert.True(FuncUtiles.EnviarMail(envio, "otro@destino.test", "Recordatorio", "<b>Vence hoy</b>", True), envio.msgError)

            Dim primero = servidor.Mensajes(0), segundo = servidor.Mensajes(1)
            ' Both Bcc addresses are delivered along with the To address.
            Assert.Equal({"cliente@destino.test", "a@x.test", "b@x.test"}, primero.Destinatarios)
            Assert.Equal("ventas", primero.Usuario)
            Assert.Equal("Factura 0001", primero.Mensaje.Subject)
            Assert.Equal("Ventas", primero.Mensaje.From.Mailboxes.Single().Name)
            Assert.Contains("Adjuntamos su factura.", primero.Mensaje.TextBody)
            Dim adjunto = primero.Mensaje.Attachments.Single()
            Assert.Equal("factura.pdf", adjunto.ContentDisposition.FileName)
            Assert.Equal("application/pdf", adjunto.ContentType.MimeType)
            Assert.Equal("factura", adjunto.ContentId)
            Assert.Equal({"otro@destino.test"}, segundo.Destinatarios)
            Assert.Equal("Recordatorio", segundo.Mensaje.Subject)
            Assert.Contains("<b>Vence hoy</b>", segundo.Mensaje.HtmlBody)
            Assert.Empty(segundo.Mensaje.Attachments)
        End Using
    End Sub

    <Fact>
    Public Sub SinRemitenteCompletoNoHayEnvioYSeDiceElMotivo()
        Dim mje As String = ""
        ' There is no exception: CrearMail returns Nothing, and its message names the sender.
        Assert.Null(FuncUtiles.CrearMail("a@x.test", "a", "clave", "127.0.0.1", 0, "A", False, mje))
        Assert.Contains("remitente", mje)
        ' The Gmail variant behaves the same way, here with an empty client id and refresh token.
        Assert.Null(FuncUtiles.CrearMailWithAuthGmail("a@x.test", "A", "", "secreto", "token", "", Date.Now, Date.Now, mje))
        Assert.Contains("Gmail", mje)
        ' A Nothing envio gives False instead of throwing.
        Assert.False(FuncUtiles.EnviarMail(Nothing, "a@x.test", "Asunto", "Cuerpo", False))
        ' The extension is matched regardless of case; one without its own type, such as .jpeg
        ' here, falls back to application/octet-stream.
        Assert.Equal({"image/tiff", "text/plain", "application/octet-stream"}, {FuncUtiles.getMediaFormat("foto.TIFF"), FuncUtiles.getMediaFormat("a.txt"), FuncUtiles.getMediaFormat("foto.jpeg")})
    End Sub

    <Fact>
    Public Sub UnServidorQueRechazaDaFalseYElError()
        Using servidor As New ServidorSmtp(rechazar:=True)
            Dim envio = PorSmtp(servidor)
            envio.Destinatario = "cliente@destino.test"
            ' A rejecting server makes SendMail return False, with the reason in msgError.
            Assert.False(envio.SendMail())
            Assert.Contains("rechazado", envio.msgError)
        End Using
    End Sub

    <Fact>
    Public Sub AmbosConstructoresRechazanDatosDelRemitenteIncompletos()
        ' Unlike CrearMail, the constructors throw: the first with an empty password, the second
        ' with an empty sender address.
        Assert.ThrowsAny(Of Exception)(Function() New ClsEnvioMail("a@x.test", "a", "", "127.0.0.1", 25, "A", False))
        Assert.ThrowsAny(Of Exception)(Function() New ClsEnvioMail("", "A", "id", "secreto", "token", "", Date.Now, Date.Now))
    End Sub

    <Fact>
    Public Sub ElCloneComparteClienteMensajeYAdjuntos()
        Using servidor As New ServidorSmtp
            Dim envio = PorSmtp(servidor)
            envio.Asunto = "Original"
            envio.CuerpoMensaje = "Lista de precios"
            envio.Adjuntos.Add(Adjunto("lista.txt"))
            ' Clone shares the Adjuntos list itself, and the copy sends with the original's
            ' subject and sender.
            Dim copia = CType(envio.Clone(), ClsEnvioMail)
            Assert.Same(envio.Adjuntos, copia.Adjuntos)
            copia.Destinatario = "otro@destino.test"
            Assert.True(copia.SendMail(), copia.msgError)
            ' Single also proves that only the copy's send reached the server.
            Assert.Equal("Original", servidor.Mensajes.Single().Mensaje.Subject)
            Assert.Equal("ventas@empresa.test", servidor.Mensajes.Single().Mensaje.From.Mailboxes.Single().Address)
        End Using
    End Sub
End Class

Public Class ClsEnvioMailGmailTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder. The Gmail path
    ''' writes each delivered message there as an .eml file, which the tests read back.
    ''' </summary>
    Private ReadOnly salida As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Vence As New Date(2026, 3, 10, 10, 0, 0)

    Public Sub New()
        Directory.CreateDirectory(salida)
        ' The environment variable is process-wide; the assembly disables parallel test runs, so
        ' two tests never share it at the same time.
        Environment.SetEnvironmentVariable("GMAIL_OUTBOX_DIR", salida)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The variable is cleared before the folder is deleted so that nothing later points at a
        ' missing directory.
        Environment.SetEnvironmentVariable("GMAIL_OUTBOX_DIR", Nothing)
        Directory.Delete(salida, True)
    End Sub

    Private Shared Function PorGmail(ahora As Date) As ClsEnvioMail
        ' The expiry of the stored token is judged against the caller's "ahora", not the system
        ' clock.
        Dim envio As New ClsEnvioMail("ventas@empresa.test", "Ventas", "id-cliente", "secreto", "token-guardado", "token-renovacion", Vence, ahora)
        envio.Destinatario = "cliente@destino.test"
        envio.Asunto = "Factura 0001"
        envio.CuerpoMensaje = "<p>Adjuntamos su factura.</p>"
        Return envio
    End Function

    <Fact>
    Public Sub ConElTokenVigenteEntregaElMensajeCompleto()
        Dim envio = FuncUtiles.CrearMailWithAuthGmail("ventas@empresa.test", "Ventas", "id-cliente", "secreto", "token-guardado", "token-renovacion", Vence, Vence.AddMinutes(-1))
        FuncUtiles.AgregarAdjuntoAMail(envio, Text.Encoding.UTF8.GetBytes("contenido"), "factura.txt", "")
        Assert.True(FuncUtiles.EnviarMail(envio, "cliente@destino.test", "Factura 0001", "<p>Adjuntamos su factura.</p>", True, "a@x.test;b@x.test"), envio.msgError)
        ' A token that is still valid one minute before expiry is used as it is, and
        ' SaveCredential stays False.
        Assert.False(envio.SaveCredential)

        Dim mensaje = MimeKit.MimeMessage.Load(Directory.GetFiles(salida, "*.eml").Single())
        Assert.Equal("ventas@empresa.test", mensaje.From.Mailboxes.Single().Address)
        Assert.Equal("cliente@destino.test", mensaje.To.Mailboxes.Single().Address)
        Assert.Equal({"a@x.test", "b@x.test"}, mensaje.Bcc.Mailboxes.Select(Function(m) m.Address))
        Assert.Equal("Factura 0001", mensaje.Subject)
        Assert.Equal("<p>Adjuntamos su factura.</p>", mensaje.HtmlBody)
        Assert.Equal("factura.txt", mensaje.Attachments.Single().ContentDisposition.FileName)
    End Sub

    ''' <summary>
    ''' One second before Vence the stored token is used and the mail is delivered. At Vence itself
    ''' the token counts as expired and cannot be renewed here, so no file is written and msgError
    ''' is set.
    ''' </summary>
    <Theory>
    <InlineData(-1, True)>
    <InlineData(0, False)>
    Public Sub AlVencerElTokenHayQueRenovarloYAquiNoSePuede(segundos As Integer, entregado As Boolean)
        Dim envio = PorGmail(Vence.AddSeconds(segundos))
        Assert.Equal(entregado, envio.SendMail())
        Assert.Equal(entregado, Directory.GetFiles(salida).Any())
        If Not entregado Then Assert.False(String.IsNullOrEmpty(envio.msgError))
    End Sub
End Class
