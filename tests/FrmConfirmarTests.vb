''' <summary>
''' Checks FrmConfirmar: which DialogResult each button and the Enter and Escape keys give for each
''' MessageBoxButtons set. It also checks the default Spanish button texts and their overrides, a
''' given location, and Tag, which holds the state of the Recordar check box.
''' </summary>
Public Class FrmConfirmarTests
    <Fact>
    Public Sub ElBotonPulsadoDaElResultadoYElTagRecuerda()
        ' verChkRecordar shows the check box, and the second argument appears in lblResaltar.
        Dim frm As New FrmConfirmar("¿Guardar los cambios?", "Factura 0001", verChkRecordar:=True)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Assert.Equal("Factura 0001", Control(Of Label)(f, "lblResaltar").Text)
                                           Control(Of CheckBox)(f, "ckbRecordar").Checked = True
                                           ' With the default buttons, btn2 is No.
                                           Control(Of Button)(f, "btn2").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.No, res)
        ' Tag is the Boolean state of ckbRecordar, True after checking it.
        Assert.Equal(True, frm.Tag)
    End Sub

    <Theory>
    <InlineData(MessageBoxButtons.OK, "Aceptar", "", "", DialogResult.OK)>
    <InlineData(MessageBoxButtons.RetryCancel, "Reintentar", "Cancelar", "", DialogResult.Cancel)>
    <InlineData(MessageBoxButtons.YesNoCancel, "Sí", "No", "Cancelar", DialogResult.Cancel)>
    Public Sub CadaJuegoDeBotonesTieneSusTextosYEscapeElUltimo(botones As MessageBoxButtons, texto1 As String, texto2 As String, texto3 As String, conEscape As DialogResult)
        Dim frm As New FrmConfirmar("Mensaje", botones:=botones)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Assert.Equal(texto1, Control(Of Button)(f, "btn1").Text)
                                           If texto2 <> "" Then Assert.Equal(texto2, Control(Of Button)(f, "btn2").Text)
                                           If texto3 <> "" Then Assert.Equal(texto3, Control(Of Button)(f, "btn3").Text)
                                           Assert.False(Control(Of CheckBox)(f, "ckbRecordar").Visible)
                                           ' Escape gives the last button's result: OK when it is
                                           ' the only button, otherwise Cancel.
                                           Tecla(f, Keys.Escape)
                                       End Sub)
        Assert.Equal(conEscape, res)
        ' Tag is False when the check box is hidden and unchecked.
        Assert.Equal(False, frm.Tag)
    End Sub

    <Fact>
    Public Sub EnterPulsaElPrimeroAunqueElDefectoSeaOtro()
        ' Button3 is set as the default, yet Enter still gives Yes, the first button.
        Dim frm As New FrmConfirmar(New Point(10, 10), "Mensaje", "", MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button3)
        Assert.Equal(DialogResult.Yes, Dialogo.Mostrar(frm, Sub(f) Tecla(f, Keys.Enter)))
        ' The given point is kept as the form's location.
        Assert.Equal(New Point(10, 10), frm.Location)
    End Sub

    <Fact>
    Public Sub LosTextosPropiosReemplazanLosDelJuegoYUnoEnBlancoNo()
        Dim frm As New FrmConfirmar("Mensaje", botones:=MessageBoxButtons.YesNoCancel)
        frm.SetTextoBoton1("Guardar")
        ' A blank text is ignored, so btn2 keeps "No".
        frm.SetTextoBoton2(" ")
        frm.SetTextoBoton3("Volver")
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Assert.Equal("Guardar", Control(Of Button)(f, "btn1").Text)
                                           Assert.Equal("No", Control(Of Button)(f, "btn2").Text)
                                           Assert.Equal("Volver", Control(Of Button)(f, "btn3").Text)
                                           Control(Of Button)(f, "btn3").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.Cancel, res)
    End Sub
End Class
