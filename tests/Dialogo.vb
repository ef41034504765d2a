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

    ''' <summary>
    ''' Answers the next window that opens (a dialog, message box or file dialog the code under test
    ''' shows) by running the given steps on it.
    ''' </summary>
    Public Sub Responder(pasos As Action(Of Form))
        Dim abiertos = Application.OpenForms.Cast(Of Form).ToList()
        Dim reloj As New Timer With {.Interval = 50}
        AddHandler reloj.Tick, Sub()
                                   Dim nuevo = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not abiertos.Contains(f))
                                   If nuevo Is Nothing Then Return
                                   reloj.Dispose()
                                   pasos(nuevo)
                               End Sub
        reloj.Start()
    End Sub

    Public Function Buscar(Of T As Control)(contenedor As Control) As T
        For Each hijo As Control In contenedor.Controls
            Dim hallado = If(TypeOf hijo Is T, CType(hijo, T), Buscar(Of T)(hijo))
            If hallado IsNot Nothing Then Return hallado
        Next
        Return Nothing
    End Function
End Module
