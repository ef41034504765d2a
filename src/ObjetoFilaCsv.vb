''' <summary>
''' Holds one CSV cell: its column order, row order, column name and text value. Clone returns a new
''' instance carrying the same four values.
''' </summary>
Public Class ObjetoFilaCsv
    Public Property columnaOrden As Integer
    Public Property filaOrden As Integer
    Public Property columnaNombre As String
    Public Property valor As String

    Public Function Clone() As ObjetoFilaCsv
        Dim rta As New ObjetoFilaCsv
        With rta
            .columnaNombre = columnaNombre
            .columnaOrden = columnaOrden
            .filaOrden = filaOrden
            .valor = valor
        End With
        Return rta
    End Function
End Class
