' Stand-in for Telerik UI for WinForms (the grid). The grid holds the columns and rows a caller
' adds; it is not drawn.
Namespace WinControls.UI

    ''' <summary>
    ''' Rows.Add stores each value under the name of the column at the same position and drops
    ''' values past the last column; nothing is drawn.
    ''' </summary>
    Public Class GridViewDataColumn
        Public Sub New(name As String, Optional headerText As String = Nothing)
            Me.Name = name
            Me.HeaderText = If(headerText, name)
        End Sub

        Public Property Name As String
        Public Property HeaderText As String
        Public Property IsVisible As Boolean = True
    End Class

    Public Class GridViewCellInfo
        Public Property Value As Object
    End Class

    Public Class GridViewRowInfo
        Private ReadOnly celdas As New Dictionary(Of String, GridViewCellInfo)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Cells(name As String) As GridViewCellInfo
            Get
                If Not celdas.ContainsKey(name) Then celdas(name) = New GridViewCellInfo
                Return celdas(name)
            End Get
        End Property
    End Class

    Public Class GridViewDataRowInfo
        Inherits GridViewRowInfo
    End Class

    Public Class GridViewRowCollection
        Inherits List(Of GridViewRowInfo)

        Private ReadOnly grilla As RadGridView

        Friend Sub New(grilla As RadGridView)
            Me.grilla = grilla
        End Sub

        ''' <summary>Adds a data row with one value per column, in column order.</summary>
        Public Overloads Function Add(ParamArray values As Object()) As GridViewDataRowInfo
            Dim fila As New GridViewDataRowInfo
            For i = 0 To Math.Min(values.Length, grilla.Columns.Count) - 1
                fila.Cells(grilla.Columns(i).Name).Value = values(i)
            Next
            MyBase.Add(fila)
            Return fila
        End Function
    End Class

    Public Class RadGridView
        Inherits Control

        Public Sub New()
            Rows = New GridViewRowCollection(Me)
        End Sub

        Public ReadOnly Property Columns As New List(Of GridViewDataColumn)
        Public ReadOnly Property Rows As GridViewRowCollection
    End Class

End Namespace
