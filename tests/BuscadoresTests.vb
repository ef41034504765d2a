''' <summary>
''' Tests the grid picker form and the GridFinder search control by running each one on screen
''' through Dialogo. The steps act on named child controls once the form is shown, and the outcome
''' is read after the form closes, with the picked rows taken from its Tag. Articulo is the row
''' type. GridFinderTests builds a plain form around a three-row grid, links a GridFinder to it, and
''' measures each search by the index of the first selected row.
''' </summary>
Public Class Articulo
    Public Property Codigo As String
    Public Property Descripcion As String
    ''' <summary>
    ''' Returns Me, so anything that reads Objeto gets the row's own instance rather than a new one.
    ''' </summary>
    Public ReadOnly Property Objeto As Articulo
        Get
            Return Me
        End Get
    End Property
End Class

Public Class FrmGrillaConBuscadorTests
    ''' <summary>
    ''' Builds a fresh list on each call so no test sees another's changes; "Arandela" sits at index
    ''' 2, which the asserts below rely on.
    ''' </summary>
    Private Shared Function Articulos() As List(Of Articulo)
        Return New List(Of Articulo) From {
            New Articulo With {.Codigo = "A1", .Descripcion = "Tornillo"},
            New Articulo With {.Codigo = "B2", .Descripcion = "Tuerca"},
            New Articulo With {.Codigo = "C3", .Descripcion = "Arandela"}}
    End Function

    <Fact>
    Public Sub ElBuscadorEligeLaFilaYAceptarDevuelveSuObjeto()
        Dim lst = Articulos()
        Dim frm As New FrmGrillaConBuscador(lst, "Artículos", BuscadorSiempreVisible:=True)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Dim txt = Control(Of TextBox)(f, "txtTexto")
                                           ' The lowercase "arand" has to reach "Arandela" at row
                                           ' 2, and the Assert.Same below checks that by identity.
                                           txt.Text = "arand"
                                           Tecla(txt, Keys.Enter)
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Same(lst(2), frm.Tag)
    End Sub

    <Fact>
    Public Sub ConSeleccionMultipleDevuelveTodasLasFilasYCancelarNoElige()
        Dim lst = Articulos()
        Dim frm As New FrmGrillaConBuscador(lst, "Artículos", multiSelect:=True)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Dim dgv = Control(Of DataGridView)(f, "dgvBuscadorObjetos")
                                           dgv.Focus()
                                           ' The grid is focused first because xdotool sends F3 as
                                           ' a real key press, which goes to the focused control;
                                           ' the assert then shows that F3 made the finder appear.
                                           Xdotool(dgv, "key F3")
                                           Assert.True(Control(Of GridFinder)(f, "GridFinder1").Visible)
                                           ' Clearing the selection first leaves exactly rows 0
                                           ' and 2 selected, which matches the count of 2 checked
                                           ' below.
                                           dgv.ClearSelection()
                                           dgv.Rows(0).Selected = True
                                           dgv.Rows(2).Selected = True
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Equal(2, CType(frm.Tag, List(Of Object)).Count)
        Assert.Contains(lst(0), CType(frm.Tag, List(Of Object)))
        Assert.Contains(lst(2), CType(frm.Tag, List(Of Object)))

        ' With default options, pressing Cancel gives DialogResult.Cancel and leaves Tag as
        ' Nothing.
        Dim cancelado As New FrmGrillaConBuscador(lst, "Artículos")
        Assert.Equal(DialogResult.Cancel, Dialogo.Mostrar(cancelado, Sub(f) Control(Of Button)(f, "btnCancelar").PerformClick()))
        Assert.Null(cancelado.Tag)
    End Sub
End Class

Public Class GridFinderTests
    Private Shared Sub ConGrilla(prueba As Action(Of GridFinder, DataGridView))
        Dim frm As New Form
        ' Without the new-entry row the grid has exactly three rows, so the F3 wrap-around below
        ' goes from row 1 back to row 0.
        Dim dgv As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        dgv.Columns.Add("Codigo", "Código")
        dgv.Columns.Add("Nombre", "Nombre")
        dgv.Rows.Add("10", "Tornillo")
        dgv.Rows.Add("20", "Tornillo largo")
        dgv.Rows.Add("30", "Tuerca 10")
        Dim gf As New GridFinder
        frm.Controls.Add(gf)
        frm.Controls.Add(dgv)
        gf.mostrarSiempre(True)
        gf.Grilla = dgv
        Dialogo.Mostrar(frm, Sub() prueba(gf, dgv))
    End Sub

    Private Shared Function Buscar(gf As GridFinder, dgv As DataGridView, texto As String) As Integer
        Dim txt = Control(Of TextBox)(gf, "txtTexto")
        txt.Text = texto
        Tecla(txt, Keys.Enter)
        ' Returns -1 when the search left no row selected, and otherwise the index of the first
        ' selected row.
        Return If(dgv.SelectedRows.Count = 0, -1, dgv.SelectedRows(0).Index)
    End Function

    <Fact>
    Public Sub F3BuscaLaSiguienteYDaLaVuelta()
        ConGrilla(Sub(gf, dgv)
                      ' Starting with no selection makes the first hit row 0. "tornillo" matches
                      ' rows 0 and 1, so F3 moves to row 1, then wraps past "Tuerca 10" back to
                      ' row 0.
                      dgv.ClearSelection()
                      Assert.Equal(0, Buscar(gf, dgv, "tornillo"))
                      Dim txt = Control(Of TextBox)(gf, "txtTexto")
                      Tecla(txt, Keys.F3)
                      Assert.Equal(1, dgv.SelectedRows(0).Index)
                      Tecla(txt, Keys.F3)
                      Assert.Equal(0, dgv.SelectedRows(0).Index)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ExactaSoloEnLasColumnasElegidasYSinResultadoAvisa()
        ConGrilla(Sub(gf, dgv)
                      gf.busquedaExacta(True)
                      ' Exact matching is limited to column 0, Codigo. "Tuerca 10" exists only in
                      ' column 1, so it misses and the not-found label shows. "10" equals row 0's
                      ' code exactly, and that hit hides the label again.
                      gf.buscarEnLista(New List(Of Integer) From {0})
                      Assert.Equal(-1, Buscar(gf, dgv, "Tuerca 10"))
                      Assert.True(Control(Of Label)(gf, "lblProdNoEncontrado").Visible)
                      Assert.Equal(0, Buscar(gf, dgv, "10"))
                      Assert.False(Control(Of Label)(gf, "lblProdNoEncontrado").Visible)
                  End Sub)
    End Sub
End Class
