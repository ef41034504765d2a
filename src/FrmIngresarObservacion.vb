''' <summary>
''' Prompts for a line of text limited to a given length, with a title, prompt and preloaded text
''' supplied by the caller. Loading updates the length counter and selects the text so typing
''' replaces it. Each key release refreshes the counter and enables Accept only for non-empty text.
''' Accept returns the text in Tag with OK, and Cancel returns an empty Tag.
''' </summary>
Public Class FrmIngresarObservacion

    Public Sub New(ByVal tituloFormulario As String, ByVal textoAMostrar As String, ByVal textoAPreCargar As String, ByVal cantMaxCaracteres As Integer)
        InitializeComponent()
        lbl.Text = textoAMostrar
        Text = tituloFormulario
        tbx.MaxLength = cantMaxCaracteres
        tbx.Text = textoAPreCargar
    End Sub

    Private Sub FrmIngresarObservacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        calcularCaracteres()
        tbx.Focus()
        tbx.SelectAll()
    End Sub

    Private Sub calcularCaracteres()
        ' Shows typed versus allowed length, for example 12/200.
        lblContador.Text = CStr(tbx.Text.Length) & "/" & CStr(tbx.MaxLength)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.Tag = tbx.Text
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Tag = ""
        Me.DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub tbx_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx.KeyUp
        calcularCaracteres()
        btnAceptar.Enabled = tbx.Text.Length > 0
    End Sub

End Class
