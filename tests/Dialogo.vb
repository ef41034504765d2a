<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: CulturaArgentina>

''' <summary>
''' Drives forms the way a user would: shows them modally, runs the given steps once they are on
''' screen, presses keys and answers the windows they open.
''' </summary>
Public Module Dialogo
    Public Function Mostrar(form As Form, pasos As Action(Of Form)) As DialogResult
        AddHandler form.Shown, Sub() form.BeginInvoke(Sub()
                                                           Try
                                                               pasos(form)
                                                           Catch ex As Exception
                                                               If fallo Is Nothing Then fallo = ex
                                                           Finally
                                                               If form.Visible Then form.Close()
                                                           End Try
                                                       End Sub)
        Dim res = form.ShowDialog()
        ' A step that failed inside the form's message loop fails the test once the form is closed.
        Dim primero = fallo
        fallo = Nothing
        If primero IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(primero).Throw()
        Return res
    End Function

    ''' <summary>The first failure of a step run inside a form's message loop.</summary>
    Private fallo As Exception

    Public Function Control(Of T As Control)(contenedor As Control, nombre As String) As T
        Return CType(contenedor.Controls.Find(nombre, True).Single(), T)
    End Function

    ''' <summary>Raises KeyDown, then KeyUp, on the control, as a key press reaching it would.</summary>
    Public Sub Tecla(destino As Control, tecla As Keys)
        Evento(destino, "OnKeyDown", New KeyEventArgs(tecla))
        Evento(destino, "OnKeyUp", New KeyEventArgs(tecla))
    End Sub

    ''' <summary>
    ''' Moves the pointer over the control (or over the zone of it given), then works the keyboard and
    ''' mouse with xdotool, as the user does; the control's form handles what that sends.
    ''' </summary>
    Public Sub Xdotool(sobre As Control, acciones As String, Optional zona As Rectangle = Nothing)
        If zona.IsEmpty Then zona = sobre.ClientRectangle
        Dim centro = sobre.PointToScreen(New Point(zona.X + zona.Width \ 2, zona.Y + zona.Height \ 2))
        Using p = Process.Start(New ProcessStartInfo("xdotool", "mousemove " & centro.X & " " & centro.Y & " " & acciones) With {.UseShellExecute = False})
            While Not p.HasExited
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
        End Using
        For i = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>Raises the control's protected On... method, as the user's action on it would.</summary>
    Public Sub Evento(destino As Control, metodo As String, args As EventArgs)
        destino.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(destino, {args})
    End Sub

    ''' <summary>Captions of the windows answered through Responder, in order.</summary>
    Public ReadOnly Vistos As New List(Of String)

    ''' <summary>
    ''' Answers the next windows that open (dialogs, message boxes or file dialogs the code under
    ''' test shows), one step each, in order.
    ''' </summary>
    Public Sub Responder(ParamArray pasos As Action(Of Form)())
        If pasos.Length = 0 Then Return
        Dim abiertos = Application.OpenForms.Cast(Of Form).ToList()
        Dim reloj As New Timer With {.Interval = 50}
        AddHandler reloj.Tick, Sub()
                                   Dim nuevo = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not abiertos.Contains(f))
                                   If nuevo Is Nothing Then Return
                                   reloj.Dispose()
                                   Vistos.Add(nuevo.Text)
                                   Responder(pasos.Skip(1).ToArray())
                                   Try
                                       pasos(0)(nuevo)
                                   Catch ex As Exception
                                       If fallo Is Nothing Then fallo = ex
                                       nuevo.Close()
                                   End Try
                               End Sub
        reloj.Start()
    End Sub

    ''' <summary>Presses the button with that caption (a message box's OK, Yes, Cancel...).</summary>
    Public Function Pulsar(boton As String) As Action(Of Form)
        Return Sub(f) Todos(Of Button)(f).First(Function(b) b.Text = boton AndAlso b.Visible).PerformClick()
    End Function

    ''' <summary>Answers a file dialog with the given path.</summary>
    Public Function Elegir(ruta As String) As Action(Of Form)
        Return Sub(f)
                   Todos(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = ruta
                   Todos(Of Button)(f).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
               End Sub
    End Function

    Public Function Todos(Of T As Control)(contenedor As Control) As List(Of T)
        Dim lista = contenedor.Controls.OfType(Of T).ToList()
        For Each hijo As Control In contenedor.Controls
            lista.AddRange(Todos(Of T)(hijo))
        Next
        Return lista
    End Function

    Public Function Buscar(Of T As Control)(contenedor As Control) As T
        Return Todos(Of T)(contenedor).FirstOrDefault()
    End Function

    ''' <summary>Runs the steps while a plain form is on screen, as a caller's window would be.</summary>
    Public Sub EnPantalla(pasos As Action(Of Form))
        ' The export dialogs open on the desktop folder, which a user session has.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Mostrar(New Form, pasos)
    End Sub
End Module

''' <summary>
''' Runs a test in the Argentine culture the library is written for (decimal comma, Spanish month
''' names). FuncUtiles reads its separators once, so it applies to every test of the assembly.
''' </summary>
Public Class CulturaArgentina
    Inherits Xunit.Sdk.BeforeAfterTestAttribute

    Public Overrides Sub Before(metodo As Reflection.MethodInfo)
        Dim cultura As New Globalization.CultureInfo("es-AR")
        Globalization.CultureInfo.DefaultThreadCurrentCulture = cultura
        Threading.Thread.CurrentThread.CurrentCulture = cultura
    End Sub
End Class
