Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' An OpenSSH server (Debian's openssh-server) on 127.0.0.1 and a free port, with its own host key
''' and configuration, for the SFTP test. It lets in the local account sftpprueba by password; the
''' account comes from .ci/run.
''' </summary>
Public Class ServidorSftp
    Implements IDisposable

    Public Const Usuario As String = "sftpprueba"
    Public Const Clave As String = "clave-sftp"
    Private ReadOnly carpeta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly sshd As Process
    Public ReadOnly Puerto As Integer

    Public Sub New()
        ' Binding to port 0 lets the operating system choose a free port. It is read and the
        ' listener is released so sshd can bind the same number.
        Dim libre As New TcpListener(IPAddress.Loopback, 0)
        libre.Start()
        Puerto = CType(libre.LocalEndpoint, IPEndPoint).Port
        libre.Stop()
        Dim clave = Path.Combine(carpeta, "clave_host")
        ' The empty -N passphrase lets sshd load the host key without a prompt. WaitForExit makes
        ' sure the key file exists before the configuration names it.
        Process.Start("ssh-keygen", $"-q -t ed25519 -N """" -f {clave}").WaitForExit()
        Dim config = Path.Combine(carpeta, "sshd_config")
        File.WriteAllLines(config, {$"Port {Puerto}", "ListenAddress 127.0.0.1", $"HostKey {clave}", $"PidFile {Path.Combine(carpeta, "sshd.pid")}",
                                    "PasswordAuthentication yes", "KbdInteractiveAuthentication no", "UsePAM no", "Subsystem sftp internal-sftp"})
        ' sshd refuses to start without this directory; CreateDirectory does nothing if it already
        ' exists.
        Directory.CreateDirectory("/run/sshd")
        ' -D keeps sshd in the foreground, so this Process is the daemon itself and Dispose can
        ' kill it. -e sends its log to the redirected stderr used in the error below.
        sshd = Process.Start(New ProcessStartInfo("/usr/sbin/sshd", $"-D -e -f {config}") With {.UseShellExecute = False, .RedirectStandardError = True})
        ' The loop polls at most 100 times, 100 ms apart, about ten seconds in all. The
        ' constructor returns only after a TCP connect succeeds.
        For intento = 1 To 100
            Try
                Using prueba As New TcpClient("127.0.0.1", Puerto)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException("sshd no arrancó: " & sshd.StandardError.ReadToEnd())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is skipped when sshd has already exited. Waiting for exit comes before deleting the
        ' folder that holds its key, configuration and pid file.
        If Not sshd.HasExited Then sshd.Kill()
        sshd.WaitForExit()
        Directory.Delete(carpeta, True)
    End Sub
End Class
