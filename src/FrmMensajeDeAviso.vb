''' <summary>
''' Warning box showing a caller-supplied title and message beside the warning icon resource.
''' </summary>
Public Class FrmMensajeDeAviso

    Public Sub New(ByVal title As String, ByVal cuerpo As String)
        InitializeComponent()
        lblTitleAviso.Text = title
        lblMensajeAviso.Text = cuerpo
        picAviso.Image = My.Resources.warning.ToBitmap()
    End Sub

End Class
