Imports Microsoft.Win32

''' <summary>
''' Reads and writes DWORD values. DefaultValue is what a missing key or value reads as, so
''' writing it removes the stored value instead of keeping a copy of the default.
''' </summary>
Public Class MyClsREG_DWORD
    Public Shared Function GetRegValue(ByVal RootKey As RegistryKey, ByVal KeyPath As String, ByVal ValueName As String, ByVal DefaultValue As Integer) As Integer
        Try
            Using rk As RegistryKey = RootKey.OpenSubKey(KeyPath)
                If rk IsNot Nothing Then Return CInt(rk.GetValue(ValueName, DefaultValue))
            End Using
        Catch ex As Exception
        End Try
        Return DefaultValue
    End Function

    Public Shared Function SetRegValue(ByVal RootKey As RegistryKey, ByVal KeyPath As String, ByVal ValueName As String, ByVal Value As Integer, ByVal DefaultValue As Integer) As Boolean
        Try
            Using rk As RegistryKey = RootKey.CreateSubKey(KeyPath)
                If Value = DefaultValue Then
                    rk.DeleteValue(ValueName, False)
                Else
                    rk.SetValue(ValueName, Value, RegistryValueKind.DWord)
                End If
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
