''' <summary>
''' Tests two selection dialogs by showing each one through Dialogo.Mostrar. The callback drives the
''' open form by control name, and the return value is the dialog result; afterwards the tests read
''' SelectedValue, SelectedValueLista2, TextoIngresado and Tag. FrmIngresarDoble is checked with one
''' list plus a typed value, with two lists, with limits and entry types, and with an optional
''' entry. DlgArbol is checked building a tree from flat Rubro rows, searching, showing inactive
''' rows and returning the checked rows in Tag. Texts such as "3,456" and "150,5" assume a comma
''' decimal separator.
''' </summary>
Public Class FrmIngresarDobleTests
    Private Shared Function Clientes() As List(Of Rubro)
        ' Two rows with Id 1 and 2. Tests preselect by Id passed as a string ("2" shows "Eva"), so
        ' changing these rows breaks the expected texts.
        Return New List(Of Rubro) From {New Rubro With {.Id = 1, .Nombre = "Ana"}, New Rubro With {.Id = 2, .Nombre = "Eva"}}
    End Function

    <Fact>
    Public Sub EligeDeLaListaEIngresaUnImporte()
        ' Arguments in order: caption, two label texts, the list with its value and display
        ' members, the entry type "D", the preselected value and the initial text. The first label
        ' gets a colon added while "Importe:" keeps its own. "3,456" shows as "3,46", so a "D"
        ' entry is shown with two decimals.
        Dim frm As New FrmIngresarDoble("Descuento", "Cliente", "Importe:", Clientes(), "Id", "Nombre", "D", "2", "3,456")
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Assert.Equal("Cliente:", Control(Of Label)(f, "lblTexto1").Text)
                                           Assert.Equal("Importe:", Control(Of Label)(f, "lblTexto2").Text)
                                           Assert.Equal("Eva", Control(Of ComboBox)(f, "cbx").Text)
                                           Dim txt = Control(Of TextBox)(f, "txt")
                                           Assert.Equal("3,46", txt.Text)
                                           ' The typed text, not the rounded initial one, is what
                                           ' reaches TextoIngresado and Tag after Aceptar.
                                           txt.Text = "150,5"
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Equal("2", frm.SelectedValue)
        Assert.Equal("150,5", frm.TextoIngresado)
        ' With one list and a typed value, Tag carries the same text as TextoIngresado.
        Assert.Equal("150,5", frm.Tag)
    End Sub

    <Fact>
    Public Sub ElLimiteYElDatoObligatorioRetienenElDialogo()
        ' Type "I" with a limit of 100 as the last positional argument and an empty initial text.
        Dim frm As New FrmIngresarDoble("Cantidad", "Cliente", "Cantidad", Clientes(), "Id", "Nombre", "I", "1", "", 100)
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           Dim txt = Control(Of TextBox)(f, "txt")
                                           Dim aceptar = Control(Of Button)(f, "btnAceptar")
                                           ' An empty initial text is shown as "0". Aceptar with
                                           ' it leaves the form visible, so zero counts as missing
                                           ' while the entry is required.
                                           Assert.Equal("0", txt.Text)
                                           aceptar.PerformClick()
                                           Assert.True(f.Visible)
                                           ' 150 is above the limit of 100, so the dialog also
                                           ' stays open.
                                           txt.Text = "150"
                                           aceptar.PerformClick()
                                           Assert.True(f.Visible)
                                           Dim coma As New KeyPressEventArgs(","c)
                                           ' The comma goes through the protected OnKeyPress. An
                                           ' "I" entry sets KeyChar to ChrW(0), which drops the
                                           ' key.
                                           Evento(txt, "OnKeyPress", coma)
                                           Assert.Equal(ChrW(0), coma.KeyChar)
                                           Control(Of Button)(f, "btnCancelar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.Cancel, res)
        ' Cancelling leaves TextoIngresado empty, not holding the last typed text.
        Assert.Equal("", frm.TextoIngresado)

        ' A negative limit turns the positive entry 12,5 into -12,5 on Aceptar.
        Dim negativo As New FrmIngresarDoble("Ajuste", "Cliente", "Ajuste", Clientes(), "Id", "Nombre", "D", "1", "12,5", -100)
        Assert.Equal(DialogResult.OK, Dialogo.Mostrar(negativo, Sub(f) Control(Of Button)(f, "btnAceptar").PerformClick()))
        Assert.Equal("-12,5", negativo.TextoIngresado)

        ' A plain string list with empty member names, type "V" and obligatorio False.
        Dim optativo As New FrmIngresarDoble("Nota", "Cliente", "Nota", New List(Of String) From {"Ana", "Eva"}, "", "", "V", "Eva", "", obligatorio:=False)
        Dim vacio = Dialogo.Mostrar(optativo, Sub(f)
                                                  ' A "V" entry uses a multiline box and has no
                                                  ' AcceptButton, so Enter is not bound to Aceptar on
                                                  ' this form.
                                                  Assert.True(Control(Of TextBox)(f, "txt").Multiline)
                                                  Assert.Null(f.AcceptButton)
                                                  ' Empty text is accepted here because the entry is
                                                  ' optional.
                                                  Control(Of Button)(f, "btnAceptar").PerformClick()
                                              End Sub)
        Assert.Equal(DialogResult.OK, vacio)
        ' With no value member, the selected item itself, the string "Eva", comes back as
        ' SelectedValue.
        Assert.Equal("Eva", optativo.SelectedValue)
        Assert.Equal("", optativo.TextoIngresado)
    End Sub

    <Fact>
    Public Sub DosListas()
        ' Two lists: the second list and its members follow the first's, then come one preselected
        ' value for each list.
        Dim frm As New FrmIngresarDoble("Traslado", "Desde", "Hasta", Clientes(), "Id", "Nombre", Clientes(), "Id", "Nombre", "1", "2")
        Dim res = Dialogo.Mostrar(frm, Sub(f)
                                           ' With a non-empty second list, the text box is hidden
                                           ' and cbx2 takes its place.
                                           Assert.False(Control(Of TextBox)(f, "txt").Visible)
                                           Assert.Equal("Eva", Control(Of ComboBox)(f, "cbx2").Text)
                                           ' A real Return key is used instead of PerformClick, so
                                           ' the form's accept-key path is covered.
                                           Xdotool(f, "key Return")
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Equal("1", frm.SelectedValue)
        Assert.Equal("2", frm.SelectedValueLista2)
        ' With two lists, Tag holds the second list's value, matching SelectedValueLista2.
        Assert.Equal("2", frm.Tag)

        ' With an empty second list the dialog asks for a typed value instead.
        Dim sinSegunda As New FrmIngresarDoble("Traslado", "Desde", "Motivo", Clientes(), "Id", "Nombre", New List(Of Rubro), "Id", "Nombre", "1", "")
        Assert.Equal(DialogResult.OK, Dialogo.Mostrar(sinSegunda, Sub(f)
                                                                      Control(Of TextBox)(f, "txt").Text = "Mudanza"
                                                                      Control(Of Button)(f, "btnAceptar").PerformClick()
                                                                  End Sub))
        ' Tag holds the typed text here, the same as with a single list.
        Assert.Equal("Mudanza", sinSegunda.Tag)
    End Sub
End Class

Public Class DlgArbolTests
    ''' <summary>
    ''' Parent row that is absent from Hojas and is reached only through each child's Padre. It is
    ''' shared across tests and is also the preselected item.
    ''' </summary>
    Private Shared ReadOnly Ferreteria As New Rubro With {.Id = 1, .Nombre = "Ferretería", .Orden = "1"}

    Private Shared Function Hojas() As List(Of Rubro)
        ' Tuercas comes first in the list but has Orden "2" and Baja True; Tornillos has Orden
        ' "1".
        Return New List(Of Rubro) From {
            New Rubro With {.Id = 3, .Nombre = "Tuercas", .PadreId = 1, .Padre = Ferreteria, .Orden = "2", .Baja = True},
            New Rubro With {.Id = 2, .Nombre = "Tornillos", .PadreId = 1, .Padre = Ferreteria, .Orden = "1"}}
    End Function

    Private Shared Function Nuevo(Optional seleccionados As IList = Nothing) As DlgArbol
        ' The string arguments name the id, text, parent id, parent object, sort and inactive
        ' properties of Rubro.
        Return New DlgArbol("Rubros", Hojas(), "Id", "Nombre", "PadreId", "Padre", "Orden", "Baja", seleccionados)
    End Function

    Private Shared Function Textos(nodos As TreeNodeCollection) As IEnumerable(Of String)
        ' Flattens the tree depth-first, each node's text before its children's, so node order is
        ' checked along with content.
        Return nodos.Cast(Of TreeNode).SelectMany(Function(n) {n.Text}.Concat(Textos(n.Nodes)))
    End Function

    <Fact>
    Public Sub CompletaLosPadresYDevuelveLoMarcado()
        Dim dlg = Nuevo()
        Dim res = Dialogo.Mostrar(dlg, Sub(f)
                                           ' Ferretería appears as a root although it is not in
                                           ' the list. Tuercas is hidden because it is inactive.
                                           Assert.Equal({"Ferretería", "Tornillos"}, Textos(dlg.TreeViewArbol.Nodes))
                                           dlg.TreeViewArbol.Nodes(0).Nodes(0).Checked = True
                                           Control(Of Button)(f, "btnAceptar").PerformClick()
                                       End Sub)
        Assert.Equal(DialogResult.OK, res)
        ' Only the checked child comes back in Tag; the parent node added for display is not
        ' included.
        Assert.Equal({"Tornillos"}, CType(dlg.Tag, List(Of Rubro)).Select(Function(r) r.Nombre))

        ' The tipoObj overload must build the same tree.
        Dim tipado As New DlgArbol("Rubros", Hojas(), "Id", "Nombre", "PadreId", "Padre", "Orden", "Baja", tipoObj:=GetType(Rubro))
        Dialogo.Mostrar(tipado, Sub() Assert.Equal({"Ferretería", "Tornillos"}, Textos(tipado.TreeViewArbol.Nodes)))
    End Sub

    <Fact>
    Public Sub BuscaMuestraInactivosYMarcaLosPreseleccionados()
        Dim dlg = Nuevo(New List(Of Rubro) From {Ferreteria})
        Dialogo.Mostrar(dlg, Sub(f)
                                 ' Preselecting the parent checks both it and its visible child.
                                 Assert.True(dlg.TreeViewArbol.Nodes(0).Checked)
                                 Assert.True(dlg.TreeViewArbol.Nodes(0).Nodes(0).Checked)
                                 Control(Of CheckBox)(f, "chkInactivos").Checked = True
                                 ' Showing inactive rows adds Tuercas after Tornillos, ordered by
                                 ' Orden rather than by position in the list.
                                 Assert.Equal({"Ferretería", "Tornillos", "Tuercas"}, Textos(dlg.TreeViewArbol.Nodes))
                                 ' Search matches part of the text regardless of case: "tuer"
                                 ' finds "Tuercas".
                                 dlg.toolStripTreeView.Items("txtBuscar").Text = "tuer"
                                 CType(dlg.toolStripTreeView.Items("btnBuscar"), ToolStripButton).PerformClick()
                                 Assert.Equal("Tuercas", dlg.TreeViewArbol.SelectedNode.Text)
                                 ' Queues the answer before the action that shows the box. The
                                 ' second search shows the box titled "Búsqueda", which is
                                 ' answered No.
                                 Responder(Pulsar("No"))
                                 CType(dlg.toolStripTreeView.Items("btnBuscar"), ToolStripButton).PerformClick()
                                 Dim ninguno = Control(Of LinkLabel)(f, "lklNinguno")
                                 ' The click goes through the protected OnLinkClicked with the
                                 ' label's first link.
                                 Evento(ninguno, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(ninguno.Links(0)))
                                 ' Nodes(0).Nodes(1) is Tuercas, which Ninguno has unchecked.
                                 Assert.False(dlg.TreeViewArbol.Nodes(0).Nodes(1).Checked)
                                 Responder(Pulsar("OK"))
                                 ' With nothing checked, Aceptar shows the "Atención" box,
                                 ' answered OK, and the dialog stays open.
                                 Control(Of Button)(f, "btnAceptar").PerformClick()
                                 Assert.True(f.Visible)
                             End Sub)
        ' Vistos lists message box captions in the order shown, so the last two are the search box
        ' and then the warning.
        Assert.Equal({"Rubros", "Búsqueda", "Atención"}, {dlg.Text, Vistos(Vistos.Count - 2), Vistos.Last()})
        ' Aceptar never succeeded, so Tag stays Nothing.
        Assert.Null(dlg.Tag)
    End Sub
End Class
