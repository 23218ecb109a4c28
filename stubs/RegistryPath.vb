' Shared by the regedit and RegOwner stand-ins: opens a key named by its full path, such as
' HKEY_CURRENT_USER\Software\X, in the registry that Microsoft.Win32.Registry reads here.

Public Module RegistryPath
    Public ReadOnly Hives As New Dictionary(Of String, RegistryKey)(StringComparer.OrdinalIgnoreCase) From {
        {"HKEY_CLASSES_ROOT", Registry.ClassesRoot}, {"HKEY_CURRENT_USER", Registry.CurrentUser},
        {"HKEY_LOCAL_MACHINE", Registry.LocalMachine}, {"HKEY_USERS", Registry.Users},
        {"HKEY_CURRENT_CONFIG", Registry.CurrentConfig}}

    ''' <summary>
    ''' The key, or Nothing when the hive is unknown or the key is missing. With Create, missing
    ''' keys on the way are made.
    ''' </summary>
    Public Function OpenKey(ByVal FullName As String, Optional ByVal Create As Boolean = False) As RegistryKey
        Dim parts() As String = FullName.Split(New Char() {"\"c}, 2)
        If Not Hives.ContainsKey(parts(0)) Then Return Nothing
        Dim hive As RegistryKey = Hives(parts(0))
        If parts.Length = 1 OrElse parts(1) = "" Then Return hive
        Return If(Create, hive.CreateSubKey(parts(1)), hive.OpenSubKey(parts(1), True))
    End Function
End Module
