' Holds the registry key path, value names and trial length used by the registration code, plus
' shared mutable state; UserRegistryRoot starts as HKEY_CURRENT_USER.
Imports W8MPCL
Namespace Global.App.Support
Friend Module RegistryKeys
    Public CachedValue As String
    Public Const WindowsVersionKeyPath As String = "Software\Microsoft\Windows NT\CurrentVersion\Windows"
    Public Const ExpiredValueName As String = "ENW8MExpired"
    Public Const ThreadingNumValueName As String = "ENW8MThreadingNum"
    Public Const PasswordValueName As String = "ENW8MPWD"
    ''' <summary>
    ''' Returned as the trial length by TrialDays.GetTrialDays.
    ''' </summary>
    Public Const TrialDayCount As Byte = 20
    Public RegistryChecked As Boolean
    Public UserRegistryRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

    Public Const LicenceUserValueName As String = "Licence User"
    Public Const LicenceKeyValueName As String = "Licence Key"

End Module
End Namespace
