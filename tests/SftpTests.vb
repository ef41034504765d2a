Imports System.IO

Public Class SftpTests
    <Fact>
    Public Sub SubeElArchivoAlDirectorioDelUsuario()
        Dim carpeta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim nombre = "respaldo_" & Guid.NewGuid().ToString("N") & ".zip"
        File.WriteAllBytes(Path.Combine(carpeta, nombre), {80, 75, 3, 4, 42})
        ' The server runs on this machine, so the upload can be read straight from the account's
        ' home folder.
        Dim subido = Path.Combine("/home", ServidorSftp.Usuario, nombre)
        ' Leaving the Using block stops sshd before the uploaded file and the local folder are
        ' deleted.
        Using servidor As New ServidorSftp
            FuncUtiles.SubirArchivoSFTP("127.0.0.1", ServidorSftp.Usuario, ServidorSftp.Clave, servidor.Puerto, carpeta, nombre)
            Assert.Equal(File.ReadAllBytes(Path.Combine(carpeta, nombre)), File.ReadAllBytes(subido))
        End Using
        File.Delete(subido)
        Directory.Delete(carpeta, True)
    End Sub
End Class
