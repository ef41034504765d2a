Option Compare Text


Public Class GridFinder
    Private _Grilla As DataGridView
    Private siempreVisible As Boolean = False
    Private listaABuscar As New List(Of Integer)
    Private indexCol As Integer = 0
    Private buscarExacto As Boolean = False
    Private tiempoVisible As Integer = 0
    Public Event TeclaPresionada(sender As Object, e As KeyEventArgs)
    Private lstTeclasBusqueda As List(Of Keys) = {Keys.Enter, Keys.F3}.ToList

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        btnSalir.Image = My.Resources.cross

    End Sub

    Private Sub GridFinder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnSalir.Visible = Not siempreVisible
        Me.Visible = siempreVisible

        ' The visible columns are used only when no list was given through buscarEnLista.
        If Me.listaABuscar.Count = 0 Then
            If _Grilla IsNot Nothing Then
                Me.listaABuscar = (From col As DataGridViewColumn In _Grilla.Columns Where col.Visible Select col.Index).ToList
                If listaABuscar.Any Then indexCol = listaABuscar.First
            End If
        End If

        ' Zero or less keeps the designer interval of 5000 ms.
        If tiempoVisible > 0 Then tmrBuscar.Interval = tiempoVisible
    End Sub

    Public Sub mostrarSiempre(visible As Boolean)
        siempreVisible = visible
    End Sub

    Public Sub buscarEnLista(ByVal listaABuscar As List(Of Integer))
        Me.listaABuscar = listaABuscar
        If listaABuscar.Any Then indexCol = listaABuscar.First
    End Sub

    Public Sub busquedaExacta(exacto As Boolean)
        buscarExacto = exacto
    End Sub

    Public Sub Timer(tiempo As Integer)
        tiempoVisible = tiempo
    End Sub

    Public Sub IndicarTeclasBusqueda(lstKeys As List(Of Keys))
        lstTeclasBusqueda.Clear()
        For Each k As Keys In lstKeys
            lstTeclasBusqueda.Add(k)
        Next
    End Sub


    Public WriteOnly Property Grilla As DataGridView
        Set(value As DataGridView)
            _Grilla = value
            ' This reruns the load step, which also resets visibility and the timer interval.
            GridFinder_Load(Nothing, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Returns the matching row index, or Nothing when no cell matches or the text is empty.
    ''' </summary>
    Private Function FindGrid(StrBus As String, StartIndex As Integer)
        If StrBus.Length > 0 Then
            Dim Found As Integer = 0
            ' Starting at the last row wraps to the top, so the search begins at row 0.
            If _Grilla.Rows.Cast(Of DataGridViewRow).Select(Function(x) x.Index).Max = StartIndex Then StartIndex = -1
            For Each fila As DataGridViewRow In (From f As DataGridViewRow In _Grilla.Rows
                                                Where f.Index > StartIndex).ToList
                For Each cell As DataGridViewCell In (From c As DataGridViewCell In fila.Cells
                                                      Where listaABuscar.Contains(c.ColumnIndex)).ToList

                    If buscarExacto Then
                        If cell.Value IsNot Nothing AndAlso cell.Value.ToString.ToLower = StrBus.ToLower Then
                            Return fila.Index
                        End If
                    ElseIf cell.Value IsNot Nothing AndAlso cell.Value.ToString.ToLower.Contains(StrBus.ToLower) Then
                        Return fila.Index
                    End If
                Next
                Found = fila.Index
            Next

            ' Rows below the start were scanned with no hit, so search once more from the top;
            ' StartIndex -1 marks a pass that already began there and ends the recursion. With 10
            ' rows and start 7, rows 8–9 miss, Found is 9, and rows 0–9 are rescanned.
            If Found > StartIndex AndAlso StartIndex <> -1 Then
                StartIndex = -1
                Return FindGrid(StrBus, StartIndex)
            End If
        End If
        Return Nothing
    End Function

    Private Sub Buscar(index As Integer)
        ' Restarting the timer makes the box hide a full interval after the last search.
        tmrBuscar.Stop()
        tmrBuscar.Start()

        Dim FilaFind = FindGrid(txtTexto.Text, index)
        ' The selection is cleared even on a miss, so the next search starts from the top.
        _Grilla.ClearSelection()
        _Grilla.CurrentCell = Nothing

        If IsNumeric(FilaFind) Then
            lblProdNoEncontrado.Visible = False
            _Grilla.Rows(FilaFind).Selected = True
            ' The current cell is placed in the first searched column, not in the matching cell.
            _Grilla.CurrentCell = _Grilla.Rows(FilaFind).Cells(indexCol)
            _Grilla.FirstDisplayedScrollingRowIndex = FilaFind
        Else
            lblProdNoEncontrado.Visible = True
            lblProdNoEncontrado.ForeColor = Color.Red
        End If
    End Sub

    Public Sub BorrarBusqueda()
        txtTexto.Text = ""
    End Sub

    Private Sub tmrBuscar_Tick(sender As Object, e As EventArgs) Handles tmrBuscar.Tick
        If Me.Visible AndAlso Not siempreVisible Then
            btnSalir_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Visible = False
        tmrBuscar.Stop()
    End Sub

    Private Sub GridFinder_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        txtTexto.Focus()
        txtTexto.SelectAll()
        btnSalir.Visible = Not siempreVisible
    End Sub

    Private Sub txtTexto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTexto.KeyDown
        If lstTeclasBusqueda.Contains(e.KeyCode) Then
            If _Grilla.RowCount > 0 Then
                Dim index As Integer
                If _Grilla.SelectedCells.Count > 0 Then
                    index = _Grilla.SelectedCells(0).RowIndex
                Else
                    index = -1
                End If

                Buscar(index)
            End If
        ElseIf e.KeyCode = Keys.Escape AndAlso Not siempreVisible Then
            btnSalir_Click(Nothing, Nothing)
        End If

        ' Raised for every key, after any search or close.
        RaiseEvent TeclaPresionada(sender, e)
    End Sub

End Class
