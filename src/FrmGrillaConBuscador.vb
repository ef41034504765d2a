Option Explicit On

Public Class FrmGrillaConBuscador
    Private multiSelect As Boolean = False

    Private lstObjeto As IList
    Public Sub New(ByVal listaObjeto As IList, _
                   ByVal descripcionFormulario As String, _
                   Optional ByVal BuscadorSiempreVisible As Boolean = False, _
                   Optional ByVal multiSelect As Boolean = False)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        lstObjeto = listaObjeto
        Me.Text = descripcionFormulario

        ' Always-visible mode docks the finder at the top-left of the main splitter's first panel
        ' and hides the title; otherwise that panel collapses and the finder goes into the
        ' secondary splitter, where F3 makes it visible.
        If BuscadorSiempreVisible Then
            spcPrincipal.Panel1.Controls.Add(GridFinder1)
            GridFinder1.mostrarSiempre(True)
            GridFinder1.Visible = True
            GridFinder1.BringToFront()
            GridFinder1.Left = 0
            GridFinder1.Top = 0
            lblTitulo.Visible = False
            spcSecundario.Panel1Collapsed = True
        Else
            spcPrincipal.Panel1Collapsed = True
            spcSecundario.Panel2.Controls.Add(GridFinder1)
            GridFinder1.BringToFront()
        End If
        ' Me. is needed because the constructor parameter of the same name shadows the field.
        Me.multiSelect = multiSelect
    End Sub

    Private Sub FrmGrillaConBuscador_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dgvBuscadorObjetos.AutoGenerateColumns = True
        dgvBuscadorObjetos.MultiSelect = multiSelect
        dgvBuscadorObjetos.DataSource = lstObjeto
        GridFinder1.Grilla = Me.dgvBuscadorObjetos
    End Sub

    Private Sub FrmGrillaConBuscador_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 Then
            GridFinder1.Visible = True
        End If
    End Sub

    Private Sub DgvBuscadorObjetos_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBuscadorObjetos.CellDoubleClick
        ' Acts only when shown modally with at least one selected row; otherwise no result is set
        ' and the form stays open.
        If Me.Modal AndAlso (dgvBuscadorObjetos.SelectedRows.Count > 0) Then
            If multiSelect Then
                Dim objetos As New List(Of Object)
                For Each rowGrilla As DataGridViewRow In dgvBuscadorObjetos.SelectedRows
                    objetos.Add(rowGrilla.DataBoundItem.Objeto)
                Next
                Tag = objetos
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                ' Single mode reads CurrentRow rather than SelectedRows.
                Me.Tag = dgvBuscadorObjetos.CurrentRow.DataBoundItem.Objeto
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub DgvBuscadorObjetos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvBuscadorObjetos.KeyDown
        If e.KeyCode = Keys.Enter And Me.Modal Then
            ' Suppressing the key press stops the grid from moving to the next row and keeps the
            ' KeyPress handler below from running the selection a second time.
            e.SuppressKeyPress = True
            ' Nothing is passed because the selection routine never reads sender or e.
            DgvBuscadorObjetos_CellDoubleClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub DgvBuscadorObjetos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgvBuscadorObjetos.KeyPress
        If e.KeyChar = Chr(Windows.Forms.Keys.Enter) And Me.Modal Then
            DgvBuscadorObjetos_CellDoubleClick(Nothing, Nothing)
        End If
    End Sub
    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        DgvBuscadorObjetos_CellDoubleClick(Nothing, Nothing)
    End Sub

    Private Sub btnCancelar_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
