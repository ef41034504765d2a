' Locates and loads the native VirtualUI DLL once per process, so that derived classes can resolve
' its exports with GetProcAddress. The constructor loads the DLL only while the shared handle is
' still zero, using the install directory returned by GetDLLDir. GetDLLDir first reads registry
' key paths from an OEM.ini in the application directory, then tries a fixed list of machine-wide
' registry keys. Which directory value it reads depends on whether the process is 64-bit.
Option Compare Text
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text

Namespace Cybele.Thinfinity
    Public Class VirtualUILibrary
        <DllImport("kernel32.dll")> _
        Private Shared Function LoadLibrary(ByVal dllToLoad As String) As IntPtr
        End Function

        <DllImport("kernel32.dll")> _
        Protected Shared Function GetProcAddress(ByVal hModule As IntPtr, ByVal procedureName As String) As IntPtr
        End Function

        <DllImport("kernel32.dll")> _
        Private Shared Function FreeLibrary(ByVal hModule As IntPtr) As Boolean
        End Function

        <DllImport("kernel32.dll")>
        Private Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        End Function

        ''' <summary>
        ''' Shared by all instances and derived classes. It stays zero until a load succeeds, so a
        ''' failed lookup or load is retried on the next construction.
        ''' </summary>
        Protected Shared LibHandle As IntPtr = IntPtr.Zero

        Public Sub New()
            If LibHandle = IntPtr.Zero Then
                Dim DllFile As String = GetDLLDir()

                If DllFile IsNot Nothing Then
                    ' GetDLLDir returns Nothing when no key or directory value was found, and then
                    ' nothing is loaded.
                    LibHandle = LoadLibrary(DllFile + "\Thinfinity.VirtualUI.DLL")
                End If
            End If
        End Sub

        Private Shared Function GetDLLDir() As String
            Dim keyBaseDir As RegistryKey = Nothing
            Dim OemIni As String = AppDomain.CurrentDomain.BaseDirectory + "\OEM.ini"

            If File.Exists(OemIni) Then
                Dim Key32 As New StringBuilder(1024)
                Dim Key64 As New StringBuilder(1024)

                ' The empty default means a missing section or key leaves the buffer empty, which
                ' the checks below treat as not configured. Longer values are cut at the buffer
                ' capacity.
                GetPrivateProfileString("PATHS", "Key32", "", Key32, Key32.Capacity, OemIni)
                GetPrivateProfileString("PATHS", "Key64", "", Key64, Key64.Capacity, OemIni)

                If Key32.ToString <> "" Then
                    If keyBaseDir Is Nothing Then
                        Dim KeyPath As String = Key32.ToString
                        ' A leading backslash is removed so the ini value is used as a path under
                        ' LocalMachine.
                        If KeyPath.StartsWith("\") Then
                            KeyPath = KeyPath.Substring(1)
                        End If
                        keyBaseDir = Registry.LocalMachine.OpenSubKey(KeyPath, False)
                    End If
                End If

                If Key64.ToString <> "" Then
                    ' Key64 is consulted only when Key32 is empty or its key could not be opened.
                    If keyBaseDir Is Nothing Then
                        Dim KeyPath As String = Key64.ToString
                        If KeyPath.StartsWith("\") Then
                            KeyPath = KeyPath.Substring(1)
                        End If
                        keyBaseDir = Registry.LocalMachine.OpenSubKey(KeyPath, False)
                    End If
                End If
            End If

            ' Fallback order: the Dev setup first, then the regular VirtualUI setup, then the two
            ' Workspace setups. Each one tries the Wow6432Node view before the native one, and the
            ' first key that opens wins.
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Cybele Software\Setups\Thinfinity\VirtualUI\Dev", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cybele Software\Setups\Thinfinity\VirtualUI\Dev", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Cybele Software\Setups\Thinfinity\VirtualUI", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cybele Software\Setups\Thinfinity\VirtualUI", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Cybele Software\Setups\Thinfinity\Workspace", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cybele Software\Setups\Thinfinity\Workspace", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Cybele Software\Setups\Thinfinity\Workspace HyC", False)
            End If
            If keyBaseDir Is Nothing Then
                keyBaseDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cybele Software\Setups\Thinfinity\Workspace HyC", False)
            End If

            If keyBaseDir IsNot Nothing Then
                Using keyBaseDir
                    ' IntPtr.Size 8 means a 64-bit process, which needs the x64 directory. A
                    ' missing value yields Nothing, and Using closes the key after the read.
                    If IntPtr.Size = 8 Then
                        Return DirectCast(keyBaseDir.GetValue("TargetDir_x64", Nothing), String)
                    Else
                        Return DirectCast(keyBaseDir.GetValue("TargetDir_x86", Nothing), String)
                    End If
                End Using
            End If

            Return Nothing
        End Function

    End Class
End Namespace
