Public Class ComboBoxFinder
    Event KeyDown(sender As Object, e As KeyEventArgs)
    Dim _DataSource
    Public Property DisplayMember As String
        Get
            Return cbx.DisplayMember
        End Get
        Set(value As String)
            cbx.DisplayMember = value
        End Set
    End Property
    Public Property ValueMember As String
        Get
            Return cbx.ValueMember
        End Get
        Set(value As String)
            cbx.ValueMember = value
        End Set
    End Property
    ''' <summary>
    ''' An empty selection converts to 0.
    ''' </summary>
    Public Property SelectedValue As Integer
        Get
            Return cbx.SelectedValue
        End Get
        Set(value As Integer)
            cbx.SelectedValue = value
        End Set
    End Property
    Public ReadOnly Property SelectedItem
        Get
            Return cbx.SelectedItem
        End Get
    End Property
    ''' <summary>
    ''' Returns the full source, not the filtered list the combo may be showing, so filtering always
    ''' starts from every record.
    ''' </summary>
    Public Property DataSource
        Get
            Return _DataSource
        End Get
        Set(value)
            ' The combo's own DataSource is later replaced by filtered lists, so the original is
            ' kept separately.
            cbx.DataSource = value
            _DataSource = value
            cbxAjustaAncho(cbx)
        End Set
    End Property
    Public Property DroppedDown As Boolean
        Get
            Return cbx.DroppedDown
        End Get
        Set(value As Boolean)
            cbx.DroppedDown = value
        End Set
    End Property
    Public Overrides Property Text As String
        Get
            Return txt.Text
        End Get
        Set(value As String)
            txt.Text = value
        End Set
    End Property
    Public ReadOnly Property ComboBox As ComboBox
        Get
            Return cbx
        End Get
    End Property
    Public ReadOnly Property TextBox As TextBox
        Get
            Return txt
        End Get
    End Property

    Private Sub ComboBoxFinder_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        txt.Select()
    End Sub

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs) Handles txt.KeyDown
        If e.KeyCode = Keys.Down Then
            If cbx.DroppedDown = False Then
                cbx.DroppedDown = True
                cbx.SelectedIndex = 0
                cbx.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both inner controls, so the host's KeyDown event fires for keys pressed in either
    ''' one.
    ''' </summary>
    Private Sub ctrl_KeyDown(sender As Object, e As KeyEventArgs) Handles cbx.KeyDown, txt.KeyDown
        If e.KeyCode = Keys.Enter Then
            txt.Text = cbx.Text
            cbx.DroppedDown = False
        ElseIf e.KeyCode = Keys.Escape Then
            cbx.DroppedDown = False
        End If
        RaiseEvent KeyDown(Me, e)
    End Sub

    Private Sub cbx_KeyDown(sender As Object, e As KeyEventArgs) Handles cbx.KeyDown
        If e.KeyCode = Keys.Up Then
            ' Up on the first entry gives focus back to the text box.
            If cbx.SelectedIndex = 0 Then
                txt.Focus()
            End If
        ElseIf e.KeyCode = Keys.Down Then
            ' Down on the last entry wraps to the first.
            If cbx.SelectedIndex = cbx.Items.Count - 1 Then
                cbx.SelectedIndex = 0
            End If
        Else
            txt_KeyDown(txt, e)
        End If
    End Sub
    Sub SelectText()
        txt.SelectAll()
    End Sub
    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txt.TextChanged
        If DataSource IsNot Nothing Then
            If txt.Text.Trim.Length > 0 Then
                ' Each record's DisplayMember property is read by reflection and matched against
                ' the whole typed text.
                Dim lst = From o As Object In CType(DataSource, IList) Where (ContienePalabras(o.GetType.GetProperty(DisplayMember).GetValue(o, Nothing), Text))
                If lst IsNot Nothing Then
                    ' When nothing matches, the previous list stays instead of becoming empty.
                    If lst.Count > 0 Then
                        cbx.DataSource = lst.ToList
                    End If
                End If
            Else
                ' Blank or whitespace-only text restores the full list.
                cbx.DataSource = DataSource
            End If
            If cbx.DroppedDown = False And Me.Enabled = True Then
                cbx.DroppedDown = True
            End If
        Else
            SelectedValue = 0
            cbx.DroppedDown = False
        End If
    End Sub

    Private Sub cbx_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbx.SelectedIndexChanged

    End Sub
    Public Sub SeleccionarValor(valor As Integer)
        cbx.SelectedValue = valor
        ' Writing the text fires TextChanged, which filters the list again.
        Text = cbx.Text
    End Sub
End Class
