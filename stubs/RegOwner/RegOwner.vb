' Stand-in for RegOwner64.exe / RegOwner86.exe, the registry permission tool RegistryPermission
' runs from the program's folder. Registry security is not here, so it checks that the key exists
' in the registry Microsoft.Win32.Registry reads, keeps owner and grants in a store of its own
' (AclStore) and takes only the switches RegistryPermission passes:
'   -t key   the key (required)         -o owner       set the owner
'   -g account:f|r   grant full or read -d [account]   drop the account's grant, or without one
'   +d   inherit again                                  stop inheriting
'   -r   -d / +d also on every sub-key  -s             silent
'   -sf file / -sr file   write the key's entries (with -sr, its sub-keys' too) to the file
'   -lf file / -lr file   read them back from such a file (with -lr, the sub-keys' too)
' Exit code 0 on success, 2 for a missing key, 87 for a switch it does not know.

Module RegOwner
    Const NoInherit As String = "no-inherit"

    Function Main(ByVal args() As String) As Integer
        Dim keyIndex As Integer = Array.IndexOf(args, "-t")
        If keyIndex < 0 OrElse keyIndex + 1 >= args.Length Then Return 87
        Dim keyName As String = args(keyIndex + 1)
        Dim key As RegistryKey = RegistryPath.OpenKey(keyName)
        If key Is Nothing Then
            Console.Error.WriteLine(keyName & ": key not found")
            Return 2
        End If
        Dim storeFile As String = AclStore.StoreFile("regowner.acl")
        Dim store As AclStore = AclStore.Load(storeFile)
        Dim targets As New List(Of String) From {keyName}
        If Array.IndexOf(args, "-r") >= 0 Then AddSubKeys(key, keyName, targets)
        Dim i As Integer = 0
        While i < args.Length
            Dim argument As String = If(i + 1 < args.Length, args(i + 1), "")
            Select Case args(i)
                Case "-t"
                    i += 1
                Case "-r", "-s"
                Case "-o"
                    store.Item(keyName).Owner = argument
                    i += 1
                Case "-g"
                    Dim grant() As String = argument.Split(":"c)
                    If grant.Length <> 2 OrElse (grant(1) <> "f" AndAlso grant(1) <> "r") Then Return 87
                    DropGrant(store.Item(keyName), grant(0))
                    store.Item(keyName).Entries.Add(argument)
                    i += 1
                Case "-d"
                    If argument <> "" AndAlso Not argument.StartsWith("-") AndAlso Not argument.StartsWith("+") Then
                        DropGrant(store.Item(keyName), argument)
                        i += 1
                    Else
                        For Each target As String In targets
                            If Not store.Item(target).Entries.Contains(NoInherit) Then store.Item(target).Entries.Add(NoInherit)
                        Next
                    End If
                Case "+d"
                    For Each target As String In targets
                        store.Item(target).Entries.Remove(NoInherit)
                    Next
                Case "-sf", "-sr"
                    store.Save(argument, keyName, args(i) = "-sr")
                    Return 0
                Case "-lf", "-lr"
                    For Each pair In AclStore.Load(argument).Records
                        If String.Equals(pair.Key, keyName, StringComparison.OrdinalIgnoreCase) OrElse
                            (args(i) = "-lr" AndAlso pair.Key.StartsWith(keyName & "\", StringComparison.OrdinalIgnoreCase)) Then
                            store.Records(pair.Key) = pair.Value
                        End If
                    Next
                    i += 1
                Case Else
                    Console.Error.WriteLine("Unknown switch " & args(i))
                    Return 87
            End Select
            i += 1
        End While
        store.Save(storeFile)
        Return 0
    End Function

    Sub AddSubKeys(ByVal key As RegistryKey, ByVal name As String, ByVal names As List(Of String))
        For Each subName As String In key.GetSubKeyNames()
            names.Add(name & "\" & subName)
            Using subKey As RegistryKey = key.OpenSubKey(subName)
                AddSubKeys(subKey, name & "\" & subName, names)
            End Using
        Next
    End Sub

    Sub DropGrant(ByVal record As AclRecord, ByVal account As String)
        record.Entries.RemoveAll(Function(e) e.StartsWith(account & ":", StringComparison.OrdinalIgnoreCase))
    End Sub
End Module
