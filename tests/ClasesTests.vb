''' <summary>
''' Tests ClsDiffObject, which compares two objects property by property and reports the changes as
''' a list, a single line or a titled log. Also tests ObjetoFilaCsv's Clone, and ClsCheckBoxGrid,
''' which ties an outside CheckBox to a tick column it adds to a grid. Cliente is the sample type
''' being compared.
''' </summary>
Public Class Cliente
    Public Property id As Integer
    Public Property Nombre As String
    Public Property Domicilio As String
    Public Property Activo As Boolean
End Class

Public Class ClsDiffObjectTests
    <Fact>
    Public Sub ListaLasDiferenciasSinElIdNiLosNoComparables()
        Dim antes As New Cliente With {.id = 1, .Nombre = "Ana", .Domicilio = "Mitre 10", .Activo = True}
        ' Four fields change but only Nombre is reported: id is left out, Domicilio differs only
        ' in letter case, and the Boolean Activo is not listed.
        Dim despues As New Cliente With {.id = 2, .Nombre = "Eva", .Domicilio = "MITRE 10", .Activo = False}
        Dim dif As New ClsDiffObject(antes, despues)
        Assert.Equal({"Nombre Ana -> Eva"}, dif.lstDiferencias)
        ' The one-line form ends each entry with a space, which is why there is a trailing space.
        Assert.Equal("Nombre Ana -> Eva ", dif.vDiferenciasEnLinea)
    End Sub

    <Fact>
    Public Sub ElLogConTitulosSoloDiferenciasOTodo()
        Dim props As New List(Of String) From {"Nombre", "Domicilio"}
        Dim titulos As New List(Of String) From {"Nombre", "Domicilio"}
        Dim antes As New Cliente With {.Nombre = "Ana", .Domicilio = ""}
        Dim despues As New Cliente With {.Nombre = "Eva", .Domicilio = "Mitre 10"}
        ' The new object is passed before the old one, which gives "Ana -> Eva"; the empty old
        ' Domicilio leaves two spaces before the arrow.
        Assert.Equal("Nombre: Ana -> Eva | Domicilio:  -> Mitre 10 | ", New ClsDiffObject(props, titulos, despues, antes).logDetalle)
        ' With False, Nombre still shows both values, but the empty old Domicilio drops its arrow
        ' and shows only the new value.
        Assert.Equal("Nombre: Ana -> Eva | Domicilio:  Mitre 10 | ", New ClsDiffObject(props, titulos, despues, antes, False).logDetalle)
        ' Equal objects give Nothing rather than an empty string.
        Assert.Null(New ClsDiffObject(props, titulos, antes, antes).logDetalle)
        Dim sinDomicilio As New Cliente With {.Nombre = "Ana"}
        ' A Domicilio left as Nothing logs the same as an empty string, in both modes.
        Assert.Equal("Nombre: Ana -> Eva | Domicilio:  -> Mitre 10 | ", New ClsDiffObject(props, titulos, despues, sinDomicilio).logDetalle)
        Assert.Equal("Nombre: Ana -> Eva | Domicilio:  Mitre 10 | ", New ClsDiffObject(props, titulos, despues, sinDomicilio, False).logDetalle)
    End Sub

    <Fact>
    Public Sub ElLogDeUnObjetoNuevoListaSusValores()
        Dim props As New List(Of String) From {"Nombre", "Domicilio"}
        Dim nuevo As New Cliente With {.Nombre = "Ana", .Domicilio = " "}
        ' The three-argument form logs a new object's values; a whitespace-only Domicilio, like a
        ' Nothing one below, prints "Sin Especificar".
        Assert.Equal("Nombre: Ana | Domicilio: Sin Especificar | ", New ClsDiffObject(props, props, nuevo).logDetalle)
        ' With the object passed in the middle, the label printed is the property's value "Ana",
        ' not its title.
        Assert.Equal("Ana: Ana | ", New ClsDiffObject(New List(Of String) From {"Nombre"}, nuevo, New List(Of String) From {"Nombre"}).logDetalle)
        Assert.Equal("Nombre: Ana | Domicilio: Sin Especificar | ", New ClsDiffObject(props, props, New Cliente With {.Nombre = "Ana"}).logDetalle)
    End Sub
End Class

Public Class ObjetoFilaCsvTests
    <Fact>
    Public Sub ElCloneEsUnaCopiaIndependiente()
        Dim celda As New ObjetoFilaCsv With {.columnaOrden = 2, .filaOrden = 5, .columnaNombre = "Total", .valor = "10,50"}
        Dim copia = celda.Clone()
        ' Changing the copy's valor leaves the original untouched, while the other three fields
        ' carry over unchanged.
        copia.valor = "0"
        Assert.Equal("10,50", celda.valor)
        Assert.Equal(Tuple.Create(2, 5, "Total"), Tuple.Create(copia.columnaOrden, copia.filaOrden, copia.columnaNombre))
    End Sub
End Class

Public Class ClsCheckBoxGridTests
    <Fact>
    Public Sub LaCasillaDelEncabezadoMarcaTodasLasFilasYLasFilasLaActualizan()
        Dim frm As New Form
        Dim dgv As New DataGridView With {.Dock = DockStyle.Fill}
        dgv.Columns.Add("Nombre", "Nombre")
        dgv.Rows.Add("Ana")
        dgv.Rows.Add("Eva")
        frm.Controls.Add(dgv)
        Dim chk As New CheckBox
        Dim cbg As New ClsCheckBoxGrid(dgv, chk)
        Dim clicks = 0
        AddHandler cbg.HizoClick, Sub() clicks += 1
        Dialogo.Mostrar(frm, Sub()
                                 ' Adds the tick column at index 0 under the name "colChek", so
                                 ' Cells(0) below refers to that column.
                                 cbg.addCheckGridEncabezado()
                                 Assert.Equal("colChek", dgv.Columns(0).Name)
                                 Evento(chk, "OnClick", EventArgs.Empty)
                                 Assert.True(chk.Checked)
                                 Assert.True(CBool(dgv.Rows(0).Cells("colChek").Value) AndAlso CBool(dgv.Rows(1).Cells("colChek").Value))
                                 ' The single header click already raises HizoClick three times.
                                 Assert.Equal(3, clicks)
                                 dgv.Rows(1).Cells(0).Value = False
                                 Evento(dgv, "OnCellContentClick", New DataGridViewCellEventArgs(0, 1))
                                 ' Unticking row 1 and raising its content click clears the header
                                 ' box and counts one more HizoClick.
                                 Assert.False(chk.Checked)
                                 Assert.Equal(4, clicks)
                                 ' The new-entry row at the bottom is not a row to tick.
                                 dgv.Rows(1).Cells(0).Value = True
                                 Evento(dgv, "OnCellContentClick", New DataGridViewCellEventArgs(0, 1))
                                 ' Once both named rows are ticked again, the header box comes
                                 ' back on.
                                 Assert.True(chk.Checked)
                             End Sub)
    End Sub
End Class
