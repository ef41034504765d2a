' Makes the drop-down's autocomplete suggestions list the shortest matches first: after the base
' filtering runs, the helper replaces the data view's comparer with one that orders items by text
' length.
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Data

Public Class CustomAutoCompleteSuggestHelper
    Inherits AutoCompleteSuggestHelper

    Public Sub New(owner As RadDropDownListElement)
        MyBase.New(owner)
    End Sub

    Public Overrides Sub ApplyFilterToDropDown(filter As String)
        MyBase.ApplyFilterToDropDown(filter)
        DropDownList.ListElement.DataLayer.DataView.Comparer = New CustomComparer
    End Sub
End Class

Public Class CustomComparer
    Implements IComparer(Of RadListDataItem)

    Public Function Compare(x As RadListDataItem, y As RadListDataItem) As Integer Implements IComparer(Of RadListDataItem).Compare
        ' Items of equal length compare as 0, so this comparer sets no order between them.
        Return x.Text.Length.CompareTo(y.Text.Length)
    End Function
End Class
