Imports System.Windows.Forms

''' <summary>
''' Borderless confirmation dialog. The clicked button's DialogResult becomes the form's result.
''' </summary>
Public Class FrmConfirmar
   Private mensaje As String
   Private textoAResaltar As String
   Private botones As MessageBoxButtons
   Private botonDefecto As MessageBoxDefaultButton
   Private centarEnMouse As Boolean
   Private locationDef As Point
   Private textoBoton1, textoBoton2, textoBoton3

   Private mostrarchkRecordar As Boolean
   Private valorCheck As Boolean

   Public Sub New(mensaje As String, Optional textoAResaltar As String = "",
                  Optional botones As MessageBoxButtons = MessageBoxButtons.YesNo,
                  Optional botonDefecto As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                  Optional centarEnMouse As Boolean = True, Optional verChkRecordar As Boolean = False)

      ' Llamada necesaria para el diseñador.
      InitializeComponent()

      ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
      Me.mensaje = mensaje
      Me.textoAResaltar = textoAResaltar
      Me.botones = botones
      Me.botonDefecto = botonDefecto
      Me.centarEnMouse = centarEnMouse
      mostrarchkRecordar = verChkRecordar

   End Sub

   Public Sub New(location As Point, mensaje As String, Optional textoAResaltar As String = "",
                  Optional botones As MessageBoxButtons = MessageBoxButtons.YesNo,
                  Optional botonDefecto As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                  Optional verChkRecordar As Boolean = False)

      ' Llamada necesaria para el diseñador.
      InitializeComponent()

      ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
      Me.mensaje = mensaje
      Me.textoAResaltar = textoAResaltar
      Me.botones = botones
      Me.botonDefecto = botonDefecto
      ' This constructor never places the form at the mouse, so the given location is used.
      Me.centarEnMouse = False
      Me.locationDef = location
      mostrarchkRecordar = verChkRecordar

   End Sub

   Public Sub SetTextoBoton1(nombre As String)
      textoBoton1 = nombre
   End Sub

   Public Sub SetTextoBoton2(nombre As String)
      textoBoton2 = nombre
   End Sub

   Public Sub SetTextoBoton3(nombre As String)
      textoBoton3 = nombre
   End Sub

   Public Sub SetColorResaltar(unColor As Color)
      lblResaltar.ForeColor = unColor
   End Sub

   ''' <summary>
   ''' All settings are applied on Load, so SetTextoBoton* must be called before the form is shown.
   ''' </summary>
   Private Sub FrmConfirmar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      AdecuarControles()
   End Sub

   Private Sub AdecuarControles()
      Me.lblMensaje.Text = mensaje
      Me.lblResaltar.Text = textoAResaltar
      ' Without highlighted text, the message label grows by the highlight label's height (34 + 65
      ' = 99 px) to use its space.
      If textoAResaltar.Trim.Length = 0 Then
         Me.lblMensaje.Height += Me.lblResaltar.Height
      End If
      Me.ckbRecordar.Visible = mostrarchkRecordar
      'Configurar botones
      Select Case botones
         Case MessageBoxButtons.OK
            btn1.Text = "Aceptar"
            btn1.DialogResult = DialogResult.OK
            ' Unused buttons are collapsed by giving their column 0% width. With 100/0/0, btn1
            ' takes the whole row.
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

      ' Custom captions are applied after the preset texts so they replace them. Blank or unset
      ' captions keep the preset text.
      If Not String.IsNullOrWhiteSpace(textoBoton1) Then btn1.Text = textoBoton1
      If Not String.IsNullOrWhiteSpace(textoBoton2) Then btn2.Text = textoBoton2
      If Not String.IsNullOrWhiteSpace(textoBoton3) Then btn3.Text = textoBoton3

      'Configurar botonDefecto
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

      'Establecer ubicación del form
      If centarEnMouse Then
         ' Location is honoured only with Manual start position.
         Me.StartPosition = FormStartPosition.Manual
         Me.Location = New Point(MousePosition.X, MousePosition.Y)
      ElseIf locationDef <> New Point Then
         Me.StartPosition = FormStartPosition.Manual
         Me.Location = locationDef
      End If

   End Sub

   Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn1.Click, btn2.Click, btn3.Click
      Me.DialogResult = CType(sender, Button).DialogResult
      ' Tag carries the "remember" checkbox state as a Boolean, for the caller to read after the
      ' dialog closes.
      Me.Tag = ckbRecordar.Checked
      Me.Close()
   End Sub

   Private Sub FrmConfirmar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
      Select Case e.KeyCode
         Case Keys.Enter
            ' Enter always triggers btn1, whatever the default button is. This works because
            ' KeyPreview is on.
            Me.btn_Click(btn1, e)
         Case Keys.Escape
            ' Escape prefers btn3, then btn2, then btn1.
            If btn3.Visible Then
               Me.btn_Click(btn3, e)
            ElseIf btn2.Visible Then
               Me.btn_Click(btn2, e)
            Else
               Me.btn_Click(btn1, e)
            End If
      End Select
   End Sub

End Class
