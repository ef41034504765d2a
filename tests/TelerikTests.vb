Imports Telerik.WinControls.UI

Public Class CustomAutoCompleteSuggestHelperTests
    <Fact>
    Public Sub SugiereLosQueContienenLoEscritoDelMasCortoAlMasLargo()
        Dim lista As New RadDropDownList
        ' Only three names contain "Ba", since "Buenos Aires" does not. Their insertion order,
        ' Bariloche 2 before Banfield, differs from the expected order.
        For Each ciudad In {"Buenos Aires", "Bahia", "Bariloche 2", "Banfield", "Rosario"}
            lista.Items.Add(New RadListDataItem(ciudad))
        Next
        Dim ayuda As New CustomAutoCompleteSuggestHelper(lista.DropDownListElement)
        lista.DropDownListElement.AutoCompleteSuggest = ayuda
        Dim frm As New Form
        frm.Controls.Add(lista)
        ' The checks run inside Dialogo.Mostrar, with the list on a shown form.
        Dialogo.Mostrar(frm, Sub()
                                 lista.Text = "Ba"
                                 ' Worked order by length: Bahia has 5 characters, Banfield 8 and
                                 ' Bariloche 2 has 11, so the suggestions run from shortest to
                                 ' longest.
                                 Assert.Equal({"Bahia", "Banfield", "Bariloche 2"}, ayuda.DropDownList.ListElement.DataLayer.DataView.Select(Function(i) i.Text))
                                 lista.Text = "xyz"
                                 ' No item contains "xyz", so the suggestion view must be empty
                                 ' rather than keep the previous matches.
                                 Assert.Empty(ayuda.DropDownList.ListElement.DataLayer.DataView)
                             End Sub)
    End Sub
End Class

Public Class FrmEditarTextoHtmlTests
    Private Shared Function Editor(f As Form) As RadRichTextEditor
        Return Buscar(Of RadRichTextEditor)(f)
    End Function

    <Fact>
    Public Sub MuestraElTextoYAceptarLoDevuelveEnHtmlYPlano()
        ' The "<urgente>" in the text must show literally in the editor. It must come back escaped
        ' in the HTML and unchanged in the plain text.
        Dim frm As New FrmEditarTextoHtml("Entregar en el depósito <urgente>")
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           ' The text is read and edited through the TextBox found
                                           ' inside the editor, not through the editor's own
                                           ' properties.
                                           Dim caja = Buscar(Of TextBox)(Editor(f))
                                           Assert.Equal("Entregar en el depósito <urgente>", caja.Text)
                                           caja.AppendText(" de Rosario")
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Equal("Entregar en el depósito <urgente> de Rosario", frm.strTextoPlano)
        Assert.Contains("&lt;urgente&gt; de Rosario</p>", frm.strTextoHtml)
        ' Tag must carry the same HTML string as strTextoHtml.
        Assert.Equal(frm.strTextoHtml, frm.Tag)
    End Sub

    <Fact>
    Public Sub ConHtmlMuestraSuTextoYVaciarloDevuelveTextosVacios()
        ' When HTML is given, its text is what appears: &iacute; becomes "í", and each paragraph
        ' becomes one line of the box.
        Dim frm As New FrmEditarTextoHtml("plano", "<p>Primera l&iacute;nea</p><p>Segunda</p>")
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Dim caja = Buscar(Of TextBox)(Editor(f))
                                           Assert.Equal({"Primera línea", "Segunda"}, caja.Lines)
                                           ' Clearing every line must give empty strings for the
                                           ' plain text, the HTML and Tag, not an empty paragraph.
                                           caja.Clear()
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Equal("", frm.strTextoPlano)
        Assert.Equal("", frm.strTextoHtml)
        Assert.Equal("", frm.Tag)

        Dim cancelado As New FrmEditarTextoHtml("texto")
        Assert.Equal(DialogResult.Cancel, Dialogo.Mostrar(cancelado, Sub(f) Control(Of Button)(f, "btnCancelar").PerformClick()))
    End Sub

    <Fact>
    Public Sub InsertarTablaDelMenuPoneUnaTablaDelTamanoPedido()
        Dim frm As New FrmEditarTextoHtml("Detalle")
        Dialogo.Mostrar(frm, Sub(f)
                                 Dim menu As ContextMenuStrip = Editor(f).RichTextBoxElement.ContextMenu
                                 ' A real right-click on the editor must open its context menu, so
                                 ' the test needs a display with xdotool available.
                                 Xdotool(Editor(f), "click 3")
                                 Assert.True(menu.Visible)
                                 Dim opcion = menu.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Insertar Tabla")
                                 ' The answer is registered before the menu click, because that
                                 ' click opens the table-size dialog.
                                 Responder(Sub(pregunta)
                                               Control(Of NumericUpDown)(pregunta, "nudFilas").Value = 3
                                               Control(Of NumericUpDown)(pregunta, "nudColumnas").Value = 2
                                               Control(Of Button)(pregunta, "btnAceptar").PerformClick()
                                           End Sub)
                                 Xdotool(menu, "click 1", opcion.Bounds)
                                 Control(Of Button)(f, "btnAceptar").PerformClick()
                             End Sub)
        ' Three rows and two columns give 3 <tr> and 3 × 2 = 6 <td>. In the plain text, "Detalle"
        ' comes first, then one line per row, holding a single tab between its two empty cells.
        Dim tabla = Text.RegularExpressions.Regex.Match(frm.strTextoHtml, "<table>.*</table>").Value
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(tabla, "<tr>").Count)
        Assert.Equal(6, Text.RegularExpressions.Regex.Matches(tabla, "<td>").Count)
        Assert.Equal({"Detalle", vbTab, vbTab, vbTab}, frm.strTextoPlano.Split({Environment.NewLine}, StringSplitOptions.None))
    End Sub
End Class
