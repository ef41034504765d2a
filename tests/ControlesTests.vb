Imports Telerik.WinControls.UI

''' <summary>
''' Sample item for the list controls. hasAdicional is True only for the name "Color" with a value
''' equal to Nombre, and that decides what CargarCheckAdicionales ticks.
''' </summary>
Public Class Rubro
    Public Property Id As Integer
    Public Property Nombre As String
    Public Property PadreId As Integer
    Public Property Padre As Rubro
    Public Property Orden As String
    Public Property Baja As Boolean

    Public Function hasAdicional(nombre As String, valor As String) As Boolean
        Return nombre = "Color" AndAlso valor = Me.Nombre
    End Function
End Class

Public Class ListasDesplegablesTests
    ''' <summary>
    ''' Ids run from 1 to 3; "Tornillos" is also the start of item 2's name, which the filtering
    ''' tests depend on.
    ''' </summary>
    Private Shared Function Rubros() As List(Of Rubro)
        Return New List(Of Rubro) From {
            New Rubro With {.Id = 1, .Nombre = "Tornillos"},
            New Rubro With {.Id = 2, .Nombre = "Tornillos de acero inoxidable"},
            New Rubro With {.Id = 3, .Nombre = "Tuercas"}}
    End Function

    <Fact>
    Public Sub AnchoDeLaListaSegunElTextoMasLargo()
        Dim cbx As New ComboBox
        cbx.Items.AddRange({"corto", "un texto bastante más largo"})
        FuncUtiles.cbxAjustaAncho(cbx)
        ' The width is the longest item's measured text plus 30; the expected value uses the same
        ' measuring helper, so the test does not depend on the font.
        Assert.Equal(CInt(FuncUtiles.getAnchoString("un texto bastante más largo", cbx.Font) + 30), cbx.DropDownWidth)

        Dim rad As New RadDropDownList
        rad.Items.Add(New RadListDataItem("corto"))
        rad.Items.Add(New RadListDataItem("un texto bastante más largo"))
        ' A suggest helper is attached so the suggest drop-down also gets a width, which is
        ' checked below.
        rad.DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(rad.DropDownListElement)
        FuncUtiles.cbxAjustaAnchoLista(rad)
        Dim ancho = CInt(FuncUtiles.getAnchoString("un texto bastante más largo", rad.Font) + 30)
        Assert.Equal(ancho, rad.DropDownListElement.DropDownWidth)
        Assert.Equal(ancho, rad.DropDownListElement.AutoCompleteSuggest.DropDownList.DropDownWidth)
        Assert.Equal(SizingMode.UpDownAndRightBottom, rad.DropDownSizingMode)
        Dim vacia As New RadDropDownList
        FuncUtiles.cbxAjustaAnchoLista(vacia)
        ' With no items the width stays 0, with no 30 added.
        Assert.Equal(0, vacia.DropDownListElement.DropDownWidth)
    End Sub

    <Fact>
    Public Sub AdicionalesMarcadosYListaVaciaOculta()
        Dim chk As New CheckedListBox
        ' The list is put on a shown form because Visible reads False while a control's parent is
        ' hidden.
        EnPantalla(Sub(f)
                       f.Controls.Add(chk)
                       ' Of "Rojo,Verde,Azul", only "Verde" passes hasAdicional against a Rubro
                       ' named Verde, so it alone is ticked.
                       FuncUtiles.CargarCheckAdicionales("Color", "Rojo,Verde,Azul", chk, New Rubro With {.Nombre = "Verde"})
                       Assert.True(chk.Visible)
                       Assert.Equal({"Verde"}, chk.CheckedItems.Cast(Of String))
                       ' A whitespace-only list with no object hides the control.
                       FuncUtiles.CargarCheckAdicionales("Color", " ", chk, Nothing)
                       Assert.False(chk.Visible)
                   End Sub)
    End Sub

    <Fact>
    Public Sub MarcarTodosOElDeUnValorEnUnaListaConCasillas()
        Dim lista As New RadCheckedDropDownList
        For i = 1 To 3
            lista.Items.Add(New RadCheckedListDataItem("Item " & i, i))
        Next
        ' The values are 1 to 3, so value 2 ticks only the middle item.
        FuncUtiles.SeleccionarValueRadComboBox(lista, 2)
        Assert.Equal({False, True, False}, lista.Items.Select(Function(i) i.Checked))
        FuncUtiles.SeleccionarTodosRadCombobox(lista)
        Assert.All(lista.Items, Sub(i) Assert.True(i.Checked))
    End Sub

    <Fact>
    Public Sub ComboBoxFinderFiltraPorPalabrasYEnterElige()
        Dim finder As New ComboBoxFinder
        EnPantalla(Sub(f)
                       ' Another box takes focus first, so the finder only gets focus from the
                       ' xdotool click, as it would with a user.
                       Dim otro As New TextBox With {.Top = 100}
                       f.Controls.AddRange({finder, otro})
                       otro.Focus()
                       finder.DisplayMember = "Nombre"
                       finder.ValueMember = "Id"
                       finder.DataSource = Rubros()
                       ' Every typed word must appear, regardless of case: "Tornillos" lacks
                       ' "acero" and "Tuercas" lacks "torn", which leaves only item 2.
                       Xdotool(finder.TextBox, "click 1 type 'torn acero'")
                       Assert.Equal({"Tornillos de acero inoxidable"}, finder.ComboBox.Items.Cast(Of Rubro).Select(Function(r) r.Nombre))
                       ' Down then Return picks that item; SelectedValue comes from Id through
                       ' ValueMember, hence 2.
                       Xdotool(finder.TextBox, "key Down Return")
                       Assert.Equal("Tornillos de acero inoxidable", finder.Text)
                       Assert.Equal(2, finder.SelectedValue)
                       finder.Text = ""
                       ' Selecting by Id 1 sets the text to "Tornillos"; two items remain, which
                       ' is the number of names containing that word.
                       finder.SeleccionarValor(1)
                       Assert.Equal("Tornillos", finder.Text)
                       Assert.Equal(2, finder.ComboBox.Items.Count)
                   End Sub)
    End Sub

    <Fact>
    Public Sub TextBoxListSugiereYEnterElige()
        Dim caja As New TextBoxList
        ' These counters track how often the control raises KeyDown and Leave; each is expected
        ' once.
        Dim teclas = 0, salidas = 0
        AddHandler caja.KeyDown, Sub() teclas += 1
        AddHandler caja.Leave, Sub() salidas += 1
        EnPantalla(Sub(f)
                       f.Controls.Add(caja)
                       caja.Location = New Point(10, 10)
                       caja.DisplayMember = "Nombre"
                       caja.ValueMember = "Id"
                       caja.DataSource = Rubros()
                       ' Setting Text alone opens the suggestion list; Enter then picks "Tuercas",
                       ' Id 3, and closes it.
                       caja.Text = "tuer"
                       Assert.True(caja.DroppedDown)
                       Tecla(caja, Keys.Enter)
                       Assert.False(caja.DroppedDown)
                       Assert.Equal("Tuercas", caja.Text)
                       Assert.Equal(3, caja.SelectedValue)
                       Assert.Equal("Tuercas", CType(caja.SelectedItem, Rubro).Nombre)
                       Evento(caja, "OnLeave", EventArgs.Empty)
                       ' Tecla's single KeyDown and the one OnLeave each reached their handlers
                       ' exactly once.
                       Assert.Equal({1, 1}, {teclas, salidas})
                       caja.Text = ""
                       ' Clearing the text resets the value to 0 and the item to Nothing.
                       Assert.Equal(0, caja.SelectedValue)
                       Assert.Null(caja.SelectedItem)
                   End Sub)
    End Sub
End Class

Public Class ProgresoYBusquedaTests
    Private Shared Function Barra() As Form
        ' Finds the last open form that holds a ProgressBar, which is the one just opened.
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.Controls.OfType(Of ProgressBar).Any())
    End Function

    <Fact>
    Public Sub ClsLayoutAvanzaHastaElMaximoYSeCierra()
        Dim layout As New ClsLayout
        EnPantalla(Sub()
                       layout.AbrirBarraProgreso(8, "Procesando")
                       Dim frm = Barra()
                       Dim barraDeProgreso = frm.Controls.OfType(Of ProgressBar).Single()
                       Assert.Equal("Procesando", frm.Controls.OfType(Of Label).Single().Text)
                       Assert.True(layout.AvanzarBarraProgreso())
                       ' One step of 8 is 12.5 percent, shown as "12%".
                       Assert.Equal("12%", frm.Controls.OfType(Of Label).Single().Text)
                       ' A step of 20 goes past the maximum, so the bar stops at 8 and the call
                       ' still returns True; the next call, already at the maximum, returns False.
                       Assert.True(layout.AvanzarBarraProgreso(20))
                       Assert.Equal(8, barraDeProgreso.Value)
                       Assert.False(layout.AvanzarBarraProgreso())
                       layout.BarraProgresoAlFondo()
                       ' Sending the window to the back and bringing it to the front toggle
                       ' TopMost.
                       Assert.False(frm.TopMost)
                       layout.BarraProgresoAlFrente()
                       Assert.True(frm.TopMost)
                       layout.CerrarBarraProgreso()
                       Assert.False(frm.Visible)
                   End Sub)
    End Sub

    <Fact>
    Public Sub BarraDeEsperaDeFuncUtiles()
        EnPantalla(Sub()
                       ' A whitespace-only message shows the default wait text on a marquee bar.
                       Dim frm = FuncUtiles.CargarBarraDeProgreso(" ")
                       Assert.True(frm.Visible)
                       Assert.Equal(ProgressBarStyle.Marquee, frm.Controls.OfType(Of ProgressBar).Single().Style)
                       Assert.Equal("Aguarde un instante por favor...", frm.Controls.OfType(Of Label).Single().Text)
                       FuncUtiles.CerrarBarraDeProgreso(frm)
                       Assert.False(frm.Visible)
                   End Sub)
    End Sub

    <Fact>
    Public Sub BuscarEnUnaColumnaDeLaGrilla()
        Dim dgv = ExportacionesTests.Grilla()
        EnPantalla(Sub(f)
                       f.Controls.Add(dgv)
                       ' The arguments are the text, the grid, column 1 and the start row.
                       ' Matching ignores case, and the search goes forward without wrapping: from
                       ' -1, "torn" reaches row 0, but from 1 it never comes back to it. Empty or
                       ' absent text gives -1.
                       Assert.Equal(1, FuncUtiles.SearchInDataGridView("TUERCA", dgv, 1, 0))
                       Assert.Equal(-1, FuncUtiles.SearchInDataGridView("torn", dgv, 1, 1))
                       Assert.Equal(0, FuncUtiles.SearchInDataGridView("torn", dgv, 1, -1))
                       Assert.Equal(-1, FuncUtiles.SearchInDataGridView("", dgv, 1, 0))
                       Assert.Equal(-1, FuncUtiles.SearchInDataGridView("clavo", dgv, 1, 0))
                   End Sub)
    End Sub
End Class
