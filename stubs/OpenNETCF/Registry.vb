' Stand-in for the OpenNETCF.Win32 registry classes of the OpenNETCF Smart Device Framework, which no
' package registry serves. It holds only the members LooxButtonApp calls and hands each call on to
' Microsoft.Win32's registry, which Mono keeps in files.
Namespace Win32

    Public NotInheritable Class Registry
        Public Shared ReadOnly CurrentUser As New RegistryKey(Microsoft.Win32.Registry.CurrentUser)
        Public Shared ReadOnly LocalMachine As New RegistryKey(Microsoft.Win32.Registry.LocalMachine)
    End Class

    Public Class RegistryKey
        Private ReadOnly Key As Microsoft.Win32.RegistryKey

        Friend Sub New(ByVal key As Microsoft.Win32.RegistryKey)
            Me.Key = key
        End Sub

        ''' <summary>
        ''' A key that isn't there gives Nothing.
        ''' </summary>
        Private Shared Function Wrap(ByVal key As Microsoft.Win32.RegistryKey) As RegistryKey
            If key Is Nothing Then Return Nothing
            Return New RegistryKey(key)
        End Function

        Public Function OpenSubKey(ByVal name As String) As RegistryKey
            Return OpenSubKey(name, False)
        End Function
        Public Function OpenSubKey(ByVal name As String, ByVal writable As Boolean) As RegistryKey
            Return Wrap(Key.OpenSubKey(name, writable))
        End Function
        Public Function CreateSubKey(ByVal name As String) As RegistryKey
            Return Wrap(Key.CreateSubKey(name))
        End Function
        Public Function GetValue(ByVal name As String) As Object
            Return Key.GetValue(name)
        End Function
        Public Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
            Return Key.GetValue(name, defaultValue)
        End Function
        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Key.SetValue(name, value)
        End Sub
        Public Sub Close()
            Key.Close()
        End Sub
    End Class

End Namespace
