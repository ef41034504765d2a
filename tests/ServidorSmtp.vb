Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A small SMTP server on 127.0.0.1 for the mail tests: it keeps each message it accepts with its
''' envelope and the user it signed in as, or refuses every message when asked to.
''' </summary>
Public Class ServidorSmtp
    Implements IDisposable

    ''' <summary>
    ''' Data collected for one accepted message: RCPT TO addresses, the AUTH LOGIN user name and the
    ''' parsed MIME message.
    ''' </summary>
    Public Class Recibido
        Public Property Destinatarios As New List(Of String)
        Public Property Usuario As String
        Public Property Mensaje As MimeKit.MimeMessage
    End Class

    ''' <summary>
    ''' Port 0 lets the operating system pick a free port; Puerto reads it back once Start has run.
    ''' </summary>
    Private ReadOnly escucha As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly rechazar As Boolean
    Public ReadOnly Mensajes As New List(Of Recibido)

    Public Sub New(Optional rechazar As Boolean = False)
        Me.rechazar = rechazar
        escucha.Start()
        ' The thread runs in the background, so a blocked AcceptTcpClient never keeps the test
        ' process alive after the tests end.
        Dim hilo As New Threading.Thread(AddressOf Atender) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Public ReadOnly Property Puerto As Integer
        Get
            Return CType(escucha.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Clients are served one at a time, in order. actual is replaced after each stored message, so
    ''' several messages on one connection keep separate recipients and only the first carries the
    ''' user name.
    ''' </summary>
    Private Sub Atender()
        Try
            Do
                Using cliente = escucha.AcceptTcpClient(), flujo = cliente.GetStream()
                    Dim lector As New StreamReader(flujo)
                    Dim escritor As New StreamWriter(flujo) With {.AutoFlush = True, .NewLine = vbCrLf}
                    Dim actual As New Recibido
                    escritor.WriteLine("220 localhost")
                    Do
                        Dim linea = lector.ReadLine()
                        ' A closed connection, seen as Nothing, ends the session the same way as
                        ' QUIT.
                        If linea Is Nothing OrElse linea.ToUpper() = "QUIT" Then
                            escritor.WriteLine("221 Adios")
                            Exit Do
                        ElseIf linea.ToUpper().StartsWith("EHLO") Then
                            escritor.WriteLine("250-localhost")
                            escritor.WriteLine("250 AUTH LOGIN")
                            Continue Do
                        ElseIf linea.ToUpper() = "AUTH LOGIN" Then
                            ' The client answers each 334 prompt with a base64 line. Only the user
                            ' name is decoded and kept; the password line is read, discarded and
                            ' accepted regardless.
                            escritor.WriteLine("334 VXNlcm5hbWU6")
                            actual.Usuario = Text.Encoding.UTF8.GetString(Convert.FromBase64String(lector.ReadLine()))
                            escritor.WriteLine("334 UGFzc3dvcmQ6")
                            lector.ReadLine()
                            escritor.WriteLine("235 OK")
                            Continue Do
                        ElseIf linea.ToUpper().StartsWith("RCPT TO:") Then
                            actual.Destinatarios.Add(linea.Substring(8).Trim(" "c, "<"c, ">"c))
                        ElseIf linea.ToUpper() = "DATA" AndAlso rechazar Then
                            escritor.WriteLine("554 Mensaje rechazado")
                            Continue Do
                        ElseIf linea.ToUpper() = "DATA" Then
                            escritor.WriteLine("354 Termine con un punto")
                            Dim datos As New Text.StringBuilder
                            linea = lector.ReadLine()
                            ' Reading stops at the lone "." line. A line starting with ".." loses
                            ' one dot, undoing the client's dot-stuffing.
                            Do Until linea = "."
                                datos.Append(If(linea.StartsWith(".."), linea.Substring(1), linea)).Append(vbCrLf)
                                linea = lector.ReadLine()
                            Loop
                            actual.Mensaje = MimeKit.MimeMessage.Load(New MemoryStream(Text.Encoding.UTF8.GetBytes(datos.ToString())))
                            ' The test thread reads Mensajes while this thread adds to it, hence
                            ' the lock.
                            SyncLock Mensajes
                                Mensajes.Add(actual)
                            End SyncLock
                            actual = New Recibido
                        End If
                        escritor.WriteLine("250 OK")
                    Loop
                End Using
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the pending AcceptTcpClient throw, which the filtered Catch
        ' swallows, ending the background thread.
        escucha.Stop()
    End Sub
End Class
