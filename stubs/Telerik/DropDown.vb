' Stand-in for Telerik UI for WinForms (drop-downs and their suggestions). The drop-down holds and
' shows its items and, as the user types, calls its suggestion helper's ApplyFilterToDropDown,
' whose base keeps the items that contain the typed text, in the order the view's Comparer gives.
Imports Telerik.WinControls.UI.Data

Namespace WinControls.UI

    ''' <summary>
    ''' RadDropDownList wraps a ComboBox: opening it copies the item texts from
    ''' DropDownListElement.Items, and each text change calls the element's suggestion helper, whose
    ''' filter loads the matches into the helper's own list view rather than into the ComboBox.
    ''' </summary>
    Public Enum SizingMode
        UpDownAndRightBottom
    End Enum

    Public Class RadListDataItem
        Public Sub New(text As String, Optional value As Object = Nothing)
            Me.Text = text
            Me.Value = value
        End Sub

        Public Property Text As String
        Public Property Value As Object
    End Class

    Public Class RadCheckedListDataItem
        Inherits RadListDataItem

        Public Sub New(text As String, Optional value As Object = Nothing)
            MyBase.New(text, value)
        End Sub

        Public Property Checked As Boolean
    End Class

    Public Class RadListElement
        Public ReadOnly Property DataLayer As New ListDataLayer
    End Class

    Public Class RadDropDownListElement
        Public ReadOnly Property Items As New List(Of RadListDataItem)
        Public ReadOnly Property ListElement As New RadListElement
        Public Property DropDownWidth As Integer
        Public Property AutoCompleteSuggest As AutoCompleteSuggestHelper
    End Class

    Public Class AutoCompleteSuggestHelper
        Private ReadOnly owner As RadDropDownListElement

        Public Sub New(owner As RadDropDownListElement)
            Me.owner = owner
        End Sub

        ''' <summary>The suggestion popup, whose list holds the suggested items.</summary>
        Public ReadOnly Property DropDownList As New RadDropDownListElement

        Public Overridable Sub ApplyFilterToDropDown(filter As String)
            DropDownList.ListElement.DataLayer.DataView.Cargar(
                owner.Items.Where(Function(item) item.Text IsNot Nothing AndAlso item.Text.IndexOf(filter, StringComparison.CurrentCultureIgnoreCase) >= 0))
        End Sub
    End Class

    Public Class RadDropDownList
        Inherits UserControl

        Private WithEvents editor As New ComboBox With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(editor)
            Height = editor.Height
        End Sub

        Public ReadOnly Property DropDownListElement As New RadDropDownListElement
        ''' <summary>
        ''' Only stored here; the popup is never resized by it.
        ''' </summary>
        Public Property DropDownSizingMode As SizingMode

        Public ReadOnly Property Items As List(Of RadListDataItem)
            Get
                Return DropDownListElement.Items
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return editor.Text
            End Get
            Set(value As String)
                editor.Text = value
            End Set
        End Property

        Private Sub editor_DropDown(sender As Object, e As EventArgs) Handles editor.DropDown
            editor.Items.Clear()
            editor.Items.AddRange(Items.Select(Function(i) i.Text).ToArray())
            If DropDownListElement.DropDownWidth > 0 Then editor.DropDownWidth = DropDownListElement.DropDownWidth
        End Sub

        Private Sub editor_TextChanged(sender As Object, e As EventArgs) Handles editor.TextChanged
            If DropDownListElement.AutoCompleteSuggest IsNot Nothing Then DropDownListElement.AutoCompleteSuggest.ApplyFilterToDropDown(editor.Text)
            OnTextChanged(e)
        End Sub
    End Class

    Public Class RadCheckedDropDownList
        Inherits UserControl

        ''' <summary>
        ''' Only holds its items; this stub shows no control or check boxes for them.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of RadCheckedListDataItem)
    End Class

End Namespace

Namespace WinControls.UI.Data

    Public Class ListDataLayer
        Public ReadOnly Property DataView As New ListDataView
    End Class

    ''' <summary>The items a list shows, kept in the order its Comparer gives.</summary>
    Public Class ListDataView
        Implements IEnumerable(Of RadListDataItem)

        Private items As New List(Of RadListDataItem)
        Private _comparer As IComparer(Of RadListDataItem)

        Public Property Comparer As IComparer(Of RadListDataItem)
            Get
                Return _comparer
            End Get
            Set(value As IComparer(Of RadListDataItem))
                _comparer = value
                Cargar(items.ToList())
            End Set
        End Property

        Friend Sub Cargar(nuevos As IEnumerable(Of RadListDataItem))
            items = If(_comparer Is Nothing, nuevos.ToList(), nuevos.OrderBy(Function(i) i, _comparer).ToList())
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of RadListDataItem) Implements IEnumerable(Of RadListDataItem).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumeratorObjetos() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
