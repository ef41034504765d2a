'----------------------------------------------------------------------------------------
'	Componente	:	FrmConfirmar
'	Descripción	:	Formulario modal para confirmar una elección del usuario equivalente al MsgBox
'----------------------------------------------------------------------------------------
Public Class FrmConfirmar
    ''' <summary>
    ''' These fields hold the constructor arguments until Load, when AdecuarControles copies them
    ''' onto the controls. Changing them after the form is shown has no effect.
    ''' </summary>
    Private mensaje As String
    Private textoAResaltar As String
    Private botones As MessageBoxButtons
    Private botonDefecto As MessageBoxDefaultButton
    Private centarEnMouse As Boolean
    Private locationDef As Point
    ''' <summary>
    ''' These are optional caption overrides for the three buttons, set through SetTextoBoton1,
    ''' SetTextoBoton2 and SetTextoBoton3. While they are empty, the captions chosen from botones
    ''' are kept.
    ''' </summary>
    Private textoBoton1
    Private textoBoton2
    Private textoBoton3
    ''' <summary>
    ''' This decides whether the remember checkbox is shown. Its checked state is copied to Tag when
    ''' a button closes the form.
    ''' </summary>
    Private mostrarchkRecordar As Boolean
    Private valorCheck As Boolean

    ''' <summary>
    ''' With centarEnMouse left True, the form opens with its top-left corner at the cursor. With it
    ''' False, locationDef stays empty, so the start position set in the designer is kept.
    ''' </summary>
    Public Sub New(ByVal mensaje As String, Optional ByVal textoAResaltar As String = "", _
                   Optional ByVal botones As MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.YesNo, _
                   Optional ByVal botonDefecto As Windows.Forms.MessageBoxDefaultButton = Windows.Forms.MessageBoxDefaultButton.Button1, _
                   Optional ByVal centarEnMouse As Boolean = True, _
                   Optional ByVal verChkRecordar As Boolean = False)


        InitializeComponent()

        Me.mensaje = mensaje
        Me.textoAResaltar = textoAResaltar
        Me.botones = botones
        Me.botonDefecto = botonDefecto
        Me.centarEnMouse = centarEnMouse
        mostrarchkRecordar = verChkRecordar
    End Sub

    ''' <summary>
    ''' This fixes the form at a given screen point. Mouse placement is switched off so that
    ''' AdecuarControles uses locationDef instead.
    ''' </summary>
    Public Sub New(ByVal location As Point, ByVal mensaje As String, Optional ByVal textoAResaltar As String = "", _
                   Optional ByVal botones As MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.YesNo, _
                   Optional ByVal botonDefecto As Windows.Forms.MessageBoxDefaultButton = Windows.Forms.MessageBoxDefaultButton.Button1, _
                   Optional ByVal verChkRecordar As Boolean = False)

        InitializeComponent()

        Me.mensaje = mensaje
        Me.textoAResaltar = textoAResaltar
        Me.botones = botones
        Me.botonDefecto = botonDefecto

        Me.centarEnMouse = False
        Me.locationDef = location

        mostrarchkRecordar = verChkRecordar
    End Sub

    ''' <summary>
    ''' Call this before the form loads, because captions are applied only once in AdecuarControles.
    ''' Only the caption changes; the button still returns the DialogResult chosen from botones.
    ''' </summary>
    Public Sub SetTextoBoton1(nombre As String) 'para que en lugar de "Sí" diga hola o lo que quiera el usuario
        textoBoton1 = nombre
    End Sub
    Public Sub SetTextoBoton2(nombre As String) 'para que en lugar de "No" diga hola o lo que quiera el usuario
        textoBoton2 = nombre
    End Sub
    Public Sub SetTextoBoton3(nombre As String) 'para que en lugar de "Cancelar" diga hola o lo que quiera el usuario
        textoBoton3 = nombre
    End Sub

    ''' <summary>
    ''' This takes effect at once, even after the form is shown, because it writes straight to the
    ''' label built by InitializeComponent.
    ''' </summary>
    Public Sub SetColorResaltar(ByVal unColor As Color)
        lblResaltar.ForeColor = unColor
    End Sub

    Private Sub FrmConfirmar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdecuarControles()
    End Sub

    ''' <summary>
    ''' This runs once on Load. It fills the labels, picks captions, results and column widths from
    ''' botones, and applies the caption overrides. It then marks the default button and places the
    ''' form, in that order.
    ''' </summary>
    Private Sub AdecuarControles()
        lblMensaje.Text = mensaje
        lblResaltar.Text = textoAResaltar

        ' With no highlight text, the message label grows by the highlight label's height and
        ' takes over its space.
        If textoAResaltar.Trim.Length = 0 Then
            lblMensaje.Height += lblResaltar.Height
        End If

        ckbRecordar.Visible = mostrarchkRecordar

        ' Each case sets the captions and results of the buttons it uses and splits the button row
        ' by percentage. Unused columns get width 0; for example, OKCancel gives 50/50/0 and
        ' YesNoCancel gives about 33 each.
        Select Case botones
            Case System.Windows.Forms.MessageBoxButtons.OK
                btn1.Text = "Aceptar"

                btn1.DialogResult = System.Windows.Forms.DialogResult.OK

                tlpBotones.ColumnStyles.Item(0).Width = 100
                tlpBotones.ColumnStyles.Item(1).Width = 0
                tlpBotones.ColumnStyles.Item(2).Width = 0
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                btn1.Text = "Aceptar"
                btn2.Text = "Cancelar"

                btn1.DialogResult = System.Windows.Forms.DialogResult.OK
                btn2.DialogResult = System.Windows.Forms.DialogResult.Cancel

                tlpBotones.ColumnStyles.Item(0).Width = 50
                tlpBotones.ColumnStyles.Item(1).Width = 50
                tlpBotones.ColumnStyles.Item(2).Width = 0
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
                btn1.Text = "Reintentar"
                btn2.Text = "Cancelar"

                btn1.DialogResult = System.Windows.Forms.DialogResult.Retry
                btn2.DialogResult = System.Windows.Forms.DialogResult.Cancel

                tlpBotones.ColumnStyles.Item(0).Width = 50
                tlpBotones.ColumnStyles.Item(1).Width = 50
                tlpBotones.ColumnStyles.Item(2).Width = 0
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                btn1.Text = "Sí"
                btn2.Text = "No"

                btn1.DialogResult = System.Windows.Forms.DialogResult.Yes
                btn2.DialogResult = System.Windows.Forms.DialogResult.No

                tlpBotones.ColumnStyles.Item(0).Width = 50
                tlpBotones.ColumnStyles.Item(1).Width = 50
                tlpBotones.ColumnStyles.Item(2).Width = 0
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                btn1.Text = "Sí"
                btn2.Text = "No"
                btn3.Text = "Cancelar"

                btn1.DialogResult = System.Windows.Forms.DialogResult.Yes
                btn2.DialogResult = System.Windows.Forms.DialogResult.No
                btn3.DialogResult = System.Windows.Forms.DialogResult.Cancel

                tlpBotones.ColumnStyles.Item(0).Width = 33.3333F
                tlpBotones.ColumnStyles.Item(1).Width = 33.3333F
                tlpBotones.ColumnStyles.Item(2).Width = 33.3333F
        End Select
        ' A collapsed column's button is hidden as well, so Escape answers with the last one shown.
        btn2.Visible = tlpBotones.ColumnStyles.Item(1).Width > 0
        btn3.Visible = tlpBotones.ColumnStyles.Item(2).Width > 0


        ' The overrides run after the Select, so they replace the standard captions.
        ' Whitespace-only text keeps the standard caption.
        If Not String.IsNullOrWhiteSpace(textoBoton1) Then
            btn1.Text = CStr(textoBoton1)
        End If

        If Not String.IsNullOrWhiteSpace(textoBoton2) Then
            btn2.Text = CStr(textoBoton2)
        End If

        If Not String.IsNullOrWhiteSpace(textoBoton3) Then
            btn3.Text = CStr(textoBoton3)
        End If

        ' NotifyDefault draws the chosen button as the default, and Select gives it focus.
        Select Case botonDefecto
            Case System.Windows.Forms.MessageBoxDefaultButton.Button1
                btn1.NotifyDefault(True)
                btn1.Select()
            Case System.Windows.Forms.MessageBoxDefaultButton.Button2
                btn2.NotifyDefault(True)
                btn2.Select()
            Case System.Windows.Forms.MessageBoxDefaultButton.Button3
                btn3.NotifyDefault(True)
                btn3.Select()
        End Select

        ' The cursor position becomes the form's top-left corner, not its centre. With the cursor
        ' at (400, 300), the form opens at (400, 300).
        If centarEnMouse Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New System.Drawing.Point(Windows.Forms.Control.MousePosition.X, _
                                                   Windows.Forms.Control.MousePosition.Y)
        Else
            ' A Point compared with Nothing is tested against (0, 0). A location of exactly (0, 0)
            ' therefore leaves the start position unchanged.
            If Not locationDef = Nothing Then
                Me.StartPosition = FormStartPosition.Manual
                Me.Location = locationDef
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler is shared by all three buttons and by the key handler below. It copies the
    ''' clicked button's DialogResult to the form and stores the checkbox state as a Boolean in Tag,
    ''' where it can be read after the dialog closes.
    ''' </summary>
    Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn3.Click, btn2.Click, btn1.Click
        Me.DialogResult = DirectCast(sender, Button).DialogResult
        Me.Tag = ckbRecordar.Checked
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter always answers with btn1's result, whichever default button was set. Escape picks the
    ''' rightmost visible button: Cancel for YesNoCancel and OKCancel, No for YesNo, OK for OK.
    ''' </summary>
    Private Sub FrmConfirmar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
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
End Class
