Public Class FrmGrillaConBuscador
    Private multiSelect As Boolean = False
    Private lstObjeto As System.Collections.IList

    Public Sub New(ByVal listaObjeto As System.Collections.IList, ByVal descripcionFormulario As String, Optional ByVal BuscadorSiempreVisible As Boolean = False, Optional ByVal multiSelect As Boolean = False)
        InitializeComponent()
        Me.lstObjeto = listaObjeto
        Me.Text = descripcionFormulario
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
        ' Me is needed because the parameter of the same name hides the field.
        Me.multiSelect = multiSelect
    End Sub

    Private Sub FrmGrillaConBuscador_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        dgvBuscadorObjetos.AutoGenerateColumns = True
        dgvBuscadorObjetos.MultiSelect = multiSelect

        dgvBuscadorObjetos.DataSource = lstObjeto

        GridFinder1.Grilla = dgvBuscadorObjetos
    End Sub

    Private Sub FrmGrillaConBuscador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F3 Then
            Me.GridFinder1.Visible = True
        End If
    End Sub

    Private Sub DgvBuscadorObjetos_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBuscadorObjetos.CellDoubleClick
        ' Only a dialog shown with ShowDialog returns a choice; when shown modeless, accepting
        ' does nothing.
        If Me.Modal = True Then
            If Me.dgvBuscadorObjetos.SelectedRows.Count > 0 Then
                If Me.multiSelect Then
                    Dim LstSelectFiltro As New List(Of Object)
                    For Each fila As DataGridViewRow In Me.dgvBuscadorObjetos.SelectedRows()
                        ' Each bound item must expose a property named Objeto; it is read
                        ' late-bound, and the hidden colObjeto column binds the same name.
                        LstSelectFiltro.Add(fila.DataBoundItem.Objeto)
                    Next
                    ' The result travels in Tag: a List(Of Object) when multiSelect is on,
                    ' otherwise the single Objeto value below.
                    Me.Tag = LstSelectFiltro
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    Me.Tag = Me.dgvBuscadorObjetos.CurrentRow.DataBoundItem.Objeto
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        End If
    End Sub

    Private Sub DgvBuscadorObjetos_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvBuscadorObjetos.KeyDown
        If e.KeyCode = Keys.Enter And Me.Modal = True Then
            ' Suppressing the key press also keeps the KeyPress handler below from accepting a
            ' second time.
            e.SuppressKeyPress = True
            ' Sender and e are passed as Nothing, so the accept handler must never use them.
            DgvBuscadorObjetos_CellDoubleClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub DgvEquipo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgvBuscadorObjetos.KeyPress
        If e.KeyChar = Chr(13) And Me.Modal = True Then
            Call DgvBuscadorObjetos_CellDoubleClick(Nothing, Nothing)
        End If

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        DgvBuscadorObjetos_CellDoubleClick(Nothing, Nothing)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
