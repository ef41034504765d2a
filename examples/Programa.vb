''' <summary>
''' Asks for a confirmation with FrmConfirmar and prints the button pressed and the "remember" box.
''' </summary>
Module Programa
    Sub Main()
        Dim frm As New modFunciones.FrmConfirmar("¿Desea guardar los cambios?", "Factura A 0001-00000123",
                                                 MessageBoxButtons.YesNoCancel, verChkRecordar:=True)
        Dim respuesta = frm.ShowDialog()
        Console.WriteLine("Respuesta: " & respuesta.ToString())
        Console.WriteLine("Recordar: " & frm.Tag.ToString())
    End Sub
End Module
