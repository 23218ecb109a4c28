Imports Microsoft.Win32

Public Class RegistryKeyRename
    ''' <summary>
    ''' Copies the value under NewValueName, into NewKeyName if given or else the same key, then
    ''' deletes the original, unless the name (in any case) and the key are unchanged and the copy
    ''' is the original itself.
    ''' </summary>
    Public Shared Function MoveValueName(ByVal MainKey As Microsoft.Win32.RegistryKey, ByVal KeyName As String, ByVal ValueName As String, ByVal NewValueName As String, Optional ByVal NewKeyName As String = "") As Boolean
        Try
            ' Open key to read its value data
            Dim oldSubKey As RegistryKey = MainKey.OpenSubKey(KeyName, True)
            ' Save key/value data & date
            Dim kval As Object = oldSubKey.GetValue(ValueName)
            ' GetValueKind throws for a missing value, and a missing key leaves oldSubKey Nothing;
            ' either way the Catch returns False before anything is written.
            Dim ktyp As RegistryValueKind = oldSubKey.GetValueKind(ValueName)

            If NewKeyName <> "" Then
                ' CreateSubKey opens NewKeyName if it already exists, so a value of the same name
                ' there is overwritten.
                Using newSubKey As RegistryKey = MainKey.CreateSubKey(NewKeyName)
                    newSubKey.SetValue(NewValueName, kval, ktyp)
                End Using
            Else
                oldSubKey.SetValue(NewValueName, kval, ktyp)
            End If

            ' Delete key 
            ' A value written over itself (the same name in any case, in the same key) is kept.
            If Not (String.Equals(NewValueName, ValueName, StringComparison.OrdinalIgnoreCase) AndAlso (NewKeyName = "" OrElse String.Equals(NewKeyName, KeyName, StringComparison.OrdinalIgnoreCase))) Then
                Call oldSubKey.DeleteValue(ValueName)
            End If
            oldSubKey.Close()

            Return True
        Catch ex As Exception
' The jump leaves the Try so every failure reaches the single Return False below.
GoTo GetFalse
        End Try
GetFalse:
        Return False
    End Function


    ''' <summary>
    ''' Same read as MoveValueName, but the key is opened read-only, the source value is kept and
    ''' the copy keeps its name.
    ''' </summary>
    Public Shared Function CopyValueName(ByVal MainKey As Microsoft.Win32.RegistryKey, ByVal KeyName As String, ByVal ValueName As String, ByVal NewKeyName As String) As Boolean
        Try
            ' Open key to read its value data
            Dim oldSubKey As RegistryKey = MainKey.OpenSubKey(KeyName)
            ' Save key/value data & date
            Dim kval As Object = oldSubKey.GetValue(ValueName)
            Dim ktyp As RegistryValueKind = oldSubKey.GetValueKind(ValueName)

            Using newSubKey As RegistryKey = MainKey.CreateSubKey(NewKeyName)
                newSubKey.SetValue(ValueName, kval, ktyp)
            End Using
            oldSubKey.Close()

            Return True
        Catch ex As Exception
GoTo GetFalse
        End Try
GetFalse:
        Return False
    End Function


    ' ##############################################################################################
    ' RenameSubKey  //  Rename or move key (e.g. HKEY_CURRENT_USERS\temp to HKEY_CURRENT_USERS\Console\temp)
    Public Shared Function RenameSubKey(ByVal MainKey As Microsoft.Win32.RegistryKey, ByVal subKeyName As String, ByVal newSubKeyName As String) As Boolean
        ' A move is a full copy followed by deleting the source tree, so both exist until the
        ' delete; newSubKeyName is relative to MainKey and may sit under another key.
        Try
            ' call existing sub key copy function
            CopyKey(MainKey, subKeyName, newSubKeyName)
            ' delete old key
            MainKey.DeleteSubKeyTree(subKeyName)
            Return True
        Catch ex As Exception
GoTo GetFalse
        End Try
' This cleanup runs outside the Try, so it has a handler of its own: the partial copy may never
' have been created, and the caller gets False either way.
GetFalse:
        ' delete the new key, since we do not need it, 
        ' it will only contain a partial copy from the failure
        Try
            MainKey.DeleteSubKeyTree(newSubKeyName)
        Catch ex As Exception
        End Try
        Return False
    End Function

    ' ##############################################################################################
    ' This function copies a reg key.  Will not work with a top level RegistryKey
    '   (i.e. HKEY_CURRENT_USER, HKEY_LOCAL_MACHINE). The subKeys and values will be passed
    '   to the new location in the registry. 
    Public Shared Function CopyKey(ByVal MainKey As Microsoft.Win32.RegistryKey, ByVal keyNameToCopy As String, ByVal newKeyName As String) As Boolean
        ' create new key in dest
        Dim destinationKey As RegistryKey = MainKey.CreateSubKey(newKeyName)
        ' open the source key (we may need to do some exception handling here)
        Dim sourceKey As RegistryKey = MainKey.OpenSubKey(keyNameToCopy)
        RecurseCopyKey(sourceKey, destinationKey)
        sourceKey.Close()
        destinationKey.Close()
        ' CopyKey has no handler, so failures propagate and it returns True only on success; a
        ' missing source makes the recursion fail on Nothing.
        Return True
    End Function

    ' ##############################################################################################
    ' This function does the actual recursive copying to the new location
    ' in the registry. It does a mini-traversal of the passed key in depth-first order,
    '  sort of.
    Private Shared Sub RecurseCopyKey( _
        ByVal sourceKey As RegistryKey, _
        ByVal destinationKey As RegistryKey)
        ' Values are copied first, keeping their kinds, then each sub-key is created or opened in
        ' the destination and filled recursively, depth first; same-named destination values are
        ' overwritten.
        Dim valueName As String
        Dim objValue As Object
        Dim valKind As RegistryValueKind

        ' copy the values
        For Each valueName In sourceKey.GetValueNames()
            ' get the value based on it's name
            objValue = sourceKey.GetValue(valueName)
            ' get the value's type (i.e. DWORD, String, etc)
            valKind = sourceKey.GetValueKind(valueName)
            ' add the name/value pair to the destination key
            destinationKey.SetValue(valueName, objValue, valKind)
        Next

        ' process the sub keys, starting the recursive call
        For Each keyName As String In sourceKey.GetSubKeyNames()
            ' open the sub key
            Dim sk1 As RegistryKey = sourceKey.OpenSubKey(keyName)
            ' create the new subkey in destination
            Dim dk1 As RegistryKey = destinationKey.CreateSubKey(keyName)
            ' the recursive call to copy sub keys and their values
            RecurseCopyKey(sk1, dk1)
            sk1.Close()
            dk1.Close()
        Next
    End Sub
End Class
