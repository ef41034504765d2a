<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives a form the way a user would: shows it modally, runs the given steps once it is on
''' screen, and returns what ShowDialog returned.
''' </summary>
Public Module Dialogo
    Public Function Mostrar(form As Form, pasos As Action(Of Form)) As DialogResult
        AddHandler form.Shown, Sub() form.BeginInvoke(Sub()
                                                           Try
                                                               pasos(form)
                                                           Finally
                                                               If form.Visible Then form.Close()
                                                           End Try
                                                       End Sub)
        Return form.ShowDialog()
    End Function

    Public Function Control(Of T As Control)(contenedor As Control, nombre As String) As T
        Return CType(contenedor.Controls.Find(nombre, True).Single(), T)
    End Function

    ''' <summary>Raises KeyDown, then KeyUp, on the control, as a key press reaching it would.</summary>
    Public Sub Tecla(destino As Control, tecla As Keys)
        Evento(destino, "OnKeyDown", New KeyEventArgs(tecla))
        Evento(destino, "OnKeyUp", New KeyEventArgs(tecla))
    End Sub

    ''' <summary>Raises the control's protected On... method, as the user's action on it would.</summary>
    Public Sub Evento(destino As Control, metodo As String, args As EventArgs)
        destino.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(destino, {args})
    End Sub
End Module
