' Stand-in for ICASLS64.exe, the copy of Windows' icacls that FilePermission runs from
' Tools32\ and Tools64\. Windows ACLs are not here, so it keeps each path's owner and entries in a
' store of its own (AclStore) and takes only the switches FilePermission passes:
'   "path" /setowner owner | /grant[:r] "account:perm" | /deny "account:perm" | /remove:g account
'          | /reset | /save "file", each with /T and /C allowed | /restore "file" with /C alone.
' Exit code 0 on success, 2 for a path that does not exist, 87 for a switch it does not know.

Module Icacls
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then Return 87
        Dim target As String = args(0)
        If Not File.Exists(target) AndAlso Not Directory.Exists(target) Then
            Console.Error.WriteLine(target & ": The system cannot find the file specified.")
            Return 2
        End If
        Dim storeFile As String = AclStore.StoreFile("icacls.acl")
        Dim store As AclStore = AclStore.Load(storeFile)
        Dim record As AclRecord = store.Item(target)
        Dim switches As New List(Of String)
        For Each arg As String In args
            switches.Add(arg.ToLower)
        Next
        ' /save and /restore take the backup file right after them; /restore has no /T.
        Dim saveFile As String = Nothing
        If switches.Contains("/restore") AndAlso switches.Contains("/t") Then
            Console.Error.WriteLine("Invalid parameter ""/T""")
            Return 87
        End If
        Dim i As Integer = 1
        While i < switches.Count
            Dim switch As String = switches(i)
            Dim argument As String = If(i + 1 < args.Length, args(i + 1), Nothing)
            Select Case switch
                Case "/t", "/c"
                Case "/reset"
                    record.Entries.Clear()
                Case "/setowner", "/grant", "/grant:r", "/deny", "/remove:g", "/save", "/restore"
                    If argument Is Nothing Then Return 87
                    i += 1
                    Select Case switch
                        Case "/save"
                            saveFile = argument
                        Case "/restore"
                            For Each pair In AclStore.Load(argument).Records
                                store.Records(pair.Key) = pair.Value
                            Next
                        Case "/setowner"
                            record.Owner = argument
                        Case "/grant", "/deny"
                            record.Entries.Add(switch.Substring(1) & " " & argument)
                        Case "/grant:r"
                            ' Replaces the account's grants with this one.
                            RemoveGrants(record, Account(argument))
                            record.Entries.Add("grant " & argument)
                        Case "/remove:g"
                            RemoveGrants(record, argument)
                    End Select
                Case Else
                    Console.Error.WriteLine("Invalid parameter """ & args(i) & """")
                    Return 87
            End Select
            i += 1
        End While
        If saveFile IsNot Nothing Then
            store.Save(saveFile, target, switches.Contains("/t"))
        Else
            store.Save(storeFile)
        End If
        Return 0
    End Function

    Function Account(ByVal grant As String) As String
        Return grant.Substring(0, Math.Max(grant.LastIndexOf(":"c), 0))
    End Function

    Sub RemoveGrants(ByVal record As AclRecord, ByVal name As String)
        record.Entries.RemoveAll(Function(e) e.StartsWith("grant ") AndAlso String.Equals(Account(e.Substring(6)), name, StringComparison.OrdinalIgnoreCase))
    End Sub
End Module
