Public Class ObjetoFilaCsv
    Public Property columnaOrden As Integer
    Public Property filaOrden As Integer
    Public Property columnaNombre As String
    Public Property valor As String

    ''' <summary>
    ''' All four properties are Integer or String, so edits to the copy never touch the source.
    ''' </summary>
    Public Function Clone() As ObjetoFilaCsv
        Dim OFC As New ObjetoFilaCsv
        OFC.columnaNombre = Me.columnaNombre
        OFC.columnaOrden = Me.columnaOrden
        OFC.filaOrden = Me.filaOrden
        OFC.valor = Me.valor
        Return OFC
    End Function
End Class
