Imports Microsoft.Win32
''' <summary>
''' The registry. The first argument of each member is the hive: 4 is HKEY_LOCAL_MACHINE, 2 is
''' HKEY_CURRENT_USER.
''' </summary>
Public Module myRegister
    Private Function Hive(ByVal Code As Integer) As RegistryKey
        Return If(Code = 4, Registry.LocalMachine, Registry.CurrentUser)
    End Function

    ''' <summary>
    ''' The value as text, or Default when the key or the value is missing.
    ''' </summary>
    Public Function QueryRegValue(ByVal Code As Integer, ByVal Key As String, ByVal Name As String, ByVal [Default] As String) As String
        Using RegKey As RegistryKey = Hive(Code).OpenSubKey(Key)
            If RegKey Is Nothing Then Return [Default]
            Return CStr(RegKey.GetValue(Name, [Default]))
        End Using
    End Function

    ''' <summary>
    ''' The names of the subkeys; empty for a missing key.
    ''' </summary>
    Public Function QueryRegKeys(ByVal Code As Integer, ByVal Key As String) As String()
        Using RegKey As RegistryKey = Hive(Code).OpenSubKey(Key)
            If RegKey Is Nothing Then Return New String() {}
            Return RegKey.GetSubKeyNames
        End Using
    End Function

    Public Function DoesRegKeyExist(ByVal Code As Integer, ByVal Key As String) As Boolean
        Using RegKey As RegistryKey = Hive(Code).OpenSubKey(Key)
            Return RegKey IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Writes a string value, creating the key as needed.
    ''' </summary>
    Public Sub CreateValue(ByVal Code As Integer, ByVal Key As String, ByVal Name As String, ByVal Value As String)
        Using RegKey As RegistryKey = Hive(Code).CreateSubKey(Key)
            RegKey.SetValue(Name, Value)
        End Using
    End Sub

    ''' <summary>
    ''' Removes the key, with all its subkeys when SubKeys; a missing key is no error.
    ''' </summary>
    Public Sub DeleteRegKey(ByVal Code As Integer, ByVal Key As String, ByVal SubKeys As Boolean)
        If SubKeys Then Hive(Code).DeleteSubKeyTree(Key, False) Else Hive(Code).DeleteSubKey(Key, False)
    End Sub
End Module
