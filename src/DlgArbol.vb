''' <summary>
''' Shows a list of objects as a checkable tree in a dialog and returns the checked objects. The
''' object properties are read by reflection, using property names passed to the constructor. The
''' constructor copies the objects into a list of the element list type. On Load, missing ancestors
''' are added, then the tree is built from parent id 0 downward and the preselected ids are checked.
''' The search walks the tree depth-first and remembers its matches so it can step through them.
''' Accept stores the checked objects in Tag and returns OK.
''' </summary>
Public Class DlgArbol

    Private _lst As IList
    Private _lstSel As IList
    Private _lstBuscados As IList
    Private _nombrePropMostrar As String
    Private _nombrePropId As String
    Private _nombrePropPadreId As String
    Private _nombrePropPadreObj As String
    Private _nombrePropOrden As String
    Private _nombrePropBaja As String
    ''' <summary>
    ''' The element type used for every reflection lookup; an empty list with no tipoObj leaves it
    ''' as Object, so the property lookups fail and the getters fall back to their defaults.
    ''' </summary>
    Private _tipo As Type = GetType(Object)
    ''' <summary>
    ''' The lazy list getters create lists of this type with Activator.CreateInstance, so it needs a
    ''' parameterless constructor and must implement IList.
    ''' </summary>
    Private _tipoLista As System.Type = GetType(List(Of Object))
    ''' <summary>
    ''' The initial state of chkInactivos, applied in Load.
    ''' </summary>
    Private defInactivos As Boolean = False

    Public Sub New(ByVal tituloVentana As String, ByVal lst As IList, ByVal nombrePropiedadId As String,
                   ByVal nombrePropiedadAMostrar As String, ByVal nombrePropiedadPadreId As String,
                   ByVal nombrePropiedadPadreObj As String, ByVal nombrePropiedadOrden As String,
                   Optional nombrePropiedadBaja As String = "",
                   Optional lstSeleccionados As IList = Nothing,
                   Optional checkearInactivos As Boolean = False,
                   Optional tipoObj As Type = Nothing, Optional tipoLst As Type = Nothing)

        InitializeComponent()

        Me.Text = tituloVentana
        Me.nombrePropId = nombrePropiedadId
        Me.nombrePropMostrar = nombrePropiedadAMostrar
        Me.nombrePropPadreId = nombrePropiedadPadreId
        Me.nombrePropPadreObj = nombrePropiedadPadreObj
        Me.nombrePropOrden = nombrePropiedadOrden
        Me.nombrePropBaja = nombrePropiedadBaja
        ' Without a property name for inactive objects, the checkbox is hidden and Load forces it
        ' on, so every object is shown.
        Me.chkInactivos.Visible = Not String.IsNullOrWhiteSpace(nombrePropBaja)
        Me.defInactivos = checkearInactivos
        ' Without tipoObj, the element type comes from the first item, and an empty list keeps
        ' Object. With tipoObj, tipoLista is taken from tipoLst when given, and otherwise stays a
        ' List(Of Object).
        If tipoObj Is Nothing Then
            If lst IsNot Nothing Then
                tipoLista = lst.GetType
            End If
            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                tipo = lst(0).GetType
            End If
        Else
            tipo = tipoObj
            If tipoLst IsNot Nothing Then tipoLista = tipoLst
        End If

        ' Setting Nothing makes the getter create a new list of tipoLista, so the objects are
        ' copied, and the parents added later never reach the caller's list.
        Me.lst = Nothing
        If lst IsNot Nothing Then
            For Each obj In lst
                Me.lst.Add(obj)
            Next obj
        End If

        ' The preselected objects are copied the same way; only their ids are compared later, in
        ' SeleccionarNodos.
        Me.lstSelDef = Nothing
        If lstSeleccionados IsNot Nothing Then
            For Each objSeleccionado In lstSeleccionados
                Me.lstSelDef.Add(objSeleccionado)
            Next objSeleccionado
        End If

    End Sub

    Protected Property lst() As IList
        Get
            ' Created lazily so that setting the property to Nothing resets it to a new empty list
            ' of the current tipoLista.
            If _lst Is Nothing AndAlso tipoLista IsNot Nothing Then
                _lst = Activator.CreateInstance(tipoLista)
            End If
            Return _lst
        End Get
        Set(ByVal value As IList)
            _lst = value
        End Set
    End Property

    Protected Property lstSelDef() As IList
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
        Set(ByVal value As IList)
            _lstSel = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the objects already returned by the search, so the next search moves on to the next
    ''' match; setting it to Nothing restarts from the top.
    ''' </summary>
    Protected Property lstBuscados() As IList
        Get
            If _lstBuscados Is Nothing AndAlso tipoLista IsNot Nothing Then
                _lstBuscados = Activator.CreateInstance(tipoLista)
            End If
            Return _lstBuscados
        End Get
        Set(ByVal value As IList)
            _lstBuscados = value
        End Set
    End Property

    Protected Property nombrePropMostrar() As String
        Get
            Return _nombrePropMostrar
        End Get
        Set(ByVal value As String)
            _nombrePropMostrar = value
        End Set
    End Property

    Protected Property nombrePropId() As String
        Get
            Return _nombrePropId
        End Get
        Set(ByVal value As String)
            _nombrePropId = value
        End Set
    End Property

    Protected Property nombrePropPadreId() As String
        Get
            Return _nombrePropPadreId
        End Get
        Set(ByVal value As String)
            _nombrePropPadreId = value
        End Set
    End Property

    Protected Property nombrePropPadreObj() As String
        Get
            Return _nombrePropPadreObj
        End Get
        Set(ByVal value As String)
            _nombrePropPadreObj = value
        End Set
    End Property

    Protected Property nombrePropOrden() As String
        Get
            Return _nombrePropOrden
        End Get
        Set(ByVal value As String)
            _nombrePropOrden = value
        End Set
    End Property

    Protected Property nombrePropBaja() As String
        Get
            Return _nombrePropBaja
        End Get
        Set(ByVal value As String)
            _nombrePropBaja = value
        End Set
    End Property

    Protected Property tipo() As Type
        Get
            Return _tipo
        End Get
        Set(ByVal value As Type)
            _tipo = value
        End Set
    End Property

    Protected Property tipoLista() As Type
        Get
            Return _tipoLista
        End Get
        Set(ByVal value As Type)
            _tipoLista = value
        End Set
    End Property

    Public ReadOnly Property pnlTreeView() As System.Windows.Forms.Panel
        Get
            Return Me.pnlArbol
        End Get
    End Property

    Public ReadOnly Property toolStripTreeView() As System.Windows.Forms.ToolStrip
        Get
            Return Me.ToolStrip1
        End Get
    End Property

    Public ReadOnly Property TreeViewArbol() As System.Windows.Forms.TreeView
        Get
            Return Me.trvArbol
        End Get
    End Property

    ''' <summary>
    ''' Setting chkInactivos.Checked can raise CheckedChanged before the tree exists; the handler's
    ''' node-count guard keeps lstSelDef from being overwritten with an empty selection then.
    ''' </summary>
    Public Sub DlgArbol_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If String.IsNullOrWhiteSpace(Me.Text) Then
            Me.Text = "Seleccionar"
        End If

        Me.chkInactivos.Checked = Me.defInactivos
        If String.IsNullOrWhiteSpace(Me.nombrePropBaja) Then
            Me.chkInactivos.Checked = True
        End If

        ' Parents must be in the list before drawing, because CrearNodos reaches a child only
        ' through its parent's node.
        CompletarListaConPadres()
        DibujarArbol()

        ' txtBuscar is reached through its Control property, so focus goes to the inner text box
        ' and typing starts a search.
        txtBuscar.Control.Select()
    End Sub

    Private Sub DibujarArbol()
        ' CrearNodos(0) clears the tree; the ids in lstSelDef are checked again.
        CrearNodos(0)
        Me.trvArbol.ExpandAll()
        Me.trvArbol.SelectedNode = Nothing
        ' SeleccionarNodos selects the first checked node it finds; when nothing is preselected,
        ' the first root is selected instead.
        If Me.lstSelDef.Count > 0 Then SeleccionarNodos()
        If Me.trvArbol.SelectedNode Is Nothing AndAlso Me.trvArbol.Nodes.Count > 0 Then Me.trvArbol.SelectedNode = Me.trvArbol.Nodes(0)
    End Sub

    ''' <summary>
    ''' The value is converted to Integer; a missing property, a null object or a failed conversion
    ''' gives 0, which the tree treats as "no id".
    ''' </summary>
    Private Function GetId(ByRef obj As Object) As Integer
        Try
            Return Me.tipo.GetProperty(Me.nombrePropId).GetValue(obj, Nothing)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' With no parent-id property name the function falls through and returns the Integer default
    ''' 0, so every object becomes a root.
    ''' </summary>
    Private Function GetPadreId(ByRef obj As Object) As Integer
        Try
            If Not String.IsNullOrWhiteSpace(Me.nombrePropPadreId) Then Return Me.tipo.GetProperty(Me.nombrePropPadreId).GetValue(obj, Nothing)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The parent is accepted only when its runtime type is exactly tipo, so a subclass instance is
    ''' rejected. Otherwise a new blank tipo instance is returned, and callers filter it by its id.
    ''' </summary>
    Private Function GetPadreObj(ByRef obj As Object) As Object
        Try
            If Not String.IsNullOrWhiteSpace(Me.nombrePropPadreObj) Then
                Dim padre = Me.tipo.GetProperty(Me.nombrePropPadreObj).GetValue(obj, Nothing)
                If padre IsNot Nothing AndAlso padre.GetType Is Me.tipo Then Return padre
            End If
            Return Activator.CreateInstance(Me.tipo)
        Catch ex As Exception
            Return Activator.CreateInstance(Me.tipo)
        End Try
    End Function

    Private Function GetPropiedadAMostrar(ByRef obj As Object) As String
        Try
            Return Me.tipo.GetProperty(Me.nombrePropMostrar).GetValue(obj, Nothing)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The order values are compared by OrderBy as they are, so numeric properties sort
    ''' numerically: 10, 2, 1 gives 1, 2, 10.
    ''' </summary>
    Private Function GetOrden(ByRef obj As Object) As Object
        Try
            Return Me.tipo.GetProperty(Me.nombrePropOrden).GetValue(obj, Nothing)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The value goes through String before CBool, so a Boolean property round-trips as
    ''' "True"/"False". Any failure counts as active.
    ''' </summary>
    Private Function GetBaja(ByRef obj As Object) As Boolean
        Try
            Dim baja As String = Me.tipo.GetProperty(Me.nombrePropBaja).GetValue(obj, Nothing)
            Return CBool(baja)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub VerificarYAgregarHijos(ByVal obj As Object)
        For Each objHijo As Object In Me.lst.Cast(Of Object).Where(Function(l) Me.GetPadreId(l) = Me.GetId(obj)).ToList
            If Not Me.lst.Cast(Of Object).ToList.Exists(Function(x) Me.GetId(x) = Me.GetId(objHijo)) Then Me.lst.Add(objHijo)
            VerificarYAgregarPadre(objHijo)
        Next
    End Sub

    Private Sub CompletarListaConPadres()
        ' Iterates a snapshot, because VerificarYAgregarPadre adds to lst during the loop.
        For Each obj As Object In Me.lst.Cast(Of Object).ToList
            VerificarYAgregarPadre(obj)
        Next
    End Sub

    Private Sub VerificarYAgregarPadre(ByVal obj As Object)
        ' A parent is missing when no listed object has an id equal to this object's parent id;
        ' for a root (parent id 0) that holds unless some object has id 0.
        If Not Me.lst.Cast(Of Object).ToList.Exists(Function(x) Me.GetId(x) = Me.GetPadreId(obj)) Then
            Dim objPadre = Me.GetPadreObj(obj)
            ' The id check drops the blank instance from GetPadreObj when its id reads 0, and the
            ' recursion then climbs to the grandparent and beyond.
            If objPadre IsNot Nothing AndAlso (Me.GetId(objPadre) > 0) Then
                Me.lst.Add(objPadre)
                VerificarYAgregarPadre(objPadre)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Objects whose parent id is neither 0 nor the id of a drawn node never appear.
    ''' </summary>
    Private Sub CrearNodos(ByVal padreId As Integer, Optional ByVal nodoPadre As TreeNode = Nothing)
        If nodoPadre Is Nothing Then Me.trvArbol.Nodes.Clear()
        ' Sorting is by the value of the order property, so numbers sort as numbers. Inactive objects
        ' are left out unless chkInactivos is checked, and their descendants go with them because
        ' recursion starts only from drawn nodes.
        For Each obj In Me.lst.Cast(Of Object).OrderBy(Function(o) Me.GetOrden(o)).Where(Function(o) Me.GetPadreId(o) = padreId AndAlso (Me.chkInactivos.Checked OrElse Not Me.GetBaja(o))).Select(Function(o) o).ToList()
            Dim tn As New TreeNode
            tn.Tag = obj
            tn.Text = Me.GetPropiedadAMostrar(obj)
            If nodoPadre IsNot Nothing Then
                nodoPadre.Nodes.Add(tn)
            Else
                Me.trvArbol.Nodes.Add(tn)
            End If
            Dim id = GetId(obj)
            ' Only ids above 0 are used as parent ids, so children of an object without a readable
            ' id are not looked for.
            If id > 0 Then
                CrearNodos(id, tn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches tree objects to preselected ones by id, not by reference. A checked node's children
    ''' are not visited, because trvArbol_AfterCheck has already checked them.
    ''' </summary>
    Private Sub SeleccionarNodos(Optional ByVal nPadre As TreeNode = Nothing)
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        If nPadre IsNot Nothing Then
            nodos = nPadre.Nodes
        End If
        For Each n As TreeNode In nodos
            If Me.lstSelDef.Cast(Of Object).ToList.Exists(Function(x) Me.GetId(x) = Me.GetId(n.Tag)) Then
                n.Checked = True
                If Me.trvArbol.SelectedNode Is Nothing Then Me.trvArbol.SelectedNode = n
            End If
            If Not n.Checked AndAlso n.Nodes.Count > 0 Then SeleccionarNodos(n)
        Next
    End Sub

    ''' <summary>
    ''' Collects checked nodes depth-first, each parent before its descendants. It recurses into
    ''' unchecked nodes too, so a checked child under an unchecked parent is still returned.
    ''' </summary>
    Public Function getObjSeleccionados(Optional ByVal nPadre As TreeNode = Nothing) As IList
        Dim lstObjs As IList = Activator.CreateInstance(tipoLista)
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        If nPadre IsNot Nothing Then
            nodos = nPadre.Nodes
        End If
        For Each n As TreeNode In nodos
            If n.Checked Then lstObjs.Add(n.Tag)
            If n.Nodes.Count > 0 Then
                For Each obj In getObjSeleccionados(n)
                    lstObjs.Add(obj)
                Next
            End If
        Next
        Return lstObjs
    End Function

    ''' <summary>
    ''' Counts the nodes at every level. A root with one child and one grandchild gives 3.
    ''' </summary>
    Public Function getTotalObj() As Integer
        Dim int As Integer = 0
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        For Each n As TreeNode In nodos
            int += 1
            If n.Nodes.Count > 0 Then
                ' Each child adds itself plus all of its descendants, so deeper levels are counted
                ' without further recursion here.
                For Each ci As TreeNode In n.Nodes
                    int += 1 + ci.GetNodeCount(True)
                Next
            End If
        Next
        Return int
    End Function


    ''' <summary>
    ''' Returns the first node in pre-order whose display text contains the search words and whose
    ''' id is not yet in lstBuscados. A Nothing result at the top level means the end was reached.
    ''' </summary>
    Private Function EncontrarNodo(Optional ByVal nPadre As TreeNode = Nothing) As TreeNode
        Dim buscado As TreeNode = Nothing
        Dim nodos As TreeNodeCollection = Me.trvArbol.Nodes
        If nPadre IsNot Nothing Then
            nodos = nPadre.Nodes
        End If
        For Each n As TreeNode In nodos
            ' Already found nodes are skipped by id, but their subtrees are still searched.
            If Not Me.lstBuscados.Cast(Of Object).ToList.Exists(Function(x) Me.GetId(x) = Me.GetId(n.Tag)) Then
                If FuncUtiles.ContienePalabras(Me.GetPropiedadAMostrar(n.Tag), Me.txtBuscar.Text) Then
                    Me.lstBuscados.Add(n.Tag)
                    Return n
                End If
            End If
            buscado = EncontrarNodo(n)
            If buscado IsNot Nothing Then Exit For
        Next
        ' Only the outermost call reports the end. If there were earlier matches, it offers to
        ' wrap around by clearing lstBuscados and searching again; otherwise it reports no
        ' matches.
        If nPadre Is Nothing AndAlso buscado Is Nothing Then
            If Me.lstBuscados.Count > 0 Then
                If MessageBox.Show("Se llegó al final de la búsqueda. ¿Desea volver al principio?", "Búsqueda", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    Me.lstBuscados = Nothing
                    Return EncontrarNodo()
                Else
                    Me.lstBuscados = Nothing
                End If
            Else
                MessageBox.Show("No se encontraron coincidencias", "Búsqueda", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.lstBuscados = Nothing
            End If
        End If
        Return buscado
    End Function

    ''' <summary>
    ''' Setting a child's Checked raises AfterCheck for that child, so a check or uncheck spreads
    ''' through the whole subtree.
    ''' </summary>
    Private Sub trvArbol_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvArbol.AfterCheck
        For Each n As TreeNode In e.Node.Nodes
            n.Checked = e.Node.Checked
        Next
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        If Not String.IsNullOrWhiteSpace(Me.txtBuscar.Text) Then
            ' Focus goes back to the text box when nothing was found, and to the tree otherwise,
            ' so Enter there continues the search.
            Me.trvArbol.SelectedNode = EncontrarNodo()
            If Me.trvArbol.SelectedNode Is Nothing Then
                Me.txtBuscar.Select()
            Else
                Me.trvArbol.Select()
            End If
        End If
    End Sub

    Private Sub chkInactivos_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInactivos.CheckedChanged
        ' The checks the user made are kept across the redraw.
        If Me.trvArbol.Nodes.Count > 0 Then Me.lstSelDef = getObjSeleccionados()
        DibujarArbol()
    End Sub

    Private Sub txtBuscar_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        ' Any edit restarts the search from the first match.
        Me.lstBuscados = Nothing
    End Sub

    Private Sub txtBuscar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = ControlChars.Cr Then btnBuscar_Click(Nothing, Nothing)
    End Sub

    Private Sub trvArbol_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles trvArbol.KeyPress
        ' Enter pressed in the tree repeats the search for the next match.
        txtBuscar_KeyPress(sender, e)
    End Sub

    Private Sub lkl_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lklNinguno.LinkClicked, lklTodos.LinkClicked
        ' Both links share this handler; only the roots are set, and AfterCheck carries the value
        ' down to every descendant.
        Dim ch As Boolean = sender Is Me.lklTodos
        For Each n As TreeNode In Me.trvArbol.Nodes
            n.Checked = ch
        Next
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        Dim lstObjs As IList = getObjSeleccionados()
        If lstObjs.Count > 0 Then
            ' The caller reads the result from Tag as a list of tipoLista; the dialog stays open
            ' while nothing is checked.
            Me.Tag = lstObjs
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Debe seleccionar algún elemento.", "Atención")
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' For a dialog shown modally, closing without setting DialogResult reports Cancel.
        Me.Close()
    End Sub

End Class
