''' <summary>
''' Covers three small forms, each shown through Dialogo.Mostrar with a callback that inspects and
''' drives controls by name. The first is a warning with a title, a body and an icon. The second is
''' an observation box with a character counter, whose text comes back in Tag. The third is an image
''' viewer that steps through ImageHelp items and returns the pressed button as the dialog result.
''' </summary>
Public Class FrmMensajeDeAvisoTests
    <Fact>
    Public Sub MuestraTituloCuerpoYElIconoDeAviso()
        Dim frm As New FrmMensajeDeAviso("Atención", "El cliente tiene saldo vencido")
        Dialogo.Mostrar(frm, Sub(f)
                                 Assert.Equal("Atención", Control(Of Label)(f, "lblTitleAviso").Text)
                                 Assert.Equal("El cliente tiene saldo vencido", Control(Of Label)(f, "lblMensajeAviso").Text)
                                 Assert.NotNull(Control(Of PictureBox)(f, "picAviso").Image)
                             End Sub)
    End Sub
End Class

Public Class FrmIngresarObservacionTests
    <Fact>
    Public Sub AceptarDevuelveElTextoEnTag()
        ' Arguments are caption, prompt, initial text and a maximum length of 250.
        Dim frm As New FrmIngresarObservacion("Observación", "Ingrese la observación", "", 250)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Dim tbx = Control(Of TextBox)(f, "tbx")
                                           tbx.Text = "Entregar por la tarde"
                                           ' Sends a key after the text is set. The counter reads
                                           ' 21 because "Entregar por la tarde" has 21 characters.
                                           Tecla(tbx, Keys.E)
                                           Assert.Equal("21/250", Control(Of Label)(f, "lblContador").Text)
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        ' Tag holds the accepted text.
        Assert.Equal("Entregar por la tarde", frm.Tag)
    End Sub

    <Fact>
    Public Sub ElContadorCuentaLoPrecargadoVaciarDeshabilitaYCancelarVaciaTag()
        Dim frm As New FrmIngresarObservacion("Observación", "Texto", "Hola mundo", 20)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Assert.Equal("Hola mundo", Control(Of TextBox)(f, "tbx").Text)
                                           ' The counter starts from the preloaded text: "Hola
                                           ' mundo" is 10 characters out of 20.
                                           Assert.Equal("10/20", Control(Of Label)(f, "lblContador").Text)
                                           Control(Of TextBox)(f, "tbx").Text = ""
                                           Tecla(Control(Of TextBox)(f, "tbx"), Keys.Back)
                                           Assert.Equal("0/20", Control(Of Label)(f, "lblContador").Text)
                                           ' Aceptar is disabled while the text is empty.
                                           Assert.False(Control(Of Button)(f, "btnAceptar").Enabled)
                                           Control(Of Button)(f, "btnCancelar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.Cancel, res)
        ' Cancel leaves Tag empty even though text was preloaded.
        Assert.Equal("", frm.Tag)
    End Sub
End Class

Public Class FrmImagenesTests
    Private Shared Function Imagenes() As List(Of ImageHelp)
        Return New List(Of ImageHelp) From {
            New ImageHelp With {.Imagen = New Bitmap(4, 4), .Texto = "Frente"},
            New ImageHelp With {.Imagen = New Bitmap(6, 6), .Texto = "Dorso"}}
    End Function

    <Fact>
    Public Sub MuestraLasImagenesConSuTextoYDevuelveElBoton()
        Dim lst = Imagenes()
        ' Two-argument constructor; with it, Escape later gives No.
        Dim frm As New FrmImagenes("Fotos del producto", lst)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Assert.Equal("Fotos del producto", Control(Of Label)(f, "lblTitulo").Text)
                                           Assert.Equal("Frente", Control(Of Label)(f, "lblResaltar").Text)
                                           Control(Of Button)(f, "btnRight").PerformClick()
                                           ' Assert.Same checks that the PictureBox shows the
                                           ' given Bitmap instance itself.
                                           Assert.Same(lst(1).Imagen, Control(Of PictureBox)(f, "pbxImagen").Image)
                                           Assert.Equal("Dorso", Control(Of Label)(f, "lblResaltar").Text)
                                           ' A real Escape key rather than a button click.
                                           Xdotool(f, "key Escape")
                                       End Sub)
        Assert.Equal(DialogResult.No, res)
    End Sub

    <Fact>
    Public Sub LaDerechaDaLaVueltaYLaIzquierdaSeDetieneEnLaPrimera()
        ' Overload taking a location and MessageBoxButtons.OK.
        Dim frm As New FrmImagenes(New Point(5, 5), "Fotos", Imagenes(), MessageBoxButtons.OK)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Dim texto = Control(Of Label)(f, "lblResaltar")
                                           Control(Of Button)(f, "btnRight").PerformClick()
                                           ' Two steps right from the first of two images wrap
                                           ' back to Frente.
                                           Control(Of Button)(f, "btnRight").PerformClick()
                                           Assert.Equal("Frente", texto.Text)
                                           Control(Of Button)(f, "btnLeft").PerformClick()
                                           ' Left at the first image stays there instead of
                                           ' wrapping to the last.
                                           Assert.Equal("Frente", texto.Text)
                                           Assert.Equal("Aceptar", Control(Of Button)(f, "btn1").Text)
                                           ' With OK, only btn1 shows, labelled Aceptar; btn2 is
                                           ' hidden.
                                           Assert.False(Control(Of Button)(f, "btn2").Visible)
                                           Control(Of Button)(f, "btn1").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
    End Sub
End Class
