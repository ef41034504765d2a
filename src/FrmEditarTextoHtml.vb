' A modal dialog for editing text in a rich text editor that returns the result as both HTML and
' plain text. On load, the designer's text box is replaced by a rich text editor, which is then
' filled with the starting HTML or plain text given to the constructor. Each time the editor's
' context menu opens, it gains a table insertion item. Accepting exports the document through the
' two shared format providers into the public fields and Tag, then closes with OK. Cancelling
' leaves those fields as they were passed in.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.RichTextEditor
Imports Telerik.WinControls.RichTextEditor.UI
Imports Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
Imports Telerik.WinForms.Documents.Model
Imports Telerik.WinForms.Documents.FormatProviders.Html
Imports Telerik.WinForms.Documents.FormatProviders
Imports Telerik.WinForms.Documents.FormatProviders.Txt
Public Class FrmEditarTextoHtml
    ''' <summary>
    ''' Created only in InicializarComponenteTextEditor, so it stays Nothing until Load has run, and
    ''' the button handlers depend on that order.
    ''' </summary>
    Dim radRichTextEditor As RadRichTextEditor
    Dim providerHtml As New HtmlFormatProvider
    Dim providerPlainText As New TxtFormatProvider

    ''' <summary>
    ''' These act as inputs before the dialog is shown and as outputs after it closes with OK.
    ''' </summary>
    Public strTextoHtml As String
    Public strTextoPlano As String

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    Public Sub New(strTextoPlano As String, Optional strTextoHtml As String = "")
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.strTextoPlano = strTextoPlano
        Me.strTextoHtml = strTextoHtml
    End Sub

    Private Sub FrmEditarTextoHtml_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarComponenteTextEditor()
        pbxInfoFormatoTexto.Image = My.Resources.Resources.info.ToBitmap
        Dim strTextoIniciar As String = ""
        ' HTML wins over plain text when both are given. A whitespace-only value counts as empty,
        ' and if both are empty the editor opens blank.
        ' Plain text is read as text, so its lines and angle brackets stay as written.
        If Not String.IsNullOrWhiteSpace(strTextoHtml) Then
            strTextoIniciar = strTextoHtml
        ElseIf Not String.IsNullOrWhiteSpace(strTextoPlano) Then
            radRichTextEditor.Document = providerPlainText.Import(strTextoPlano)
        End If
        If Not String.IsNullOrWhiteSpace(strTextoIniciar) Then
            ' This local provider hides the field of the same name within this block.
            Dim providerHtml As New HtmlFormatProvider
            radRichTextEditor.Document = providerHtml.Import(strTextoIniciar)
        End If
    End Sub

    Private Sub InicializarComponenteTextEditor()

        radRichTextEditor = New RadRichTextEditor
        radRichTextEditor.Dock = DockStyle.Fill
        radRichTextEditor.DocumentInheritsDefaultStyleSettings = True
        spcPrincipal.Panel1.Controls.Add(radRichTextEditor)
        ' The designer text box's size is copied before the text box is hidden, leaving only the
        ' rich editor visible in the panel.
        radRichTextEditor.Size = txtEditorTexto.Size
        txtEditorTexto.Visible = False

        ' This removes the space after each paragraph and sets a 10 point font, converted to
        ' device-independent pixels because that is the unit ChangeFontSize takes.
        radRichTextEditor.ChangeParagraphSpacingAfter(0)
        radRichTextEditor.RichTextBoxElement.ChangeFontSize(Unit.PointToDip(10))

        Dim cntMenuContextual As Telerik.WinControls.RichTextEditor.UI.ContextMenu = CType(radRichTextEditor.RichTextBoxElement.ContextMenu, Telerik.WinControls.RichTextEditor.UI.ContextMenu)
        ' Showing fires on every opening of the menu, and ContextMenu_Showing extends the menu
        ' each time.
        AddHandler cntMenuContextual.Showing, AddressOf ContextMenu_Showing

    End Sub

    Private Sub OnInsertarTabla(sender As Object, e As EventArgs)

        radRichTextEditor.ShowInsertTableDialog()
    End Sub
    Private Sub ContextMenu_Showing(sender As Object, e As Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuEventArgs)

        ' A new item, handler and group are built on each Showing event, and the item opens the
        ' editor's table dialog through OnInsertarTabla.
        Dim menuItemInsertarTabla As New RadMenuItem() With {.Text = "Insertar Tabla"}
        AddHandler menuItemInsertarTabla.Click, AddressOf OnInsertarTabla

        Dim grpMenu As New Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroup
        grpMenu.Add(menuItemInsertarTabla)
        e.ContextMenuGroupCollection.Add(grpMenu)
    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim curDocument As RadDocument = radRichTextEditor.Document
        Try
            Dim TextoHtml As String = providerHtml.Export(curDocument)
            ' Both exports read the same current document, and only the plain text decides whether
            ' anything was entered, so formatting with no visible text counts as empty.
            Dim TextoPlano As String = providerPlainText.Export(curDocument)
            ' If the exported plain text is blank, strTextoHtml, strTextoPlano and Tag come back
            ' empty, so the caller can clear the text.
            If Not String.IsNullOrWhiteSpace(TextoPlano) Then
                Me.strTextoHtml = TextoHtml
                Me.strTextoPlano = TextoPlano
                ' Tag carries the HTML for callers that read the form's Tag instead of the fields.
                Me.Tag = Me.strTextoHtml
            Else
                Me.strTextoHtml = ""
                Me.strTextoPlano = ""
                Me.Tag = ""
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' The exports run before any field is assigned, so on failure the fields keep their
            ' earlier values and the dialog stays open for a retry or a cancel.
            MessageBox.Show("Ocurrio un error al intentar generar el texto en formato html.", "Atención",
                                                       MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
