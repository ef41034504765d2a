Partial Public Class DlgArbol
    Inherits System.Windows.Forms.Form

#Region "Propiedades"

    Protected Property lst As IList
        Get
            If _lst Is Nothing AndAlso tipoLista IsNot Nothing Then
                _lst = Activator.CreateInstance(tipoLista)
            End If
            Return _lst
        End Get
        Set(value As IList)
            _lst = value
        End Set
    End Property
    Protected Property lstSelDef As IList
        Get
            If _lstSel Is Nothing AndAlso tipoLista IsNot Nothing Then
                Try
                    _lstSel = Activator.CreateInstance(tipoLista)
                Catch ex As Exception
                    _lstSel = Activator.CreateInstance(tipoLista)
                End Try
            End If
            Return _lstSel
        End Get
        Set(value As IList)
            _lstSel = value
        End Set
    End Property
    Protected Property lstBuscados As IList
        Get
            If _lstBuscados Is Nothing AndAlso tipoLista IsNot Nothing Then
                _lstBuscados = Activator.CreateInstance(tipoLista)
            End If
            Return _lstBuscados
        End Get
        Set(value As IList)
            _lstBuscados = value
        End Set
    End Property
    Protected Property nombrePropMostrar As String
    Protected Property nombrePropId As String
    Protected Property nombrePropPadreId As String
    Protected Property nombrePropPadreObj As String
    Protected Property nombrePropOrden As String
    Protected Property nombrePropBaja As String
    Protected Property tipo As Type = GetType(Object)
    Protected Property tipoLista As Type = GetType(List(Of Object))


#End Region


    Public Sub New(ByVal tituloVentana As String,
                   ByVal lst As IList,
                   ByVal nombrePropiedadId As String,
                   ByVal nombrePropiedadAMostrar As String,
                   ByVal nombrePropiedadPadreId As String,
                   ByVal nombrePropiedadPadreObj As String,
                   ByVal nombrePropiedadOrden As String,
                   Optional ByVal nombrePropiedadBaja As String = "",
                   Optional ByVal lstSeleccionados As IList = Nothing,
                   Optional ByVal checkearInactivos As Boolean = False,
                   Optional ByVal tipoObj As Type = Nothing,
                   Optional ByVal tipoLst As Type = Nothing)


        Me.InitializeComponent()
        Me.Text = tituloVentana
        Me.nombrePropId = nombrePropiedadId
        Me.nombrePropMostrar = nombrePropiedadAMostrar
        Me.nombrePropPadreId = nombrePropiedadPadreId
        Me.nombrePropPadreObj = nombrePropiedadPadreObj
        Me.nombrePropOrden = nombrePropiedadOrden
        Me.nombrePropBaja = nombrePropiedadBaja
        Me.chkInactivos.Visible = Not String.IsNullOrWhiteSpace(Me.nombrePropBaja)
        Me.defInactivos = checkearInactivos
        ' Without tipoObj, the first item's type is used to read the properties of every item. If
        ' tipoObj is given, tipoLst must be given too.
        If tipoObj Is Nothing Then
            If lst IsNot Nothing Then
                Me.tipoLista = lst.GetType()
            End If
            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                Me.tipo = lst(0).GetType
            End If
        Else
            Me.tipo = tipoObj
            Me.tipoLista = tipoLst
        End If
        ' The getter recreates lst from tipoLista, so the items are copied and added parents never
        ' reach the caller's list. tipoLista needs a parameterless constructor.
        Me.lst = Nothing
        If lst IsNot Nothing Then
            For Each obj In lst
                Me.lst.Add(obj)
            Next
        End If
        Me.lstSelDef = Nothing
        If lstSeleccionados IsNot Nothing Then
            For Each o In lstSeleccionados
                Me.lstSelDef.Add(o)
            Next
        End If
    End Sub

    Public Sub DlgArbol_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If String.IsNullOrWhiteSpace(Me.Text) Then
            Me.Text = "Seleccionar"
        End If
        ' Changing Checked raises CheckedChanged, which draws the tree once before the parents are
        ' completed. The tree is cleared and drawn again below, so no nodes are duplicated.
        Me.chkInactivos.Checked = defInactivos
        ' With no baja property the box is hidden and forced checked, so the inactive filter never
        ' hides anything.
        If Not Me.chkInactivos.Visible Then
            Me.chkInactivos.Checked = True
        End If
        Me.CompletarListaConPadres()
        Me.DibujarArbol()
        Me.txtBuscar.Control.Select()
    End Sub

    Private Sub DibujarArbol()
        ' A rebuild drops the user's current checks. Only lstSelDef is applied again.
        Me.CrearNodos(0)
        Me.trvArbol.ExpandAll()
        Me.trvArbol.SelectedNode = Nothing

        If Me.lstSelDef.Count > 0 Then
            Me.SeleccionarNodos()
        End If

        If Me.trvArbol.SelectedNode Is Nothing AndAlso Me.trvArbol.Nodes.Count > 0 Then
            Me.trvArbol.SelectedNode = Me.trvArbol.Nodes(0)
        End If
    End Sub


    Private Function GetId(ByRef obj As Object) As Integer
        Dim id As Integer
        Try
            id = CInt(Me.tipo.GetProperty(Me.nombrePropId).GetValue(obj, Nothing))
        Catch ex As Exception
            ' A missing or non-numeric id becomes 0. Such items show in the tree but get no
            ' children.
            id = 0
        End Try
        Return id
    End Function
    Private Function GetPadreId(ByRef obj As Object) As Integer
        Try
            If Not String.IsNullOrWhiteSpace(Me.nombrePropPadreId) Then
                Return CInt(Me.tipo.GetProperty(Me.nombrePropPadreId).GetValue(obj, Nothing))
            End If
        Catch ex As Exception

        End Try
        ' In an Integer function Nothing returns 0. A missing or unreadable parent id therefore
        ' makes the item a root.
        Return Nothing
    End Function
    Private Function GetPadreObj(ByRef obj As Object) As Object
        Try
            If Not String.IsNullOrWhiteSpace(Me.nombrePropPadreObj) Then
                Dim padre As Object = Me.tipo.GetProperty(Me.nombrePropPadreObj).GetValue(obj, Nothing)
                ' The parent object is used only if its runtime type is exactly tipo. Anything
                ' else falls back to a new blank instance.
                If padre IsNot Nothing AndAlso padre.GetType Is Me.tipo Then
                    Return padre
                End If
            End If
            Return Activator.CreateInstance(Me.tipo)
        Catch ex As Exception
            Return Activator.CreateInstance(Me.tipo)
        End Try
    End Function
    Private Function GetPropiedadAMostrar(ByRef obj As Object) As String
        Try
            Return CStr(Me.tipo.GetProperty(Me.nombrePropMostrar).GetValue(obj, Nothing))
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function GetOrden(ByRef obj As Object) As String
        Try
            Return CStr(Me.tipo.GetProperty(Me.nombrePropOrden).GetValue(obj, Nothing))
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function GetBaja(ByRef obj As Object) As Boolean
        Try
            Dim val As String = CStr(Me.tipo.GetProperty(Me.nombrePropBaja).GetValue(obj, Nothing))
            Return CBool(val)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub VerificarYAgregarHijos(ByVal obj As Object)
        Dim ls = (From l As Object In lst Where GetPadreId(l) = GetId(obj))
        For Each hijo In ls.ToList()
            If Not (From l As Object In lst).ToList.Exists(Function(x) GetId(x) = GetId(hijo)) Then
                lst.Add(hijo)
            End If
            VerificarYAgregarPadre(hijo)
        Next
    End Sub
    Private Sub CompletarListaConPadres()
        ' Iterate a snapshot, because VerificarYAgregarPadre adds to lst during the loop.
        For Each obj In (From l As Object In lst).ToList()
            VerificarYAgregarPadre(obj)
        Next
    End Sub
    Private Sub VerificarYAgregarPadre(ByVal obj As Object)
        ' The parent is missing when no item has an id equal to this item's parent id. The parent
        ' object is added, and then its own parent is checked, walking up the chain. A placeholder
        ' with id 0 is never added.
        If Not (From l As Object In lst).ToList.Exists(Function(o) GetId(o) = GetPadreId(obj)) Then
            Dim padre As Object = GetPadreObj(obj)
            If padre IsNot Nothing AndAlso GetId(padre) > 0 Then
                lst.Add(padre)
                VerificarYAgregarPadre(padre)
            End If
        End If
    End Sub
    Private Sub CrearNodos(ByVal padreId As Integer, Optional ByVal nodoPadre As TreeNode = Nothing)

        If nodoPadre Is Nothing Then
            trvArbol.Nodes.Clear()
        End If

        ' Children of padreId in GetOrden order. It is a string sort, so "10" comes before "9".
        ' Items with a true baja value are left out unless chkInactivos is checked.
        For Each obj In (From o As Object In lst Order By GetOrden(o)
                         Where GetPadreId(o) = padreId AndAlso
                               If(chkInactivos.Checked, True, Not GetBaja(o))
                         Select o).ToList()
            Dim nodo As New TreeNode()
            nodo.Tag = obj

            nodo.Text = GetPropiedadAMostrar(obj)

            If nodoPadre IsNot Nothing Then
                nodoPadre.Nodes.Add(nodo)
            Else
                trvArbol.Nodes.Add(nodo)
            End If
            Dim iId As Integer = GetId(obj)
            ' An item with id 0 is not expanded. Recursing with 0 would list the roots again under
            ' it and never end.
            If iId > 0 Then
                CrearNodos(iId, nodo)
            End If
        Next
    End Sub

    Private Sub SeleccionarNodos(Optional ByVal nPadre As TreeNode = Nothing)

        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        If nPadre IsNot Nothing Then
            nodos = nPadre.Nodes
        End If
        For Each nodo As TreeNode In nodos
            ' Preselected items are matched by id, not by reference. The first match in tree order
            ' becomes the selected node.
            If (From obj As Object In Me.lstSelDef).ToList.Exists(Function(o) GetId(o) = GetId(nodo.Tag)) Then
                nodo.Checked = True
                If Me.trvArbol.SelectedNode Is Nothing Then
                    Me.trvArbol.SelectedNode = nodo
                End If
            End If
            ' Subtrees of checked nodes are skipped, because AfterCheck has already checked them.
            If Not nodo.Checked Then
                If nodo.Nodes.Count > 0 Then
                    SeleccionarNodos(nodo)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Checked nodes are collected in pre-order across the whole tree, including those under
    ''' unchecked parents.
    ''' </summary>
    Public Function getObjSeleccionados(Optional ByVal nPadre As TreeNode = Nothing) As IList
        Dim result As IList = Activator.CreateInstance(Me.tipoLista)
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        If nPadre IsNot Nothing Then
            nodos = nPadre.Nodes
        End If
        For Each nodo As TreeNode In nodos
            If nodo.Checked Then
                result.Add(nodo.Tag)
            End If
            If nodo.Nodes.Count > 0 Then
                For Each obj In getObjSeleccionados(nodo)
                    result.Add(obj)
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Counts only the top-level nodes and their direct children.
    ''' </summary>
    Public Function getTotalObj() As Integer
        Dim i As Integer = 0
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        For Each nodo As TreeNode In nodos
            i += 1
            If nodo.Nodes.Count > 0 Then
                For Each subNodo In nodo.Nodes
                    i += 1
                Next
            End If
        Next
        Return i
    End Function
    ''' <summary>
    ''' Finds the next node whose text contains the search words and is not yet in lstBuscados. Each
    ''' hit is recorded, so the next search moves on. At the top level with no hit, the user may
    ''' wrap around if earlier hits exist. Otherwise "not found" is shown. Either way lstBuscados is
    ''' reset, and its getter rebuilds it.
    ''' </summary>
    Private Function EncontrarNodo(Optional ByVal nPadre As TreeNode = Nothing) As TreeNode
        Dim n As TreeNode = Nothing
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        If nPadre IsNot Nothing Then
            nodos = nPadre.Nodes
        End If
        For Each nodo As TreeNode In nodos
            If Not (From obj As Object In Me.lstBuscados).ToList.Exists(Function(o) GetId(o) = GetId(nodo.Tag)) AndAlso FuncUtiles.ContienePalabras(GetPropiedadAMostrar(nodo.Tag), Me.txtBuscar.Text) Then
                Me.lstBuscados.Add(nodo.Tag)
                Return nodo
            End If
            n = EncontrarNodo(nodo)
            If n IsNot Nothing Then
                Exit For
            End If
        Next
        If nPadre Is Nothing AndAlso n Is Nothing Then
            If Me.lstBuscados.Count > 0 Then
                If MessageBox.Show("Se llegó al final de la búsqueda. ¿Desea volver al principio?", "Búsqueda", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    lstBuscados = Nothing
                    Return EncontrarNodo()
                End If
                lstBuscados = Nothing
            Else
                MessageBox.Show("No se encontraron coincidencias", "Búsqueda", MessageBoxButtons.OK, MessageBoxIcon.Information)
                lstBuscados = Nothing
            End If
        End If
        Return n
    End Function
    Private Sub trvArbol_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvArbol.AfterCheck
        ' Setting a child's Checked raises AfterCheck for that child too, so the change spreads
        ' through the whole subtree.
        For Each nodo As TreeNode In e.Node.Nodes
            nodo.Checked = e.Node.Checked
        Next
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        If Not String.IsNullOrWhiteSpace(Me.txtBuscar.Text) Then
            Me.trvArbol.SelectedNode = Me.EncontrarNodo()
            If Me.trvArbol.SelectedNode Is Nothing Then
                Me.txtBuscar.Select()
            Else
                Me.trvArbol.Select()
            End If
        End If
    End Sub

    Private Sub chkInactivos_CheckedChanged(sender As Object, e As EventArgs) Handles chkInactivos.CheckedChanged
        Me.DibujarArbol()
    End Sub

    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) Handles txtBuscar.TextChanged
        ' New text starts the search again from the top.
        Me.lstBuscados = Nothing
    End Sub
    Private Sub txtBuscar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = Chr(13) Then
            btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Enter in the tree also runs the next search.
    ''' </summary>
    Private Sub trvArbol_KeyPress(sender As Object, e As KeyPressEventArgs) Handles trvArbol.KeyPress
        txtBuscar_KeyPress(sender, e)
    End Sub

    Private Sub lkl_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lklNinguno.LinkClicked, lklTodos.LinkClicked
        Dim seleccion As Boolean = (sender Is Me.lklTodos)
        ' Only the roots are set here; AfterCheck carries the change down.
        For Each nodo As TreeNode In Me.trvArbol.Nodes
            nodo.Checked = seleccion
        Next
    End Sub


    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim seleccion As IList = getObjSeleccionados()
        ' At least one item must be checked. The checked objects are returned in Tag with
        ' DialogResult OK.
        If seleccion.Count > 0 Then
            Me.Tag = seleccion
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Debe seleccionar algún elemento.", "Atención")
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Public ReadOnly Property pnlTreeView() As Panel
        Get
            Return Me.pnlArbol
        End Get
    End Property
    Public ReadOnly Property toolStripTreeView() As ToolStrip
        Get
            Return Me.ToolStrip1
        End Get
    End Property
    Public ReadOnly Property TreeViewArbol() As TreeView
        Get
            Return Me.trvArbol
        End Get
    End Property

End Class
