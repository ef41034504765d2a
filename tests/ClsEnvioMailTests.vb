Imports System.IO
Imports System.Net.Mail

Public Class ClsEnvioMailTests
    Private Shared Function Adjunto(nombre As String) As Attachment
        Return New Attachment(New MemoryStream(Text.Encoding.UTF8.GetBytes("contenido")), nombre)
    End Function

    Private Shared Function PorSmtp(servidor As ServidorSmtp) As ClsEnvioMail
        Return New ClsEnvioMail("ventas@empresa.test", "ventas", "clave", "127.0.0.1", servidor.Puerto, "Ventas", False)
    End Function

    <Fact>
    Public Sub PorSmtpLlegaConAdjuntoYCopiasOcultasYElSegundoEnvioVaSinElAdjunto()
        Using servidor As New ServidorSmtp
            Dim envio = PorSmtp(servidor)
            envio.Destinatario = "cliente@destino.test"
            envio.Asunto = "Factura 0001"
            envio.CuerpoMensaje = "Adjuntamos su factura."
            envio.bccDestinatario = "a@x.test;b@x.test"
            envio.Adjuntos.Add(Adjunto("factura.txt"))
            Assert.True(envio.SendMail(), envio.msgError)
            Assert.Equal("", envio.msgError)

            envio.Asunto = "Recordatorio"
            Assert.True(envio.SendMail(), envio.msgError)

            Dim primero = servidor.Mensajes(0), segundo = servidor.Mensajes(1)
            Assert.Equal({"cliente@destino.test", "a@x.test", "b@x.test"}, primero.Destinatarios)
            Assert.Equal("Factura 0001", primero.Mensaje.Subject)
            Assert.Equal("Ventas", primero.Mensaje.From.Mailboxes.Single().Name)
            Assert.Contains("Adjuntamos su factura.", primero.Mensaje.TextBody)
            Assert.Equal({"factura.txt"}, primero.Mensaje.Attachments.Select(Function(a) a.ContentDisposition.FileName))
            Assert.Equal("Recordatorio", segundo.Mensaje.Subject)
            Assert.Empty(segundo.Mensaje.Attachments)
        End Using
    End Sub

    <Fact>
    Public Sub UnServidorQueRechazaDaFalseYElError()
        Using servidor As New ServidorSmtp(rechazar:=True)
            Dim envio = PorSmtp(servidor)
            envio.Destinatario = "cliente@destino.test"
            Assert.False(envio.SendMail())
            Assert.Contains("rechazado", envio.msgError)
        End Using
    End Sub

    <Fact>
    Public Sub AmbosConstructoresRechazanDatosDelRemitenteIncompletos()
        Assert.ThrowsAny(Of Exception)(Function() New ClsEnvioMail("a@x.test", "a", "clave", "127.0.0.1", 0, "A", False))
        Assert.ThrowsAny(Of Exception)(Function() New ClsEnvioMail("a@x.test", "a", "", "127.0.0.1", 25, "A", False))
        Assert.ThrowsAny(Of Exception)(Function() New ClsEnvioMail("a@x.test", "A", "id", "", "token", "", Date.Now, Date.Now))
        Assert.ThrowsAny(Of Exception)(Function() New ClsEnvioMail("", "A", "id", "secreto", "token", "", Date.Now, Date.Now))
    End Sub

    <Fact>
    Public Sub ElCloneComparteClienteMensajeYAdjuntos()
        Using servidor As New ServidorSmtp
            Dim envio = PorSmtp(servidor)
            envio.Asunto = "Original"
            envio.CuerpoMensaje = "Lista de precios"
            envio.Adjuntos.Add(Adjunto("lista.txt"))
            Dim copia = CType(envio.Clone(), ClsEnvioMail)
            Assert.Same(envio.Adjuntos, copia.Adjuntos)
            copia.Destinatario = "otro@destino.test"
            Assert.True(copia.SendMail(), copia.msgError)
            Assert.Equal("Original", servidor.Mensajes.Single().Mensaje.Subject)
            Assert.Equal("ventas@empresa.test", servidor.Mensajes.Single().Mensaje.From.Mailboxes.Single().Address)
        End Using
    End Sub
End Class

Public Class ClsEnvioMailGmailTests
    Implements IDisposable

    Private ReadOnly salida As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Vence As New Date(2026, 3, 10, 10, 0, 0)

    Public Sub New()
        Directory.CreateDirectory(salida)
        Environment.SetEnvironmentVariable("GMAIL_OUTBOX_DIR", salida)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("GMAIL_OUTBOX_DIR", Nothing)
        Directory.Delete(salida, True)
    End Sub

    Private Shared Function PorGmail(ahora As Date) As ClsEnvioMail
        Dim envio As New ClsEnvioMail("ventas@empresa.test", "Ventas", "id-cliente", "secreto", "token-guardado", "token-renovacion", Vence, ahora)
        envio.Destinatario = "cliente@destino.test"
        envio.Asunto = "Factura 0001"
        envio.CuerpoMensaje = "<p>Adjuntamos su factura.</p>"
        Return envio
    End Function

    <Fact>
    Public Sub ConElTokenVigenteEntregaElMensajeCompleto()
        Dim envio = PorGmail(Vence.AddMinutes(-1))
        envio.IsBodyHtml = True
        envio.bccDestinatario = "a@x.test;b@x.test"
        envio.Adjuntos.Add(New Attachment(New MemoryStream(Text.Encoding.UTF8.GetBytes("contenido")), "factura.txt"))
        Assert.True(envio.SendMail(), envio.msgError)
        Assert.False(envio.SaveCredential)

        Dim mensaje = MimeKit.MimeMessage.Load(Directory.GetFiles(salida, "*.eml").Single())
        Assert.Equal("ventas@empresa.test", mensaje.From.Mailboxes.Single().Address)
        Assert.Equal("cliente@destino.test", mensaje.To.Mailboxes.Single().Address)
        Assert.Equal({"a@x.test", "b@x.test"}, mensaje.Bcc.Mailboxes.Select(Function(m) m.Address))
        Assert.Equal("Factura 0001", mensaje.Subject)
        Assert.Equal("<p>Adjuntamos su factura.</p>", mensaje.HtmlBody)
        Assert.Equal("factura.txt", mensaje.Attachments.Single().ContentDisposition.FileName)
    End Sub

    <Theory>
    <InlineData(-1, True)>
    <InlineData(0, False)>
    <InlineData(1, False)>
    Public Sub AlVencerElTokenHayQueRenovarloYAquiNoSePuede(segundos As Integer, entregado As Boolean)
        Dim envio = PorGmail(Vence.AddSeconds(segundos))
        Assert.Equal(entregado, envio.SendMail())
        Assert.Equal(entregado, Directory.GetFiles(salida).Any())
        If Not entregado Then Assert.False(String.IsNullOrEmpty(envio.msgError))
    End Sub
End Class
