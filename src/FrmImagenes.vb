Public NotInheritable Class FrmImagenes
    Private lstImageHelp As List(Of ImageHelp)
    Private ImagenSeleccionada As Integer

    ' Propiedades que quizás no sea necesario considerar.
    Private botones As MessageBoxButtons
    Private botonDefecto As MessageBoxDefaultButton
    Private centarEnMouse As Boolean
    Private locationDef As Point
    Public Sub New(titulo As String, lstImageHelp As List(Of ImageHelp), Optional botones As MessageBoxButtons = MessageBoxButtons.YesNo, Optional botonDefecto As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional centarEnMouse As Boolean = True)

        InitializeComponent()

        ' Propiedades que quizás no sea necesario considerar.
        Me.lstImageHelp = lstImageHelp
        Me.botones = botones
        Me.botonDefecto = botonDefecto
        Me.centarEnMouse = centarEnMouse

        Me.lblTitulo.Text = titulo

    End Sub

    ''' <summary>
    ''' This overload never follows the mouse. The form opens at the given location.
    ''' </summary>
    Public Sub New(location As Point, titulo As String, ImageHelp As List(Of ImageHelp), Optional botones As MessageBoxButtons = MessageBoxButtons.YesNo, Optional botonDefecto As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1)

        InitializeComponent()

        ' Propiedades que quizás no sea necesario considerar.
        Me.lstImageHelp = ImageHelp
        Me.botones = botones
        Me.botonDefecto = botonDefecto
        Me.centarEnMouse = False
        Me.locationDef = location

        Me.lblTitulo.Text = titulo

    End Sub
    Private Sub FrmAdvertencia_Load(sender As Object, e As EventArgs) Handles Me.Load
        AdecuarControles()
        ImagenSeleccionada = 0

    End Sub

    Private Sub AdecuarControles()
        ' The list must hold at least one entry, because First throws on an empty list. The first
        ' entry is shown here, before any arrow is pressed.
        pbxImagen.Image = lstImageHelp.First.Imagen
        pbxImagen.SizeMode = PictureBoxSizeMode.CenterImage

        lblResaltar.Text = lstImageHelp.First.Texto
        ' When the first caption is blank, the picture grows by the caption label's height (108 at
        ' design size). This runs only on load, and the arrows do not undo it.
        If lstImageHelp.First.Texto.Trim.Length = 0 Then
            pbxImagen.Height += lblResaltar.Height
        End If

        Select Case botones
            Case MessageBoxButtons.OK
                btn1.Text = "Aceptar"
                btn1.DialogResult = DialogResult.OK

                ' Column widths are percentages. A zero-width column hides the button placed in it
                ' without changing its Visible flag.
                tlpBotones.ColumnStyles(0).Width = 100
                tlpBotones.ColumnStyles(1).Width = 0
                tlpBotones.ColumnStyles(2).Width = 0

            Case MessageBoxButtons.OKCancel
                btn1.Text = "Aceptar"
                btn2.Text = "Cancelar"
                btn1.DialogResult = DialogResult.OK
                btn2.DialogResult = DialogResult.Cancel

                tlpBotones.ColumnStyles(0).Width = 50
                tlpBotones.ColumnStyles(1).Width = 50
                tlpBotones.ColumnStyles(2).Width = 0

            Case MessageBoxButtons.RetryCancel
                btn1.Text = "Reintentar"
                btn2.Text = "Cancelar"
                btn1.DialogResult = DialogResult.Retry
                btn2.DialogResult = DialogResult.Cancel

                tlpBotones.ColumnStyles(0).Width = 50
                tlpBotones.ColumnStyles(1).Width = 50
                tlpBotones.ColumnStyles(2).Width = 0

            Case MessageBoxButtons.YesNo
                btn1.Text = "Sí"
                btn2.Text = "No"
                btn1.DialogResult = DialogResult.Yes
                btn2.DialogResult = DialogResult.No

                tlpBotones.ColumnStyles(0).Width = 50
                tlpBotones.ColumnStyles(1).Width = 50
                tlpBotones.ColumnStyles(2).Width = 0

            Case MessageBoxButtons.YesNoCancel
                btn1.Text = "Sí"
                btn2.Text = "No"
                btn3.Text = "Cancelar"
                btn1.DialogResult = DialogResult.Yes
                btn2.DialogResult = DialogResult.No
                btn3.DialogResult = DialogResult.Cancel

                tlpBotones.ColumnStyles(0).Width = 33.3333
                tlpBotones.ColumnStyles(1).Width = 33.3333
                tlpBotones.ColumnStyles(2).Width = 33.3333

        End Select

        Select Case botonDefecto
            Case MessageBoxDefaultButton.Button1
                btn1.NotifyDefault(True)
                btn1.Select()

            Case MessageBoxDefaultButton.Button2
                btn2.NotifyDefault(True)
                btn2.Select()

            Case MessageBoxDefaultButton.Button3
                btn3.NotifyDefault(True)
                btn3.Select()

        End Select

        If centarEnMouse Then
            ' Manual start position is required here. Without it, the designer's CenterScreen
            ' setting overrides Location when the form is shown.
            Me.StartPosition = FormStartPosition.Manual
            ' The form's top-left corner is placed at the pointer; the form is not centred on it.
            Me.Location = New Point(Control.MousePosition.X, Control.MousePosition.Y)
        Else
            ' Comparing with Nothing means comparing with Point.Empty. A requested location of (0,
            ' 0) therefore counts as unset, and the form stays centred on screen.
            If locationDef <> Nothing Then
                Me.StartPosition = FormStartPosition.Manual
                Me.Location = locationDef
            End If
        End If

    End Sub

    Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn1.Click, btn2.Click, btn3.Click
        Me.DialogResult = DirectCast(sender, Button).DialogResult
        Me.Close()
    End Sub

    Private Sub Advertencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            ' Enter always acts as btn1, whichever button was made the default.
            Case Keys.Enter
                ' Usar me.acceptbutton no funciona.
                btn_Click(btn1, e)

            Case Keys.Escape
                If btn3.Visible Then
                    btn_Click(btn3, e)
                ElseIf btn2.Visible Then
                    btn_Click(btn2, e)
                Else
                    btn_Click(btn1, e)
                End If

        End Select

    End Sub

    Private Sub btnRight_Click(sender As Object, e As EventArgs) Handles btnRight.Click
        ' Moving past the last entry wraps back to the first.
        If ImagenSeleccionada < lstImageHelp.Count - 1 Then
            ImagenSeleccionada += 1
        Else
            ImagenSeleccionada = 0
        End If
        pbxImagen.Image = lstImageHelp(ImagenSeleccionada).Imagen
        lblResaltar.Text = lstImageHelp(ImagenSeleccionada).Texto
    End Sub

    Private Sub btnLeft_Click(sender As Object, e As EventArgs) Handles btnLeft.Click
        ' At the first entry, moving left stays on the first entry and does not wrap to the end.
        If ImagenSeleccionada > 0 Then
            ImagenSeleccionada -= 1
        Else
            ImagenSeleccionada = 0
        End If
        pbxImagen.Image = lstImageHelp(ImagenSeleccionada).Imagen
        lblResaltar.Text = lstImageHelp(ImagenSeleccionada).Texto

    End Sub

End Class
