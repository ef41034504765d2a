''' <summary>
''' Pairs an Image with a text string as a plain data holder.
''' </summary>
Public Class ImageHelp
    Public Property Imagen As Image
    Public Property Texto As String
End Class
