''' <summary>
''' Shared helpers read, write and delete string values under the current-user or local-machine
''' hive, chosen by RegistrySection. Each value helper opens the subkey, acts, and closes it within
''' the same call, so no key handle outlives a call. The class is MustInherit and has only shared
''' members, so callers use it without an instance.
''' </summary>
Public MustInherit Class RegistryAdapter

    Public Enum RegistrySection
        LocalMachine = 0
        CurrentUser = 1
    End Enum

    Public Shared Function GetValue(ByVal Section As RegistrySection, ByVal Key As String, ByVal Item As String, Optional ByVal DefaultValue As String = "") As String
        Dim RegKey As Microsoft.Win32.RegistryKey
        Select Case Section
            Case RegistrySection.CurrentUser
                RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Key)
            Case RegistrySection.LocalMachine
                RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key)
            ' Any Section value other than the two named falls back to LocalMachine.
            Case Else
                RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key)
        End Select
        ' OpenSubKey returns Nothing for a missing key, so a missing key and a missing item both
        ' yield DefaultValue.
        If RegKey Is Nothing Then Return DefaultValue
        ' CStr turns a non-string registry value into text. For example, a DWORD of 5 returns "5".
        Dim ReturnValue As String = CStr(RegKey.GetValue(Item, DefaultValue))
        RegKey.Close()
        Return ReturnValue
    End Function

    Public Shared Sub SetValue(ByVal Section As RegistrySection, ByVal Key As String, ByVal Item As String, ByVal Value As String)
        Dim RegKey As Microsoft.Win32.RegistryKey
        Select Case Section
            Case RegistrySection.CurrentUser
                ' CreateSubKey opens the key for writing and creates any missing part of the path
                ' first.
                RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Key)
            Case RegistrySection.LocalMachine
                RegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Key)
            Case Else
                RegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Key)
        End Select
        RegKey.SetValue(Item, Value)
        RegKey.Close()
    End Sub

    Public Shared Sub DeleteValue(ByVal Section As RegistrySection, ByVal Key As String, ByVal Item As String)
        Dim RegKey As Microsoft.Win32.RegistryKey
        Select Case Section
            Case RegistrySection.CurrentUser
                ' True opens the key writable, which DeleteValue needs. A missing key leaves
                ' RegKey Nothing, so the next call throws.
                RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Key, True)
            Case RegistrySection.LocalMachine
                RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key, True)
            Case Else
                RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key, True)
        End Select
        RegKey.DeleteValue(Item)
        RegKey.Close()
    End Sub

    Public Shared Sub DeleteTree(ByVal Section As RegistrySection, ByVal Key As String)
        ' Unlike the other helpers, a Section value outside the two named does nothing here.
        Select Case Section
            Case RegistrySection.CurrentUser
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Key)
            Case RegistrySection.LocalMachine
                Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(Key)
        End Select
    End Sub

End Class
