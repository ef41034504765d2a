Imports modFunciones.Cybele.Thinfinity

Public Class ThinfinityTests
    ''' <summary>
    ''' With no members, this class compiles only because the three interfaces declare none. One
    ''' instance can therefore fill any of their roles.
    ''' </summary>
    Private Class Objeto
        Implements IJSObject, IJSProperty, IJSMethod
    End Class

    <Fact>
    Public Sub BindingYCallbackPasanLasLlamadasDelScriptASuDelegado()
        Dim padre As New Objeto, miembro As New Objeto
        Dim recibidos As New List(Of Object)
        Dim binding As IJSBinding = New JSBinding(Sub(p, prop) recibidos.AddRange({p, prop}))
        Dim callback As IJSCallback = New JSCallback(Sub(p, metodo) recibidos.AddRange({p, metodo}))
        binding.Set(padre, miembro)
        callback.Callback(miembro, padre)
        ' Both delegates receive their two arguments in call order. Set(padre, miembro) and then
        ' Callback(miembro, padre) give padre, miembro, miembro, padre.
        Assert.Equal({padre, miembro, miembro, padre}, recibidos)
    End Sub
End Class
