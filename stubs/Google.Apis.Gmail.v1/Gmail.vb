' Stand-in for Google.Apis.Gmail.v1. The Gmail API is a server and is not rebuilt: sending a
' message decodes its Raw text (base64url) and writes the MIME message as a .eml file into the
' folder that the environment variable GMAIL_OUTBOX_DIR names. Google.Apis, Google.Apis.Auth and
' their services are the real packages.
Imports System.IO
Imports Google.Apis.Services

Namespace Global.Google.Apis.Gmail.v1

    ''' <summary>
    ''' A caller sets Message.Raw, takes a SendRequest from Users.Messages.Send and calls Execute,
    ''' which fails unless the outbox folder already exists.
    ''' </summary>
    Public Class GmailService
        Inherits BaseClientService

        Public Const VariableCarpetaSalida As String = "GMAIL_OUTBOX_DIR"

        Public Class Scope
            Public Const GmailSend As String = "https://www.googleapis.com/auth/gmail.send"
        End Class

        Public Sub New(initializer As Initializer)
            MyBase.New(initializer)
            Users = New UsersResource()
        End Sub

        Public ReadOnly Property Users As UsersResource

        Public Overrides ReadOnly Property Name As String
            Get
                Return "gmail"
            End Get
        End Property

        Public Overrides ReadOnly Property BaseUri As String
            Get
                Return "https://gmail.googleapis.com/"
            End Get
        End Property

        Public Overrides ReadOnly Property BasePath As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property Features As IList(Of String)
            Get
                Return New List(Of String)
            End Get
        End Property
    End Class

    Public Class UsersResource
        Public ReadOnly Property Messages As New MessagesResource

        Public Class MessagesResource
            Public Function Send(body As Data.Message, userId As String) As SendRequest
                Return New SendRequest(body, userId)
            End Function

            Public Class SendRequest
                Private ReadOnly mensaje As Data.Message
                Private ReadOnly usuario As String

                Friend Sub New(body As Data.Message, userId As String)
                    mensaje = body
                    usuario = userId
                End Sub

                ''' <summary>Delivers the message into the outbox folder and returns it.</summary>
                Public Function Execute() As Data.Message
                    Dim carpeta = Environment.GetEnvironmentVariable(GmailService.VariableCarpetaSalida)
                    If String.IsNullOrEmpty(carpeta) OrElse Not Directory.Exists(carpeta) Then
                        Throw New IOException("No se puede entregar el mensaje de " & usuario & ": no hay carpeta de salida.")
                    End If
                    Dim base64 = mensaje.Raw.Replace("-", "+").Replace("_", "/")
                    ' Unlike the real Execute, nothing is posted: base64url is turned back into
                    ' padded base64, so 6 characters get two '='.
                    base64 &= New String("="c, (4 - base64.Length Mod 4) Mod 4)
                    File.WriteAllBytes(Path.Combine(carpeta, Guid.NewGuid().ToString("N") & ".eml"), Convert.FromBase64String(base64))
                    Return mensaje
                End Function
            End Class
        End Class
    End Class

    Namespace Data
        Public Class Message
            Public Property Raw As String
        End Class
    End Namespace

End Namespace
