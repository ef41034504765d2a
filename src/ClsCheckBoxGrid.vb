Public Class ClsCheckBoxGrid

    Private grid As DataGridView
    Private headerCheckBox As CheckBox
    Private nombreColumna As String, anchoColumna As Integer

#Region "constructor"
    ''' <summary>
    ''' ajustarCheckBox is the horizontal offset of the header box; with the default 13 and a cell
    ''' at X=0, the box sits at X=13.
    ''' </summary>
    Public Sub New(ByVal grid As DataGridView, ByVal headerCheckBox As CheckBox, ByVal nombreColumna As String, ByVal anchoColumna As Integer, ajustarCheckBox As Double)
        Me.grid = grid
        Me.headerCheckBox = headerCheckBox
        Me.nombreColumna = nombreColumna
        Me.anchoColumna = anchoColumna
        Me.ajustarCheckBox = ajustarCheckBox
    End Sub

    Public Sub New(ByVal grid As DataGridView, ByVal headerCheckBox As CheckBox)
        Me.grid = grid
        Me.headerCheckBox = headerCheckBox
        Me.nombreColumna = "colChek"
        Me.anchoColumna = 40
        Me.ajustarCheckBox = 13
    End Sub
#End Region

    Public Sub addCheckGridEncabezado()
        ' Call once, while the grid has at least one column. The header cell of that column gives
        ' the position before the tick column is inserted at index 0. Each further call adds
        ' another column and another set of handlers.
        Dim headerCellLocation As Point = Me.grid.GetCellDisplayRectangle(0, -1, True).Location
        Me.headerCheckBox.Location = New Point(CInt(headerCellLocation.X + Me.ajustarCheckBox), headerCellLocation.Y + 10)          'adjust checkbox into grid view header cell
        Me.headerCheckBox.BackColor = Color.White
        Me.headerCheckBox.Size = New Size(13, 13)                                               'adjust checkbox size
        AddHandler Me.headerCheckBox.Click, New EventHandler(AddressOf HeaderCheckBox_Clicked)  'assign handler to the checkbox click event
        Me.grid.Controls.Add(Me.headerCheckBox)                                                 'add checkbox to the DataGridView
        Dim check As New DataGridViewCheckBoxColumn()
        check.HeaderText = ""
        check.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        check.Width = Me.anchoColumna
        check.Name = Me.nombreColumna                                                   'so we can refer it by name later
        Me.grid.Columns.Insert(0, check)
        AddHandler grid.CellContentClick, New DataGridViewCellEventHandler(AddressOf DataGridView_CellClick)  'assign handler to the DataGridView CellClick event
    End Sub

#Region "metodos privados"

    Public Event HizoClick()

    Private Sub HeaderCheckBox_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Me.grid.EndEdit()   'commit any pending cell edit before changing the values
        For Each r As DataGridViewRow In Me.grid.Rows
            Dim cell As DataGridViewCheckBoxCell = TryCast(r.Cells(Me.nombreColumna), DataGridViewCheckBoxCell)       'simply reference the checkbox using the column Name property
            cell.Value = Me.headerCheckBox.Checked
            ' This is raised once per row, so it is never raised when the grid has no rows.
            RaiseEvent HizoClick()
        Next
    End Sub

    Private Sub DataGridView_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        ' This assumes the tick column stays at index 0. Header clicks have RowIndex -1 and are
        ' skipped.
        If (e.RowIndex >= 0 AndAlso e.ColumnIndex = 0) Then 'set the state of the header checkbox by the state of the rows
            Dim headerIsChecked As Boolean = True
            For Each row As DataGridViewRow In Me.grid.Rows
                ' The new-entry row holds no data and is never ticked, so it is left out.
                If row.IsNewRow Then Continue For
                ' EditedFormattedValue is read because the clicked cell's Value does not yet hold
                ' its new state when CellContentClick fires.
                If Not Convert.ToBoolean(row.Cells(Me.nombreColumna).EditedFormattedValue) Then
                    headerIsChecked = False
                    Exit For
                End If
            Next
            Me.headerCheckBox.Checked = headerIsChecked
            RaiseEvent HizoClick()
        End If
    End Sub

    Dim ajustarCheckBox As Double
#End Region

End Class
