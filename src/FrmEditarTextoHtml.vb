Imports System.Windows.Forms
Imports Telerik.WinControls.RichTextEditor.UI
Imports Telerik.WinControls.UI

Public Class FrmEditarTextoHtml
	Private radRichTextEditor As Telerik.WinControls.UI.RadRichTextEditor
	Private providerHtml As New Telerik.WinForms.Documents.FormatProviders.Html.HtmlFormatProvider
	Private providerPlainText As New Telerik.WinForms.Documents.FormatProviders.Txt.TxtFormatProvider

	Public strTextoHtml As String
	Public strTextoPlano As String

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Sub New(strTextoPlano As String, Optional strTextoHtml As String = "")
		InitializeComponent()

		Me.strTextoPlano = strTextoPlano
		Me.strTextoHtml = strTextoHtml
	End Sub

	Private Sub FrmEditarTextoHtml_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		InicializarComponenteTextEditor()
		pbxInfoFormatoTexto.Image = My.Resources.info.ToBitmap

		Dim s As String = ""
		' HTML wins over plain text when both are non-blank.
		If Not String.IsNullOrWhiteSpace(strTextoHtml) Then
			s = strTextoHtml
		ElseIf Not String.IsNullOrWhiteSpace(strTextoPlano) Then
			s = strTextoPlano
		End If

		' Both sources go through the HTML importer, including plain text. With nothing to load,
		' the editor keeps its empty default document.
		If Not String.IsNullOrWhiteSpace(s) Then
			Dim provider As New Telerik.WinForms.Documents.FormatProviders.Html.HtmlFormatProvider()
			radRichTextEditor.Document = provider.Import(s)
		End If
	End Sub

	Private Sub InicializarComponenteTextEditor()
		radRichTextEditor = New RadRichTextEditor()
		radRichTextEditor.Dock = DockStyle.Fill
		radRichTextEditor.DocumentInheritsDefaultStyleSettings = True
		Me.spcPrincipal.Panel1.Controls.Add(radRichTextEditor)
		radRichTextEditor.Size = txtEditorTexto.Size
		' The rich editor takes the text box's place in the same panel.
		txtEditorTexto.Visible = False
		radRichTextEditor.ChangeParagraphSpacingAfter(0)
		radRichTextEditor.RichTextBoxElement.ChangeFontSize(Telerik.WinForms.Documents.Model.Unit.PointToDip(10))

        Dim cm As Telerik.WinControls.RichTextEditor.UI.ContextMenu = CType(CObj(radRichTextEditor.RichTextBoxElement.ContextMenu), Telerik.WinControls.RichTextEditor.UI.ContextMenu)
        AddHandler cm.Showing, AddressOf Me.ContextMenu_Showing
    End Sub

    Private Sub OnInsertarTabla(ByVal sender As Object, ByVal e As EventArgs)
		Me.radRichTextEditor.ShowInsertTableDialog()
	End Sub

	Private Sub ContextMenu_Showing(ByVal sender As System.Object, ByVal e As Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuEventArgs)
		' Showing fires on every open, so a new item and group are built each time and the option
		' appears once per menu.
		Dim insertTable As RadMenuItem = New RadMenuItem()
		insertTable.Text = "Insertar Tabla"
		AddHandler insertTable.Click, AddressOf Me.OnInsertarTabla

		Dim group As New Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroup()
		group.Add(insertTable)

		e.ContextMenuGroupCollection.Add(group)
	End Sub

	Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
		' Obtener el contenido del RadDocument y convertirlo a HTML y en texto plano.
		Dim radDoc As Telerik.WinForms.Documents.Model.RadDocument = radRichTextEditor.Document
		' On export failure the dialog stays open with no result set.
		Try
			Dim stHtml As String = providerHtml.Export(radDoc)
			Dim pPlainText As String = providerPlainText.Export(radDoc)

			' Fields and Tag change only when the exported text is not blank; otherwise they keep
			' the constructor values, yet the dialog still returns OK.
			If Not String.IsNullOrWhiteSpace(pPlainText) Then
				strTextoHtml = stHtml
				strTextoPlano = pPlainText
				Me.Tag = strTextoHtml
			End If

			Me.DialogResult = DialogResult.OK
			Me.Close()

		Catch ex As Exception
			MessageBox.Show("Ocurrio un error al intentar generar el texto en formato html.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End Try

	End Sub

	Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub
End Class
