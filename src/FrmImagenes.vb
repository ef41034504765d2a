''' <summary>
''' A modal dialog that shows a list of captioned images, paged with left and right buttons, above
''' one to three answer buttons set up like a MessageBox button set. The constructors only store the
''' list, button set, default button and placement. The Load handler then calls AdecuarControles,
''' which shows the first entry, lays out the buttons and places the form. Button clicks, Enter and
''' Escape all go through btn_Click, which copies the chosen button's DialogResult onto the form and
''' closes it. The paging handlers share ImagenSeleccionada as the index of the shown entry.
''' </summary>
Public NotInheritable Class FrmImagenes
    Private lstImageHelp As List(Of ImageHelp)
    ''' <summary>
    ''' Index into lstImageHelp of the entry on screen; Load sets it to 0 to match the First() entry
    ''' that AdecuarControles shows.
    ''' </summary>
    Private ImagenSeleccionada As Integer
    Private botones As MessageBoxButtons
    Private botonDefecto As MessageBoxDefaultButton
    Private centarEnMouse As Boolean
    ''' <summary>
    ''' Stays as the empty Point (0,0) unless the second constructor sets it, and AdecuarControles
    ''' reads (0,0) as "no location given".
    ''' </summary>
    Private locationDef As Point
    Public Sub New(ByVal titulo As String, ByVal lstImageHelp As List(Of ImageHelp), Optional ByVal botones As MessageBoxButtons = MessageBoxButtons.YesNo, Optional ByVal botonDefecto As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal centarEnMouse As Boolean = True)
        InitializeComponent()
        Me.lstImageHelp = lstImageHelp
        Me.botones = botones
        Me.botonDefecto = botonDefecto
        Me.centarEnMouse = centarEnMouse
        lblTitulo.Text = titulo
    End Sub
    Public Sub New(ByVal location As Point, ByVal titulo As String, ByVal ImageHelp As List(Of ImageHelp), Optional ByVal botones As MessageBoxButtons = MessageBoxButtons.YesNo, Optional ByVal botonDefecto As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1)
        InitializeComponent()
        lstImageHelp = ImageHelp
        Me.botones = botones
        Me.botonDefecto = botonDefecto
        ' An explicit location always replaces cursor placement, so the LOCATION block below
        ' reaches the locationDef branch.
        centarEnMouse = False
        locationDef = location
        lblTitulo.Text = titulo
    End Sub
    Private Sub FrmImagenes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdecuarControles()
        ImagenSeleccionada = 0
    End Sub
    Private Sub AdecuarControles()
        ' First() throws on an empty list, so callers must pass at least one entry.
        pbxImagen.Image = lstImageHelp.First().Imagen
        pbxImagen.SizeMode = PictureBoxSizeMode.CenterImage
        lblResaltar.Text = lstImageHelp.First().Texto
        ' Only the first entry's caption decides this, so a blank caption there gives its label
        ' height to the picture for the whole dialog.
        If lstImageHelp.First().Texto.Trim().Length = 0 Then
            pbxImagen.Height += lblResaltar.Height
        End If

        'BOTONES
        Select Case botones
            Case MessageBoxButtons.OK
                btn1.Text = "Aceptar"
                btn1.DialogResult = DialogResult.OK
                ' In each case the three column widths add up to about 100, for example 50/50/0
                ' for two buttons, and a width of 0 collapses that column.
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
                tlpBotones.ColumnStyles(0).Width = 33.3333F
                tlpBotones.ColumnStyles(1).Width = 33.3333F
                tlpBotones.ColumnStyles(2).Width = 33.3333F
        End Select
        ' A collapsed column's button is hidden as well, so Escape answers with the last one shown.
        btn2.Visible = tlpBotones.ColumnStyles(1).Width > 0
        btn3.Visible = tlpBotones.ColumnStyles(2).Width > 0

        'BOTON DEFAULT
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

        'LOCATION
        If centarEnMouse Then
            ' Location only takes effect at show time with a Manual start position; here the
            ' form's top-left corner goes at the cursor.
            StartPosition = FormStartPosition.Manual
            Location = New Point(MousePosition.X, MousePosition.Y)
        ElseIf locationDef <> New Point Then
            StartPosition = FormStartPosition.Manual
            Location = locationDef
        End If

    End Sub
    Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn3.Click, btn2.Click, btn1.Click
        ' The cast holds because only the three answer buttons raise this handler, and the key
        ' handler passes them directly.
        DialogResult = CType(sender, Button).DialogResult
        Close()
    End Sub
    Private Sub FrmImagenes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' Enter always answers with btn1, whichever button was made default.
            Case Keys.Enter
                btn_Click(btn1, e)
            Case Keys.Escape
                ' Escape takes the rightmost visible button; with OKCancel, btn3 is hidden, so
                ' btn2 answers Cancel.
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
        ' Paging right wraps around: with three entries, index 2 goes back to 0.
        If ImagenSeleccionada < lstImageHelp.Count - 1 Then
            ImagenSeleccionada += 1
        Else
            ImagenSeleccionada = 0
        End If
        pbxImagen.Image = lstImageHelp(ImagenSeleccionada).Imagen
        lblResaltar.Text = lstImageHelp(ImagenSeleccionada).Texto
    End Sub

    Private Sub btnLeft_Click(sender As Object, e As EventArgs) Handles btnLeft.Click
        ' Paging left stops at the first entry instead of wrapping, so index 0 stays 0.
        If ImagenSeleccionada > 0 Then
            ImagenSeleccionada -= 1
        Else
            ImagenSeleccionada = 0
        End If
        pbxImagen.Image = lstImageHelp(ImagenSeleccionada).Imagen
        lblResaltar.Text = lstImageHelp(ImagenSeleccionada).Texto
    End Sub
End Class
