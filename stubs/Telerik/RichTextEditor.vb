' Stand-in for Telerik UI for WinForms (the rich-text editor, its menus, documents and format
' providers). The editor is an editable text control whose Document follows what is typed, one
' paragraph a line; the HTML provider reads HTML (or plain text) into paragraphs and tables and
' writes them back as HTML, the text provider reads and writes plain text; the right-click menu raises
' Showing and shows the groups added; ShowInsertTableDialog asks for rows and columns and puts a
' table of that size into the document. A rich-text renderer is not rebuilt beyond that.
Imports System.ComponentModel
Imports System.Net
Imports System.Text.RegularExpressions
Imports Telerik.WinForms.Documents.Model
Imports Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus

Namespace WinControls.UI

    ''' <summary>
    ''' RadRichTextEditor copies its TextBox lines into Document.Paragraphs on every edit, and
    ''' setting Document writes the paragraphs back while cargando stops that copy; the context menu
    ''' rebuilds its items from the groups that Showing handlers add, and the two format providers
    ''' turn a RadDocument into strings and back.
    ''' </summary>
    Public Class RadMenuItem
        Public Property Text As String
        Public Event Click As EventHandler

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RadRichTextEditorElement
        Private ReadOnly editor As RadRichTextEditor

        Friend Sub New(editor As RadRichTextEditor)
            Me.editor = editor
        End Sub

        Public ReadOnly Property ContextMenu As New RichTextEditor.UI.ContextMenu

        ''' <summary>Takes the size in device-independent pixels (1/96 inch).</summary>
        Public Sub ChangeFontSize(fontSize As Double)
            ' The whole control's font changes here, not the selected text's; 16 DIP becomes 12
            ' points.
            editor.Font = New Font(editor.Font.FontFamily, CSng(fontSize * 72 / 96))
        End Sub
    End Class

    Public Class RadRichTextEditor
        Inherits UserControl

        Private WithEvents texto As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
        Private _document As New RadDocument
        Private cargando As Boolean

        Public Sub New()
            RichTextBoxElement = New RadRichTextEditorElement(Me)
            texto.ContextMenuStrip = RichTextBoxElement.ContextMenu
            ' Mono's TextBox has a menu of its own, which would be shown instead.
            texto.ContextMenu = Nothing
            Controls.Add(texto)
        End Sub

        Public ReadOnly Property RichTextBoxElement As RadRichTextEditorElement
        Public Property DocumentInheritsDefaultStyleSettings As Boolean

        Public Property Document As RadDocument
            Get
                Return _document
            End Get
            Set(value As RadDocument)
                _document = value
                cargando = True
                ' Only paragraphs reach the TextBox; tables kept in the document are not shown.
                texto.Lines = value.Paragraphs.ToArray()
                cargando = False
            End Set
        End Property

        ''' <summary>Paragraph spacing only affects rendering, which this stand-in does not rebuild.</summary>
        Public Sub ChangeParagraphSpacingAfter(spacingAfter As Double)
        End Sub

        Private Sub texto_TextChanged(sender As Object, e As EventArgs) Handles texto.TextChanged
            If cargando Then Return
            _document.Paragraphs.Clear()
            If texto.TextLength > 0 Then _document.Paragraphs.AddRange(texto.Lines)
        End Sub

        Public Sub ShowInsertTableDialog()
            Using dialogo As New Form With {.Text = "Insertar tabla", .FormBorderStyle = FormBorderStyle.FixedDialog,
                                            .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(220, 100),
                                            .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False}
                Dim filas As New NumericUpDown With {.Name = "nudFilas", .Minimum = 1, .Maximum = 100, .Value = 2, .Location = New Point(100, 10)}
                Dim columnas As New NumericUpDown With {.Name = "nudColumnas", .Minimum = 1, .Maximum = 63, .Value = 2, .Location = New Point(100, 40)}
                Dim aceptar As New Button With {.Name = "btnAceptar", .Text = "Aceptar", .DialogResult = DialogResult.OK, .Location = New Point(30, 70)}
                Dim cancelar As New Button With {.Name = "btnCancelar", .Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(120, 70)}
                dialogo.Controls.AddRange({New Label With {.Text = "Filas", .Location = New Point(10, 12)}, filas,
                                           New Label With {.Text = "Columnas", .Location = New Point(10, 42)}, columnas, aceptar, cancelar})
                dialogo.AcceptButton = aceptar
                dialogo.CancelButton = cancelar
                If dialogo.ShowDialog(Me) = DialogResult.OK Then
                    ' The table goes after any earlier tables, with empty cells, rather than at
                    ' the caret as in Telerik.
                    _document.Tables.Add(New String(CInt(filas.Value) - 1, CInt(columnas.Value) - 1) {})
                End If
            End Using
        End Sub
    End Class

End Namespace

Namespace WinControls.RichTextEditor.UI

    Public Class ContextMenu
        Inherits ContextMenuStrip

        Public Event Showing As EventHandler(Of ContextMenuEventArgs)

        Protected Overrides Sub OnOpening(e As CancelEventArgs)
            Items.Clear()
            Dim args As New ContextMenuEventArgs
            RaiseEvent Showing(Me, args)
            For Each grupo In args.ContextMenuGroupCollection
                If Items.Count > 0 Then Items.Add(New ToolStripSeparator)
                For Each item In grupo
                    Dim opcion As New ToolStripMenuItem(item.Text)
                    AddHandler opcion.Click, Sub() item.PerformClick()
                    Items.Add(opcion)
                Next
            Next
            e.Cancel = Items.Count = 0
            MyBase.OnOpening(e)
        End Sub
    End Class

End Namespace

Namespace WinForms.RichTextEditor.RichTextBoxUI.Menus

    Public Class ContextMenuGroup
        Inherits List(Of WinControls.UI.RadMenuItem)
    End Class

    Public Class ContextMenuEventArgs
        Inherits EventArgs

        Public ReadOnly Property ContextMenuGroupCollection As New List(Of ContextMenuGroup)
    End Class

End Namespace

Namespace WinForms.Documents.Model

    Public Class RadDocument
        Friend ReadOnly Paragraphs As New List(Of String)
        Friend ReadOnly Tables As New List(Of String(,))
    End Class

    Public NotInheritable Class Unit
        Private Sub New()
        End Sub

        Public Shared Function PointToDip(value As Double) As Double
            Return value * 96 / 72
        End Function
    End Class

End Namespace

Namespace WinForms.Documents.FormatProviders.Html

    Public Class HtmlFormatProvider
        Private Shared ReadOnly ReTabla As New Regex("<table\b.*?</table\s*>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly ReFila As New Regex("<tr\b.*?</tr\s*>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly ReCelda As New Regex("<t[dh]\b[^>]*>(.*?)</t[dh]\s*>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly ReFinDeLinea As New Regex("<br\s*/?>|</(p|div|h[1-6]|li)\s*>", RegexOptions.IgnoreCase)
        Private Shared ReadOnly ReEtiqueta As New Regex("<(head|style|script)\b.*?</\1\s*>|<[^>]*>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Private Shared Function SoloTexto(html As String) As String
            Return WebUtility.HtmlDecode(ReEtiqueta.Replace(html, ""))
        End Function

        ''' <summary>Reads HTML into paragraphs and tables; text without tags is read one paragraph a line.</summary>
        Public Function Import(input As String) As RadDocument
            If Not ReEtiqueta.IsMatch(input) Then Return New Txt.TxtFormatProvider().Import(input)
            Dim documento As New RadDocument
            For Each tabla As Match In ReTabla.Matches(input)
                Dim filas = ReFila.Matches(tabla.Value).Cast(Of Match).Select(Function(f) ReCelda.Matches(f.Value).Cast(Of Match).Select(Function(c) SoloTexto(c.Groups(1).Value).Trim()).ToList()).ToList()
                Dim celdas(Math.Max(filas.Count, 1) - 1, Math.Max(filas.Select(Function(f) f.Count).DefaultIfEmpty(1).Max(), 1) - 1) As String
                For i = 0 To filas.Count - 1
                    For j = 0 To filas(i).Count - 1
                        celdas(i, j) = filas(i)(j)
                    Next
                Next
                documento.Tables.Add(celdas)
            Next
            Dim texto = SoloTexto(ReFinDeLinea.Replace(ReTabla.Replace(input, vbLf), vbLf))
            documento.Paragraphs.AddRange(texto.Split(ChrW(10)).Select(Function(l) l.Trim()).Where(Function(l) l.Length > 0))
            Return documento
        End Function

        Public Function Export(document As RadDocument) As String
            Dim html As New Text.StringBuilder("<html><body>")
            For Each parrafo In document.Paragraphs
                html.Append("<p>").Append(WebUtility.HtmlEncode(parrafo)).Append("</p>")
            Next
            ' All paragraphs are written before all tables, so where a table stood among the
            ' paragraphs is lost, unlike Telerik's export, which follows document order.
            For Each tabla In document.Tables
                html.Append("<table>")
                For i = 0 To tabla.GetLength(0) - 1
                    html.Append("<tr>")
                    For j = 0 To tabla.GetLength(1) - 1
                        html.Append("<td>").Append(WebUtility.HtmlEncode(tabla(i, j))).Append("</td>")
                    Next
                    html.Append("</tr>")
                Next
                html.Append("</table>")
            Next
            Return html.Append("</body></html>").ToString()
        End Function
    End Class

End Namespace

Namespace WinForms.Documents.FormatProviders.Txt

    Public Class TxtFormatProvider
        ''' <summary>Reads the text one paragraph a line, as written.</summary>
        Public Function Import(input As String) As RadDocument
            Dim documento As New RadDocument
            documento.Paragraphs.AddRange(input.Replace(vbCrLf, vbLf).Split(ChrW(10)))
            Return documento
        End Function

        Public Function Export(document As RadDocument) As String
            Dim lineas As New List(Of String)(document.Paragraphs)
            For Each tabla In document.Tables
                For i = 0 To tabla.GetLength(0) - 1
                    Dim fila = i
                    lineas.Add(String.Join(vbTab, Enumerable.Range(0, tabla.GetLength(1)).Select(Function(j) tabla(fila, j))))
                Next
            Next
            Return String.Join(Environment.NewLine, lineas)
        End Function
    End Class

End Namespace
