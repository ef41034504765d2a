' Stand-in for the Thinfinity VirtualUI SDK, which the vendor ships as a source file compiled into
' the program. The VirtualUI host is not rebuilt: Active is True only where the environment
' variable VIRTUALUI_DOWNLOAD_DIR names an existing folder (the program runs under VirtualUI), and
' DownloadFile then hands the file over by copying it into that folder.
Imports System.IO

Namespace Cybele.Thinfinity

    Public Delegate Sub JSPropertySet(Parent As IJSObject, Prop As IJSProperty)
    Public Delegate Sub JSMethodCallback(Parent As IJSObject, Method As IJSMethod)

    Public Interface IJSObject
    End Interface

    Public Interface IJSProperty
    End Interface

    Public Interface IJSMethod
    End Interface

    Public Interface IJSBinding
        Sub [Set](Parent As IJSObject, Prop As IJSProperty)
    End Interface

    Public Interface IJSCallback
        Sub Callback(Parent As IJSObject, Method As IJSMethod)
    End Interface

    Public Class VirtualUI
        Inherits VirtualUILibrary

        Public Const VariableCarpetaDescargas As String = "VIRTUALUI_DOWNLOAD_DIR"

        Private ReadOnly Property CarpetaDescargas As String
            Get
                Return Environment.GetEnvironmentVariable(VariableCarpetaDescargas)
            End Get
        End Property

        Public ReadOnly Property Active As Boolean
            Get
                Return Not String.IsNullOrEmpty(CarpetaDescargas) AndAlso Directory.Exists(CarpetaDescargas)
            End Get
        End Property

        Public Sub DownloadFile(LocalFilename As String)
            File.Copy(LocalFilename, Path.Combine(CarpetaDescargas, Path.GetFileName(LocalFilename)), True)
        End Sub
    End Class

End Namespace
