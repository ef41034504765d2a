' A search bar that finds rows in an attached DataGridView with a cell, in a chosen set of
' columns, that matches the typed text. It then selects that row and scrolls to it. Setting Grilla
' runs the load logic, which by default searches all visible columns. Each search key press starts
' after the currently selected row and wraps back to the top. A timer hides the bar after a period
' with no searches, unless it is set to stay visible.
Option Compare Text

Public Class GridFinder

    Public Event TeclaPresionada(sender As Object, e As KeyEventArgs)

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.btnSalir.Image = My.Resources.cross

    End Sub

#Region "Variables"

    Dim siempreVisible As Boolean = False
    Dim listaABuscar As List(Of Integer) = New List(Of Integer)()
    Dim indexCol As Integer = 0
    Dim buscarExacto As Boolean = False
    Dim tiempoVisible As Integer = 0
    Dim lstTeclasBusqueda As List(Of System.Windows.Forms.Keys) = New List(Of System.Windows.Forms.Keys)({System.Windows.Forms.Keys.[Return], System.Windows.Forms.Keys.F3})
#End Region

#Region "Eventos"

    Private Sub GridFinder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnSalir.Visible = Not siempreVisible
        Visible = siempreVisible
        ' The column list is filled only when buscarEnLista supplied none, so an explicit list
        ' survives the reload that setting Grilla triggers.
        If listaABuscar.Count = 0 Then
            If _Grilla IsNot Nothing Then
                listaABuscar = _Grilla.Columns.Cast(Of DataGridViewColumn)().Where(Function(col) col.Visible).[Select](Function(col) col.Index).ToList()
                If listaABuscar.Any() Then indexCol = listaABuscar.First()
            End If
        End If

        ' A value of zero or less keeps the timer's existing interval. The value is read only
        ' here, so call Timer before setting Grilla or before the control loads.
        If tiempoVisible > 0 Then
            tmrBuscar.Interval = tiempoVisible
        End If

    End Sub

    Private Sub tmrBuscar_Tick(sender As Object, e As EventArgs) Handles tmrBuscar.Tick
        ' Buscar restarts the timer on every search, so this tick hides the bar one interval after
        ' the last search.
        If Me.Visible AndAlso Not siempreVisible Then btnSalir_Click(Nothing, Nothing)
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Visible = False
        tmrBuscar.Stop()
    End Sub

    Private Sub GridFinder_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        txtTexto.Focus()
        txtTexto.SelectAll()
        btnSalir.Visible = Not siempreVisible
    End Sub
#End Region

#Region "Metodos Públicos"

    Public Sub mostrarSiempre(visible As Boolean)
        siempreVisible = visible
    End Sub

    ''' <summary>
    ''' The caller's list is kept itself rather than copied, and its first column becomes the one
    ''' that receives the current cell on a match.
    ''' </summary>
    Public Sub buscarEnLista(listaABuscar As List(Of Integer))
        Me.listaABuscar = listaABuscar
        If Me.listaABuscar.Any() Then indexCol = listaABuscar.First()
    End Sub

    Public Sub busquedaExacta(exacto As Boolean)
        buscarExacto = exacto
    End Sub

    Public Sub Timer(tiempo As Integer)
        tiempoVisible = tiempo
    End Sub

    ''' <summary>
    ''' The new keys replace the defaults, Return and F3.
    ''' </summary>
    Public Sub IndicarTeclasBusqueda(lstKeys As List(Of Keys))
        lstTeclasBusqueda.Clear()
        For Each key In lstKeys
            lstTeclasBusqueda.Add(key)
        Next
    End Sub

    Private _Grilla As DataGridView
    Public WriteOnly Property Grilla() As DataGridView
        Set(value As DataGridView)
            _Grilla = value
            GridFinder_Load(Nothing, Nothing)
        End Set
    End Property

#End Region

#Region "Metodos Privados"
    ''' <summary>
    ''' Returns the index of the first row after StartIndex that has a matching cell, or Nothing.
    ''' For example, with rows 0–4, StartIndex 2 and a match only in row 1: rows 3–4 fail and
    ''' indexAux becomes 4. The function then recurses with -1 and returns 1.
    ''' </summary>
    Private Function FindGrid(StrBus As String, StartIndex As Integer)
        If StrBus.Length > 0 Then
            Dim indexAux = 0
            ' When the search starts from the last row, it starts over from row 0.
            If _Grilla.Rows.Cast(Of DataGridViewRow)().[Select](Function(x) x.Index).Max() = StartIndex Then StartIndex = -1
            For Each row In _Grilla.Rows.Cast(Of DataGridViewRow)().Where(Function(f) f.Index > StartIndex).ToList()
                For Each cell In row.Cells.Cast(Of DataGridViewCell)().Where(Function(c) listaABuscar.Contains(c.ColumnIndex)).ToList()
                    If buscarExacto Then
                        If cell.Value IsNot Nothing AndAlso cell.Value.ToString().ToLower() = StrBus.ToLower() Then
                            Return row.Index
                        End If
                    Else
                        If cell.Value IsNot Nothing Then
                            If (cell.Value.ToString().ToLower().Contains(StrBus.ToLower())) Then
                                Return row.Index
                            End If
                        End If
                    End If
                Next
                indexAux = row.Index
            Next
            ' A StartIndex of -1 means the whole grid has already been scanned, so there is no
            ' further recursion.
            If indexAux > StartIndex AndAlso (StartIndex <> -1) Then
                'si llegó hasta el final dsp del índice pero aún no buscó hasta el principio de la tabla
                StartIndex = -1 'lo siguiente se hará hasta el final de la lista
                Return FindGrid(StrBus, StartIndex)
            End If
        End If
        Return (Nothing)
    End Function

    Private Sub Buscar(index As Integer)
        tmrBuscar.Stop()
        tmrBuscar.Start()

        Dim res = FindGrid(txtTexto.Text, index)
        _Grilla.ClearSelection()
        _Grilla.CurrentCell = Nothing
        ' FindGrid returns Nothing when there is no match, and IsNumeric rejects it.
        If IsNumeric(res) Then
            lblProdNoEncontrado.Visible = False
            _Grilla.Rows(res).Selected = True
            ' The current cell is placed in the first searched column of the found row.
            _Grilla.CurrentCell = _Grilla.Rows(res).Cells(indexCol)
            _Grilla.FirstDisplayedScrollingRowIndex = CInt(res)
        Else
            lblProdNoEncontrado.Visible = True
            lblProdNoEncontrado.ForeColor = Drawing.Color.Red
        End If
    End Sub

    Public Sub BorrarBusqueda()
        txtTexto.Text = ""
    End Sub

    Private Sub txtTexto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTexto.KeyDown
        If lstTeclasBusqueda.Contains(e.KeyCode) Then
            If _Grilla.RowCount > 0 Then
                Dim ind As Integer
                ' Starting from the selected row makes repeated key presses move on to the next
                ' match. A value of -1 searches from the top.
                If _Grilla.SelectedCells.Count > 0 Then
                    ind = _Grilla.SelectedCells(0).RowIndex
                Else
                    ind = -1
                End If
                Buscar(ind)
            End If
        ElseIf e.KeyCode = Keys.Escape Then
            If Not (siempreVisible) Then
                btnSalir_Click(Nothing, Nothing)
            End If
        End If
        ' Raised for every key, including search keys and Escape, so the host form can react.
        RaiseEvent TeclaPresionada(sender, e)
    End Sub
#End Region

End Class
