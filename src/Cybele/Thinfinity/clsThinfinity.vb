' Wraps managed delegates in COM-visible objects so script code can call back into .NET. JSBinding
' passes each property set (parent object and property) to its JSPropertySet delegate. JSCallback
' passes each method call (parent object and method) to its JSMethodCallback delegate. Each
' delegate is fixed at construction, and each class makes its interface the default COM interface.
Imports System.Runtime.InteropServices

Namespace Cybele.Thinfinity

    ''' <summary>
    ''' A class that implements IJSBinding for scripts
    ''' </summary>
    <ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
    <ComDefaultInterface(GetType(IJSBinding))>
    Public Class JSBinding
        Implements IJSBinding, IDisposable

        Private m_Proc As JSPropertySet

        Public Sub New(Proc As JSPropertySet)
            m_Proc = Proc
        End Sub

        ''' <summary>
        ''' The Finally block makes the base finalizer run even if Dispose throws.
        ''' </summary>
        Protected Overrides Sub Finalize()
            Try
                Dispose()
            Finally
                MyBase.Finalize()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub

#Region "IJSBinding Members"

        Public Sub [Set](Parent As IJSObject, Prop As IJSProperty) Implements IJSBinding.[Set]
            ' A Nothing delegate turns the call into a no-op instead of raising an error.
            If m_Proc IsNot Nothing Then
                m_Proc(Parent, Prop)
            End If
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' A class that implements IJSCallback for scripts
    ''' </summary>
    <ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
    <ComDefaultInterface(GetType(IJSCallback))>
    Public Class JSCallback
        Implements IJSCallback, IDisposable

        Private m_Proc As JSMethodCallback

        Public Sub New(Proc As JSMethodCallback)
            m_Proc = Proc
        End Sub

        Protected Overrides Sub Finalize()
            Try
                Dispose()
            Finally
                MyBase.Finalize()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

#Region "IJSCallback Members"

        Public Sub Callback(Parent As IJSObject, Method As IJSMethod) Implements IJSCallback.Callback
            ' As in JSBinding, with no delegate the method call is ignored.
            If m_Proc IsNot Nothing Then
                m_Proc(Parent, Method)
            End If
        End Sub

#End Region
    End Class

End Namespace
