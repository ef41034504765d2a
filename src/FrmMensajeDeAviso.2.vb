Public Class FrmMensajeDeAviso

    Public Sub New(title As String, cuerpo As String)
        InitializeComponent()
        lblTitleAviso.Text = title
        lblMensajeAviso.Text = cuerpo

        ' The icon comes from the project's warning resource, converted to a bitmap.
        picAviso.Image = My.Resources.warning.ToBitmap()
    End Sub
End Class
