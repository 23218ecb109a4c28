Imports App.Support

''' <summary>
''' The optional start-up password, kept as the value RegistryKeys.PasswordValueName beside the
''' trial values.
''' </summary>
Public Class DeterminePassword
    Private Shared Function StoredPassword() As String
        Using rk = RegistryKeys.UserRegistryRoot.OpenSubKey(RegistryKeys.WindowsVersionKeyPath)
            If rk Is Nothing Then Return ""
            Return rk.GetValue(RegistryKeys.PasswordValueName, "").ToString
        End Using
    End Function

    ''' <summary>
    ''' True when no password is stored; otherwise frmLogin asks for it and its verdict, left in
    ''' RegistryKeys.RegistryChecked, is returned.
    ''' </summary>
    Public Shared Function DeterminePWD() As Boolean
        If StoredPassword() = "" Then Return True
        RegistryKeys.RegistryChecked = False
        Using login As New frmLogin
            login.ShowDialog()
        End Using
        Return RegistryKeys.RegistryChecked
    End Function

    Public Shared Function PwdIsRight(ByVal Password As String) As Boolean
        Return Password = StoredPassword()
    End Function
End Class
