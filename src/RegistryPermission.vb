Imports System.Management
Imports System.IO
Imports system.Text.RegularExpressions
Imports Microsoft.Win32
Imports System.Security.AccessControl
''' <summary>
''' Stateless shared helpers in which every permission change goes to an external RegOwner
''' executable, run once per step. Each method reports success only when every run it makes exits
''' with code 0.
''' </summary>
Public Class RegistryPermission
#Region "Owener"

    ''' <summary>
    ''' Picks the helper next to the application by operating-system bitness, not by this process's
    ''' bitness, so a 32-bit build on 64-bit Windows still runs RegOwner64.exe.
    ''' </summary>
    Private Shared Sub SetProcessFileName(ProcessName As Process)
        If Not Environment.Is64BitOperatingSystem Then
            ProcessName.StartInfo.FileName = Application.StartupPath & "\RegOwner86.exe"
        Else
            ProcessName.StartInfo.FileName = Application.StartupPath & "\RegOwner64.exe"
        End If
    End Sub


    ''' <summary>
    ''' Opens the key asking for the Delete right. An exception from OpenSubKey (for example a
    ''' SecurityException) returns False, and so does a missing key, which comes back as Nothing.
    ''' </summary>
    Public Shared Function CanDeleteRegistryKey(MainKey As RegistryKey, SubKey As String) As Boolean
        Dim rs As RegistryKey
        Try
            rs = MainKey.OpenSubKey(SubKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.Delete)
        Catch ex As Exception
            Return False
        End Try
        If rs Is Nothing Then Return False
        Dim rss As RegistrySecurity = rs.GetAccessControl
        rs.Close()
        ' Explicit and inherited rules are both scanned, for every account and for Allow and Deny
        ' rules alike, so a single rule mentioning FullControl or Delete is enough for True.
        For Each rule As RegistryAccessRule In rss.GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))
            ' RegistryRights is a flags enum, so ToString yields a comma list. For example, Delete
            ' combined with ReadKey gives "ReadKey, Delete", whose lowercase form contains
            ' "delete".
            If rule.RegistryRights.ToString.ToLower.Contains("fullcontrol") OrElse rule.RegistryRights.ToString.ToLower.Contains("delete") Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same check from a full path. Text without one of the three recognised hive prefixes leaves
    ''' MainKey as Nothing, and the exception this raises inside the Try below returns False.
    ''' </summary>
    Public Shared Function CanDeleteRegistryKey(RegistryKey As String) As Boolean
        Dim SubKey As String = ""
        Dim MainKey As RegistryKey = Nothing
        If RegistryKey.ToUpper.StartsWith("HKEY_CLASSES_ROOT") Then
            ' The remainder keeps the separator that followed the hive name and is uppercased,
            ' which does not change the key opened because registry names are case-insensitive;
            ' "HKEY_CURRENT_USER\Software\X" gives "\SOFTWARE\X".
            SubKey = RegistryKey.ToUpper.Replace("HKEY_CLASSES_ROOT", "")
            MainKey = Microsoft.Win32.Registry.ClassesRoot
        ElseIf RegistryKey.ToUpper.StartsWith("HKEY_CURRENT_USER") Then
            SubKey = RegistryKey.ToUpper.Replace("HKEY_CURRENT_USER", "")
            MainKey = Microsoft.Win32.Registry.CurrentUser
        ElseIf RegistryKey.ToUpper.StartsWith("HKEY_LOCAL_MACHINE") Then
            SubKey = RegistryKey.ToUpper.Replace("HKEY_LOCAL_MACHINE", "")
            MainKey = Microsoft.Win32.Registry.LocalMachine
        End If
        Dim rs As RegistryKey
        Try
            rs = MainKey.OpenSubKey(SubKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.Delete)
        Catch ex As Exception
            Return False
        End Try
        If rs Is Nothing Then Return False
        Dim rss As RegistrySecurity = rs.GetAccessControl
        rs.Close()
        For Each rule As RegistryAccessRule In rss.GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))
            If rule.RegistryRights.ToString.ToLower.Contains("fullcontrol") OrElse rule.RegistryRights.ToString.ToLower.Contains("delete") Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Turns a hive object into the hive name the helper receives. Matching is by reference against
    ''' the shared Registry fields, so any other hive, such as Users, yields "" and the built path
    ''' then starts with "\".
    ''' </summary>
    Private Shared Function ReturnSimpleKey(MainKey As RegistryKey) As String
        If MainKey Is Microsoft.Win32.Registry.ClassesRoot Then
            Return "HKEY_CLASSES_ROOT"
        ElseIf MainKey Is Microsoft.Win32.Registry.CurrentUser Then
            Return "HKEY_CURRENT_USER"
        ElseIf MainKey Is Microsoft.Win32.Registry.LocalMachine Then
            Return "HKEY_LOCAL_MACHINE"
        Else
            Return ""
        End If
    End Function
    Private Shared Function ReturnSimpleKey(RegistryKey As String) As String
        ' Finds the hive name anywhere in the text, ignoring case, and rewrites it in capitals
        ' while the rest stays lowercase. For example, "Hkey_Local_Machine\Software\Foo" becomes
        ' "HKEY_LOCAL_MACHINE\software\foo"; text with no hive name is returned unchanged.
        If RegistryKey.ToLower.Contains("HKEY_CLASSES_ROOT".ToLower) Then
            RegistryKey = RegistryKey.ToLower.Replace("HKEY_CLASSES_ROOT".ToLower, "HKEY_CLASSES_ROOT")
        ElseIf RegistryKey.ToLower.Contains("HKEY_CURRENT_USER".ToLower) Then
            RegistryKey = RegistryKey.ToLower.Replace("HKEY_CURRENT_USER".ToLower, "HKEY_CURRENT_USER")
        ElseIf RegistryKey.ToLower.Contains("HKEY_LOCAL_MACHINE".ToLower) Then
            RegistryKey = RegistryKey.ToLower.Replace("HKEY_LOCAL_MACHINE".ToLower, "HKEY_LOCAL_MACHINE")
        End If
        Return RegistryKey
    End Function
    Public Shared Function SetToAdminOwener(MainKey As RegistryKey, SubKey As String) As Boolean
        Return SetOwener("Admin", MainKey, SubKey)
    End Function
    Public Shared Function SetToAdminOwener(RegistryKey As String) As Boolean
        Return SetOwener("Admin", RegistryKey)
    End Function
    Public Shared Function SetToTrustInstallerOwener(MainKey As RegistryKey, SubKey As String) As Boolean
        Return SetOwener("TrustedInstaller", MainKey, SubKey)
    End Function
    Public Shared Function SetToTrustInstallerOwener(RegistryKey As String) As Boolean
        Return SetOwener("TrustedInstaller", RegistryKey)
    End Function
    Public Shared Function SetToSystemOwener(MainKey As RegistryKey, SubKey As String) As Boolean
        Return SetOwener("SYSTEM", MainKey, SubKey)
    End Function
    Public Shared Function SetToSystemOwener(RegistryKey As String) As Boolean
        Return SetOwener("SYSTEM", RegistryKey)
    End Function
    ''' <summary>
    ''' Joins the hive name, a backslash and SubKey, then runs the helper with -t for the target and
    ''' -o for the owner. Both are quoted so that paths and names with spaces stay single arguments.
    ''' </summary>
    Public Shared Function SetOwener(OwnerName As String, MainKey As RegistryKey, SubKey As String) As Boolean
        Try
            Dim key As String = ReturnSimpleKey(MainKey)
            Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
            SetProcessFileName(ps)
            ps.StartInfo.Arguments = "-t """ & key & "\" & SubKey & """ -o """ & OwnerName & """"
            ps.Start()
            ' Waits by spinning on HasExited while pumping Windows Forms messages. This keeps the
            ' UI responsive, but user events can run before this call returns.
            While Not ps.HasExited
                Application.DoEvents()
            End While
            ' Exit code 0 is the only success signal read from the helper; its output is not
            ' captured.
            If ps.ExitCode = 0 Then
                ps.Close()
                Return True
            Else
                ps.Close()
                Return False
            End If
        Catch ex As Exception

        End Try
        ' Reached only after an exception, for example when the helper executable is missing and
        ' Start throws.
        Return False
    End Function
    ''' <summary>
    ''' Same run as the overload above, but the full key path is passed to the helper exactly as
    ''' given, with no hive-name normalisation.
    ''' </summary>
    Public Shared Function SetOwener(OwnerName As String, RegistryKey As String) As Boolean
        Try
            Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
            SetProcessFileName(ps)
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -o """ & OwnerName & """"
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
                Return True
            Else
                ps.Close()
                Return False
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
#End Region
#Region "Change Permission"
    ''' <summary>
    ''' Ownership is set to Admin before any ACL change. If that run fails, no other step runs.
    ''' </summary>
    Public Shared Function ChangeRegistrKeyPermission(MainKey As RegistryKey, SubKey As String, Optional Deny As Boolean = False) As Boolean
        If SetToAdminOwener(MainKey, SubKey) = False Then Return False
        Dim key As String = ReturnSimpleKey(MainKey)
#Region "Add Permission For Key"
        Try
            If Not Deny Then
                Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
                SetProcessFileName(ps)
                ' Existing entries are stripped first. A second run then reasserts Admin as owner
                ' and grants it full control (:f). A failed strip skips the grant and returns
                ' False.
                If Not RemoveAllPermissions(key & "\" & SubKey) Then Exit Try
                ps.StartInfo.Arguments = "-t """ & key & "\" & SubKey & """ -o Admin -g Admin:f"
                Application.DoEvents()
                ps.Start()
                While Not ps.HasExited
                    Application.DoEvents()
                End While
                If ps.ExitCode = 0 Then
                    ps.Close()
                    Return True
                Else
                    ps.Close()
                    Return False
                End If

            Else
                ' With Deny set, permissions are only stripped and nothing is granted; the result is
                ' that of the stripping.
                Return RemoveAllPermissions(key & "\" & SubKey)
            End If
        Catch ex As Exception

        End Try
        Return False
#End Region
    End Function
    Public Shared Function ChangeRegistrKeyPermission(RegistryKey As String, Optional Deny As Boolean = False) As Boolean
        ' Capitalises the hive name once, since this text is passed unchanged to SetToAdminOwener,
        ' RemoveAllPermissions and the grant run.
        RegistryKey = ReturnSimpleKey(RegistryKey)
        If Not SetToAdminOwener(RegistryKey) Then Return False
        Try
            Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
            SetProcessFileName(ps)
            If Not Deny Then
                If Not RemoveAllPermissions(RegistryKey) Then Exit Try
                ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -o Admin -g Admin:f"
                Application.DoEvents()
                ps.Start()
                While Not ps.HasExited
                    Application.DoEvents()
                End While
                If ps.ExitCode = 0 Then
                    ps.Close()
                    Return True
                Else
                    ps.Close()
                    Return False
                End If
            Else
                Return RemoveAllPermissions(RegistryKey)
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Makes a single helper run without setting ownership first. It grants ":f" when FullControl
    ''' is True and ":r" otherwise, with the account name placed after -g and quoted with the grant,
    ''' so that a name with spaces stays one argument.
    ''' </summary>
    Public Shared Function SetUserControlPermission(AccountName As String, RegistryKey As String, FullControl As Boolean) As Boolean
        RegistryKey = ReturnSimpleKey(RegistryKey)
        Try
            Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
            SetProcessFileName(ps)
            If FullControl Then
                ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -g """ & AccountName & ":f"""
            Else
                ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -g """ & AccountName & ":r"""
            End If
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
                Return True
            Else
                ps.Close()
                Return False
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Two runs on the same Process object, "-r -d" then "-d". The second starts only if the first
    ''' exits with 0, and True needs both. The path is used as given, not normalised.
    ''' </summary>
    Public Shared Function RemoveAllPermissions(RegistryKey As String) As Boolean
        Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
        SetProcessFileName(ps)
        Try
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -r -d"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode <> 0 Then
                ps.Close()
                Return False
            End If
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -d"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
                Return True
            Else
                ps.Close()
                Return False
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Follows the RemoveAllPermissions pattern with "+d" in place of "-d": it runs "-r +d" then
    ''' "+d" and stops at the first non-zero exit code.
    ''' </summary>
    Public Shared Function RestoreKeyPermission(RegistryKey As String) As Boolean
        RegistryKey = ReturnSimpleKey(RegistryKey)
        Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
        SetProcessFileName(ps)
        Try
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -r +d"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
            Else
                ps.Close()
                Return False
            End If
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ +d"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
            Else
                ps.Close()
                Return False
            End If
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' Four runs, each with -s, in a fixed order: the "-r -d" run, ownership to the current user, a
    ''' full-control grant, then the "-d" entry. The first non-zero exit returns False and leaves
    ''' earlier steps applied.
    ''' </summary>
    Public Shared Function SetKeyReadOnly(RegistryKey As String) As Boolean
        RegistryKey = ReturnSimpleKey(RegistryKey)
        Dim UserAcount As String = Environment.UserDomainName & "\" & Environment.UserName
        Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
        SetProcessFileName(ps)
        Try
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -r -d -s"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
            Else
                ps.Close()
                Return False
            End If
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -o """ & UserAcount & """ -s"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
            Else
                ps.Close()
                Return False
            End If
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -g y:f -s"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
            Else
                ps.Close()
                Return False
            End If
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -d y -s"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
            Else
                ps.Close()
                Return False
            End If
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
#End Region
#Region "Backup Restore"
    ''' <summary>
    ''' Rcv is the mode letter appended to -s: "f" by default and "r" when Recursive is True. For
    ''' example, Recursive with perm.txt produces the argument text -sr "perm.txt" after the quoted
    ''' key.
    ''' </summary>
    Public Shared Function BackupKeyPermission(RegistryKey As String, BackupTXTFileName As String, Optional Recursive As Boolean = False) As Boolean
        RegistryKey = ReturnSimpleKey(RegistryKey)
        Dim Rcv As String = "f"
        If Recursive Then Rcv = "r"
        Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
        SetProcessFileName(ps)
        Try
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -s" & Rcv & " """ & BackupTXTFileName & """"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            ' Only exit code 0 counts as success. A non-zero code or an exception falls through to
            ' the Close and the False below.
            If ps.ExitCode = 0 Then
                ps.Close()
                Return True
            End If
        Catch ex As Exception

        End Try
        ps.Close()
        Return False
    End Function

    ''' <summary>
    ''' Reads back a file written by BackupKeyPermission: the -l mode argument ("f", or "r" to take
    ''' the sub-keys' entries too) is followed by the file name, after the normalised key. Only exit
    ''' code 0 counts as success.
    ''' </summary>
    Public Shared Function RestoreKeyPermissionFromBackup(RegistryKey As String, BackupTXTFileName As String, Optional Recursive As Boolean = False) As Boolean
        RegistryKey = ReturnSimpleKey(RegistryKey)
        Dim Rcv As String = "f"
        If Recursive Then Rcv = "r"
        Dim ps As New Process With {.StartInfo = New ProcessStartInfo With {.WindowStyle = ProcessWindowStyle.Hidden}}
        SetProcessFileName(ps)
        Try
            ps.StartInfo.Arguments = "-t """ & RegistryKey & """ -l" & Rcv & " """ & BackupTXTFileName & """"
            Application.DoEvents()
            ps.Start()
            While Not ps.HasExited
                Application.DoEvents()
            End While
            If ps.ExitCode = 0 Then
                ps.Close()
                Return True
            End If
        Catch ex As Exception

        End Try
        ps.Close()
        Return False
    End Function
#End Region
End Class
