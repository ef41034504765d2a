''' <summary>
''' Modal prompt for a short note. The caller reads the typed text from Tag after the dialog closes.
''' </summary>
Public Class FrmIngresarObservacion
    Public Sub New(ByVal tituloFormulario As String, ByVal textoAMostrar As String,
                   ByVal textoAPreCargar As String, ByVal cantMaxCaracteres As Integer)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        lbl.Text = textoAMostrar
        Me.Text = tituloFormulario
        ' The counter's denominator is read back from MaxLength.
        tbx.MaxLength = cantMaxCaracteres
        tbx.Text = textoAPreCargar

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub FrmIngresarObservacion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Counting on load makes preloaded text show at once, e.g. "12/250".
        calcularCaracteres()
        tbx.Focus()
        tbx.SelectAll()
    End Sub

    Private Sub calcularCaracteres()
        lblContador.Text = tbx.Text.Length & "/" & tbx.MaxLength
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Me.Tag = tbx.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' On cancel, Tag holds an empty string rather than the previous text.
        Me.Tag = ""
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub tbx_KeyUp(sender As Object, e As KeyEventArgs) Handles tbx.KeyUp
        calcularCaracteres()
        btnAceptar.Enabled = tbx.Text.Length > 0
    End Sub
End Class
