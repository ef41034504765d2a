Option Compare Text
Imports System.ComponentModel
''' <summary>
''' TextBox that shows DataSource items whose display text matches the typed text in a sibling
''' ListBox. Option Compare Text makes the string comparisons case-insensitive.
''' </summary>
Public Class TextBoxList
    Inherits TextBox

    Private WithEvents Lista As New ListBox
    Public Property DisplayMember() As String
        Get
            Return Lista.DisplayMember
        End Get
        Set(value As String)
            Lista.DisplayMember = value
        End Set
    End Property
    Public Property ValueMember() As String
        Get
            Return Lista.ValueMember
        End Get
        Set(value As String)
            Lista.ValueMember = value
        End Set
    End Property
    Private _idSeleccionado As Integer
    ''' <summary>
    ''' A value of 0 means nothing is chosen, and it reopens suggestions on typing.
    ''' </summary>
    Public Property SelectedValue() As Integer
        Get
            Return _idSeleccionado
        End Get

        Set(value As Integer)
            _idSeleccionado = value
        End Set
    End Property
    Public ReadOnly Property SelectedItem() As Object
        Get
            ' Values of 0 or less never look up an item; the item is found by reflecting on the
            ' ValueMember property.
            If SelectedValue > 0 Then
                Dim listaItemsSeleccionados = From o As Object In DataSource Where o.GetType.GetProperty(Lista.ValueMember).GetValue(o) = SelectedValue
                If listaItemsSeleccionados.Count > 0 Then Return listaItemsSeleccionados.First
            End If
            Return Nothing
        End Get
    End Property
    Private _DataSource As Object
    Public Property DataSource() As Object
        Get
            Return _DataSource
        End Get
        Set(value As Object)
            Lista.DataSource = value
            ' The full source is kept here because Lista.DataSource is replaced by the filtered
            ' matches while typing.
            _DataSource = value
        End Set
    End Property
    Private _ListHeight As Integer = 118
    Public Property ListHeight As Integer
        Get
            Return _ListHeight
        End Get
        Set(value As Integer)
            _ListHeight = value
        End Set
    End Property
    Public Property DroppedDown As Boolean
        Get
            Return Lista.Visible
        End Get
        Set(value As Boolean)
            Lista.Visible = value
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
        IniciarLista()
    End Sub
    Public Sub IniciarLista()
        Lista = New ListBox
        With Lista
            .Height = 40
            .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            .FormattingEnabled = True
            .Location = New Point(Me.Location.X, Me.Location.Y + Me.Height)
            ' Height is the box height plus ListHeight, e.g. 20 + 118 = 138. This overrides the
            ' Height of 40 set above.
            .Size = New Size(Me.Size.Width, Me.Size.Height + ListHeight)
            .Visible = False
            AddHandler .Click, AddressOf Lista_Click
            AddHandler .KeyDown, AddressOf Lista_KeyDown
        End With
        ' Without a parent yet, OnLocationChanged adds the list later.
        If Me.Parent IsNot Nothing Then
            Me.Parent.Controls.Add(Lista)
        End If
    End Sub
    Private Sub Lista_Click(sender As Object, e As EventArgs)
        SeleccionarElemento()
    End Sub
    Private Sub Lista_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            SeleccionarElemento()
        ElseIf e.KeyCode = Keys.Escape Then
            Lista.Visible = False
        End If
    End Sub
    Private Sub SeleccionarElemento()
        With Lista
            .Visible = False
            ' SelectedValue must be set before Text, so the TextChanged raised next sees a
            ' selection and keeps the list closed.
            SelectedValue = .SelectedValue
            Text = .Text
            Me.SelectNextControl(Me, True, False, False, False)
        End With
    End Sub
    Protected Overrides Sub OnLeave(e As EventArgs)
        ' Leaving for the list keeps it open so a click can still choose.
        If Not Lista.Focused Then
            Lista.Visible = False
        End If
    End Sub
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Enter And Lista.Items.Count > 0 Then
            SeleccionarElemento()
            Exit Sub
        End If
        ' Down hands focus to the first suggestion.
        If e.KeyCode = Keys.Down And Lista.Items.Count > 0 Then
            Lista.SelectedIndex = 0
            Lista.Focus()
            Lista.BringToFront()
        End If
    End Sub
    Protected Overrides Sub OnLocationChanged(e As EventArgs)
        If Lista.Parent Is Nothing AndAlso Me.Parent IsNot Nothing Then
            Me.Parent.Controls.Add(Lista)
            Lista.Location = New Point(Me.Location.X, Me.Location.Y + Me.Height)
        End If
        MyBase.OnLocationChanged(e)
    End Sub
    Protected Overrides Sub OnTextChanged(e As EventArgs)

        If DataSource IsNot Nothing And Text.Length > 0 Then
            If SelectedValue = 0 Then
                Lista.Visible = True
                Dim listaCoincidencias = From o As Object In DataSource Where ContienePalabras(o.GetType.GetProperty(Lista.DisplayMember).GetValue(o), Text)
                If listaCoincidencias.Count > 0 Then
                    Lista.DataSource = listaCoincidencias.ToList
                    ' The list width fits the longest item text plus 30 px, e.g. a measured 170
                    ' gives 200.
                    Dim ordListaCoincidencias = (From descripcion In (From i As Object In Lista.Items Select Lista.GetItemText(i)) Order By descripcion.Length Descending)
                    If ordListaCoincidencias.Count > 0 Then
                        Dim masLargo As String = ordListaCoincidencias.First
                        'Longitud de un texto
                        Dim g As Graphics = Graphics.FromImage(New Bitmap(1, 1))
                        Dim si As SizeF = g.MeasureString(masLargo, Lista.Font)
                        Lista.Width = si.Width + 30
                    End If
                Else
                End If
                Lista.BringToFront()
            End If

        Else
            ' Clearing the text or having no source drops the selection.
            SelectedValue = 0
            Lista.Visible = False
        End If
        MyBase.OnTextChanged(e)
    End Sub
End Class
