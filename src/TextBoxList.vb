Option Compare Text

''' <summary>
''' Text box that filters DataSource by the typed text and shows matches in a list placed below
''' it.
''' </summary>
Public Class TextBoxList

#Region "componentes y propiedades"

    ''' <summary>
    ''' The list lives in the parent's Controls, not inside this box, so it can extend past the
    ''' text box.
    ''' </summary>
    Private WithEvents Lista As New ListBox

    Public Property DisplayMember As String
        Get
            Return Lista.DisplayMember
        End Get
        Set(ByVal Value As String)
            Lista.DisplayMember = Value
        End Set
    End Property

    Public Property ValueMember As String
        Get
            Return Lista.ValueMember
        End Get
        Set(ByVal Value As String)
            Lista.ValueMember = Value
        End Set
    End Property

    'item seleccionado
    Private _idSeleccionado As Int32

    ''' <summary>
    ''' Zero means nothing chosen; only while it is zero does typing show suggestions.
    ''' </summary>
    Public Property SelectedValue() As Integer
        Get
            Return _idSeleccionado
        End Get
        Set(ByVal Value As Integer)
            _idSeleccionado = Value
        End Set
    End Property

    'obtener el valor relacionado al item de la lista
    Public ReadOnly Property SelectedItem() As Object
        Get
            ' DataSource must be an IList whose items expose the ValueMember property; zero or
            ' negative returns Nothing.
            If SelectedValue > 0 Then

                Dim res =
                    (From o As Object In CType(DataSource, IList)
                     Where o.GetType.GetProperty(Lista.ValueMember).GetValue(o, Nothing) = SelectedValue)

                If res.Count > 0 Then
                    Return res.First
                End If
            End If

            Return Nothing
        End Get
    End Property


    'DataSource
    Private _DataSource As Object
    Public Property DataSource() As Object
        Get
            Return _DataSource
        End Get
        Set(ByVal Value As Object)
            ' The list is later rebound to filtered results, while _DataSource keeps the full
            ' set for each search.
            Lista.DataSource = Value
            _DataSource = Value
        End Set
    End Property

    'alto de la lista
    Public Property ListHeight As Int32 = 118

    'ver lista
    Public Property DroppedDown As Boolean
        Get
            Return Lista.Visible
        End Get
        Set(ByVal Value As Boolean)
            Lista.Visible = Value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' agregar cualquier inicialización después de la llamada a InitializeComponent().
        IniciarLista()
    End Sub

    ''' <summary>
    ''' inicializar la lista
    ''' </summary>
    Public Sub IniciarLista()
        Lista = New ListBox

        With Lista
            .Height = 40
            .Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            .FormattingEnabled = True
            ' Location here is the default at construction; OnLocationChanged sets it again
            ' once a parent exists.
            .Location = New System.Drawing.Point(Me.Location.X, Me.Location.Y + Me.Height)
            ' ListHeight is read only here, so changing it afterwards does not resize the
            ' list.
            .Size = New System.Drawing.Size(Me.Size.Width, Me.Size.Height + ListHeight)
            .Visible = False

            AddHandler .Click, AddressOf Lista_Click
            AddHandler .KeyDown, AddressOf Lista_KeyDown

            ' In the constructor Parent is normally Nothing, so adding usually happens in
            ' OnLocationChanged.
            If Me.Parent IsNot Nothing Then
                Me.Parent.Controls.Add(Lista)
            End If
        End With
    End Sub

#End Region

    Private Sub Lista_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SeleccionarElemento()
    End Sub

    Private Sub Lista_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            SeleccionarElemento()
            Exit Sub
        End If

        If e.KeyCode = Keys.Escape Then
            Lista.Visible = False
        End If
    End Sub

#Region "metodos"

    ''' <summary>
    ''' seleccionar un elemento de la lista
    ''' </summary>
    Private Sub SeleccionarElemento()
        With Lista
            .Visible = False
            ' Set before Text so the TextChanged that follows sees a nonzero value and keeps
            ' the list hidden.
            SelectedValue = CInt(.SelectedValue)
            Me.Text = .Text
            SelectNextControl(Me, True, False, False, False)
        End With
    End Sub

    ''' <summary>
    ''' sobreescribo el evento leave para que al salir del textbox se esconda el listbox
    ''' </summary>
    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        ' Down moves focus into the list, so leaving for it must not hide it.
        If Not Lista.Focused Then
            Lista.Visible = False
        End If
        MyBase.OnLeave(e)
    End Sub

    ''' <summary>
    ''' sobreescribo el evento que se dispara cuando se presiona una tecla
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Enter takes a suggestion only while the list is shown.
        If e.KeyCode = Keys.Enter And Lista.Visible And Lista.Items.Count > 0 Then
            SeleccionarElemento()
        ElseIf e.KeyCode = Keys.Down And Lista.Items.Count > 0 Then
            ' Focuses the first suggestion so arrow keys and Enter work in the list.
            Lista.SelectedIndex = 0
            Lista.Focus()
            Lista.BringToFront()
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        ' The parent check makes the list get added only once.
        If Lista.Parent Is Nothing AndAlso Me.Parent IsNot Nothing Then
            Me.Parent.Controls.Add(Lista)
            Lista.Location = New Point(Me.Location.X, Me.Location.Y + Me.Height)
        End If
        MyBase.OnLocationChanged(e)
    End Sub

    ''' <summary>
    ''' sobreescribo el evento que se dispara cuando se detecta un cambio de texto en el control
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

        If DataSource IsNot Nothing And Text.Length > 0 Then
            'si el id es cero (0) , mostrar el listbox
            If SelectedValue = 0 Then
                Lista.Visible = True

                'buscar los elementos que contengan el texto escrito
                Dim res As IEnumerable(Of Object) =
                    (From o As Object In CType(DataSource, IList)
                     Where FuncUtiles.ContienePalabras(o.GetType.GetProperty(Lista.DisplayMember).GetValue(o, Nothing), Text))

                ' With no matches, the previous suggestions stay shown.
                If res.Count > 0 Then
                    Lista.DataSource = res.ToList

                    'ajustar el ancho de la lista al elemento mas largo
                    Dim l As IEnumerable(Of String) =
                        (From i As Object In Lista.Items
                         Select CStr(Lista.GetItemText(i))).OrderByDescending(Function(descripcion) descripcion.Length)

                    If l.Count > 0 Then
                        Dim strLarget As String = l.First
                        ' A 1x1 bitmap gives a Graphics to measure text without a window
                        ' handle; a 170-pixel item gives width 200, possibly narrower than the
                        ' box.
                        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                            Dim size As SizeF = g.MeasureString(strLarget, Lista.Font)
                            Lista.Width = CInt(size.Width + 30)
                        End Using
                    End If

                End If

                'mostrar la lista hasta adelante
                Lista.BringToFront()
            End If
        Else
            'poner el valor de --seleccionar-- (0)
            SelectedValue = 0
            Lista.Visible = False
        End If


        ' Base call last so TextChanged handlers see the updated SelectedValue.
        MyBase.OnTextChanged(e)
    End Sub

#End Region

End Class
