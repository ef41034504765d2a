' A user control that pairs a text box with a combo box to search a bound list. Typing filters the
' list to items whose DisplayMember property matches the typed words, and it opens the dropdown.
' Down moves focus into the list, and Enter copies the chosen item's text back to the text box.
' DataSource keeps the full list in a field, while the combo may show a filtered copy. KeyDown
' from either inner control is raised again as this control's own KeyDown.
Imports System.ComponentModel
Public Class ComboBoxFinder

    Public Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Property DisplayMember As String
        Get
            Return cbx.DisplayMember
        End Get
        Set(ByVal value As String)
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

    Public Property SelectedValue As Integer
        Get
            Return cbx.SelectedValue
        End Get
        Set(ByVal value As Integer)
            cbx.SelectedValue = value
        End Set
    End Property

    Public ReadOnly Property SelectedItem As Object
        Get
            Return cbx.SelectedItem
        End Get
    End Property
    ''' <summary>
    ''' The full, unfiltered list. txt_TextChanged restores it to the combo when the text is blank.
    ''' </summary>
    Private _DataSource As Object
    Public Property DataSource As Object
        Get
            Return _DataSource
        End Get
        Set(ByVal value As Object)

            cbx.DataSource = value
            _DataSource = value
            FuncUtiles.cbxAjustaAncho(cbx)
        End Set
    End Property
    Public Property DroppedDown As Boolean
        Get
            Return cbx.DroppedDown
        End Get
        Set(ByVal value As Boolean)
            cbx.DroppedDown = value
        End Set
    End Property

    ''' <summary>
    ''' Text maps to the text box, so setting it runs txt_TextChanged and refilters the list.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return txt.Text
        End Get
        Set(ByVal value As String)
            txt.Text = value
        End Set
    End Property


    Public ReadOnly Property ComboBox() As ComboBox
        Get
            Return cbx
        End Get
    End Property
    Public ReadOnly Property TextBox() As TextBox
        Get
            Return txt
        End Get
    End Property
    Sub New()
        InitializeComponent()
    End Sub
    Private Sub ComboBoxFinder_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        ' Entering the control always lands in the text box, so typing starts filtering at once.
        If ActiveControl IsNot txt Then txt.Select()
    End Sub

    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt.KeyDown
        ' Down from the closed text box opens the list, selects the first item if there is one,
        ' and hands focus to the combo.
        If (e.KeyCode = Keys.Down And cbx.DroppedDown = False) Then
            cbx.DroppedDown = True
            If cbx.Items.Count > 0 Then
                cbx.SelectedIndex = 0
            End If
            cbx.Focus()
        End If
    End Sub

    ''' <summary>
    ''' This handles both inner controls, and for the combo it runs alongside cbx_KeyDown. Copying
    ''' text on Enter refilters and may reopen the list, so the close on the next step must come
    ''' after it.
    ''' </summary>
    Private Sub ctrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt.KeyDown, cbx.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            txt.Text = cbx.Text
            cbx.DroppedDown = False
        ElseIf (e.KeyCode = Keys.Escape) Then
            cbx.DroppedDown = False
        End If
        RaiseEvent KeyDown(Me, e)
    End Sub
    Private Sub cbx_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbx.KeyDown
        If (e.KeyCode = Keys.Up) Then
            ' Up on the first item returns focus to the text box.
            If (cbx.SelectedIndex = 0) Then
                txt.Focus()
            End If
        ElseIf (e.KeyCode = Keys.Down) Then
            ' Down on the last item wraps to the first, and Handled stops the default move.
            If (cbx.SelectedIndex = cbx.Items.Count - 1) Then
                cbx.SelectedIndex = 0
                e.Handled = True
            End If
        Else
            txt_KeyDown(txt, e)
        End If
    End Sub
    Public Sub SelectText()
        txt.SelectAll()
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt.TextChanged
        If DataSource IsNot Nothing Then
            If txt.Text.Trim.Length > 0 Then  ''evita que vuelva a cargar el combo con datasource cuando no se escribe nada en el combo
                ' DataSource must be an IList, and each item must expose DisplayMember as a
                ' property readable by reflection.
                Dim resultados As IEnumerable(Of Object) = (From o As Object In CType(DataSource, IList)
                                                            Where FuncUtiles.ContienePalabras(o.GetType().GetProperty(DisplayMember).GetValue(o, Nothing), Text))
                ' When nothing matches, the combo keeps showing its previous list.
                If resultados IsNot Nothing AndAlso resultados.Count > 0 Then
                    cbx.DataSource = resultados.ToList()
                End If
            Else
                cbx.DataSource = DataSource
            End If
            If cbx.DroppedDown = False And Enabled = True Then
                cbx.DroppedDown = True
            End If
        Else
            ' With no data source, the selection is reset and the list stays closed.
            SelectedValue = 0
            cbx.DroppedDown = False
        End If
    End Sub


    Private Sub cbx_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbx.SelectedIndexChanged

    End Sub

    Public Sub SeleccionarValor(ByVal valor As Integer)
        cbx.SelectedValue = valor
        ' The matched item's display text goes into the text box, which filters the list on that
        ' text.
        Me.Text = cbx.Text
    End Sub
End Class
