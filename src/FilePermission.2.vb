''' <summary>
''' Manages access rights on files and folders, mostly by running CACLS.EXE or ICACLS.EXE from the
''' application's folder as a hidden child process. Each public method builds command lines and runs
''' them in sequence on one reused Process. Each run waits in a DoEvents loop so the UI keeps
''' pumping messages, and a non-zero exit code counts as failure. SetFileFolderReadOnly saves to
''' PermissionTXT.BAK, which RestoreFileFolderPermission later reads, so the two work as a pair.
''' CanDeleteFileFolder alone reads the ACL in-process instead of through a tool.
''' </summary>
Public Class FilePermission
    ''' <summary>
    ''' Picks the tool by OS bitness only: CACLS.EXE on 32-bit Windows, ICACLS.EXE on 64-bit. Both
    ''' must sit beside the executable, and every caller passes the same argument text to whichever
    ''' one is chosen.
    ''' </summary>
    Private Shared Sub SetCACLS_Or_ICACLS(ByVal p As Process)
        If Not Environment.Is64BitOperatingSystem Then
            p.StartInfo.FileName = Application.StartupPath + "\CACLS.EXE"
        Else
            p.StartInfo.FileName = Application.StartupPath + "\ICACLS.EXE"
        End If
    End Sub
    ''' <summary>
    ''' Has no Try block, so errors from reading the access control, such as a missing path, reach
    ''' the caller as exceptions. When no rule matches, the loop ends and the answer is False.
    ''' </summary>
    Public Shared Function CanDeleteFileFolder(ByVal FileFolderName As String) As Boolean
        Dim dSecurity As Security.AccessControl.DirectorySecurity = IO.Directory.GetAccessControl(FileFolderName, Security.AccessControl.AccessControlSections.All)
        Dim user As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        ' Checks both explicit and inherited rules, resolved to security identifiers.
        For Each fAcl As Security.AccessControl.FileSystemAccessRule In dSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' This compares the enum's text, so a rule counts only if its rights are exactly
            ' Modify plus Synchronize, or exactly FullControl. Any other combination, even a
            ' broader one, is ignored. Only rules for the current user or its groups count, and
            ' the first of them decides: a Deny rule, listed before the Allow rules, gives False.
            If ((fAcl.FileSystemRights.ToString.ToLower = "modify, synchronize") OrElse (fAcl.FileSystemRights.ToString.ToLower = "fullcontrol")) AndAlso
                (fAcl.IdentityReference.Equals(user.User) OrElse user.Groups.Contains(fAcl.IdentityReference)) Then
                Return fAcl.AccessControlType = Security.AccessControl.AccessControlType.Allow
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Grants Administrators full control recursively. Unless Deny is set, it then runs
    ''' PrepareFileFolderPermission and grants the same to SID S-1-5-32-545, the built-in Users
    ''' group. Only that last grant exiting with 0 yields True, and any exception is swallowed and
    ''' gives False.
    ''' </summary>
    Public Shared Function ChangeFilePermission(ByVal FileOrDirectoryName As String, Optional ByVal Deny As Boolean = False) As Boolean
        Dim pProc As New Process
        pProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Call SetCACLS_Or_ICACLS(pProc)

        Try

            pProc.StartInfo.Arguments = "/a """ + FileOrDirectoryName + """ Administrators:f /T "

            Application.DoEvents()
            pProc.Start()

            ' Polls instead of calling WaitForExit so the UI thread keeps processing messages
            ' while the tool runs, which also lets user input re-enter the application during the
            ' wait.
            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            ' Exit code 0 means success; Close releases the finished process before the method
            ' returns.
            If pProc.ExitCode <> 0 Then
                pProc.Close()
                Return False
            End If

            If Not Deny Then

                ' A failed preparation jumps to tryLast, which skips the Users grant and reaches
                ' the final Return False.
                If Not PrepareFileFolderPermission(FileOrDirectoryName) Then GoTo tryLast

                ' The asterisk marks the name as a SID, so the grant does not depend on the
                ' localized group name.
                pProc.StartInfo.Arguments = "/a """ + FileOrDirectoryName + """ *S-1-5-32-545:f /T"

                pProc.Start()

                While (pProc.HasExited = False)
                    Application.DoEvents()
                End While

                If pProc.ExitCode = 0 Then
                    pProc.Close()
                    Return True
                Else
                    pProc.Close()

                    Return False
                End If
            Else

                ' The Deny path ignores this result and ends at the final Return False.
                PrepareFileFolderPermission(FileOrDirectoryName)

            End If
tryLast:
        Catch ex As Exception

        End Try

        Return False
    End Function
    ''' <summary>
    ''' Runs the same argument string twice in a row on one Process. It returns True only when both
    ''' runs exit with 0, and False on the first failure or on any exception.
    ''' </summary>
    Private Shared Function PrepareFileFolderPermission(ByVal FileFolderName As String) As Boolean
        Dim pProc As New Process
        pProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Call SetCACLS_Or_ICACLS(pProc)

        Try
            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode <> 0 Then
                pProc.Close()
                Return False
            End If

            ' Start is called again on the same object after Close, which launches the tool anew
            ' with the current StartInfo.
            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
                Return True
            Else
                pProc.Close()
                Return False
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function
    ''' <summary>
    ''' Runs four tool calls in order: an edit with /r, a /g grant of R to the current user, an edit
    ''' with /d for Administrators, then a /save. It stops at the first non-zero exit, leaving the
    ''' earlier steps applied.
    ''' </summary>
    Public Shared Function SetFileFolderReadOnly(ByVal FileFolderName As String, Optional ByVal CanExcuted As Boolean = True, Optional ByVal CanDeleted As Boolean = False) As Boolean

        Dim userName As String = Environment.UserDomainName + "\" + Environment.UserName
        Dim pProc As New Process
        pProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Call SetCACLS_Or_ICACLS(pProc)


        ' With the defaults (CanExcuted True, CanDeleted False) the mask is "(OI)(CI)(RX)(X)".
        ' With both True it becomes "(OI)(CI)(RX)(X)(DE)".
        Dim permission$ = "(OI)(CI)(RX)"
        If CanExcuted Then permission += "(X)"
        If CanDeleted Then permission += "(DE)"

        Try

            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /e /r " + permission + " /T"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
            Else
                pProc.Close()
                Return False
            End If

            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /g " + userName + ":R " + permission + " /T"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
            Else
                pProc.Close()
                Return False
            End If


            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /e /d Administrators:" + permission + " /T"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
            Else
                pProc.Close()
                Return False
            End If

            ' PermissionTXT.BAK is a relative name, resolved against the current directory the
            ' tool inherits, so RestoreFileFolderPermission must run with the same current
            ' directory to find it.
            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /save PermissionTXT.BAK /c"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
            Else
                pProc.Close()
                Return False
            End If

            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Removes the Administrators entries first and only then restores from PermissionTXT.BAK. If
    ''' removal exits non-zero, the restore is never attempted.
    ''' </summary>
    Public Shared Function RestoreFileFolderPermission(ByVal FileFolderName As String) As Boolean
        Dim pProc As New Process
        pProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Call SetCACLS_Or_ICACLS(pProc)

        Try
            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /remove Administrators"
            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
            Else
                pProc.Close()
                Return False
            End If

            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /restore PermissionTXT.BAK"
            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
            Else
                pProc.Close()
                Return False
            End If

            Return True
        Catch ex As Exception

        End Try

        Return False
    End Function

    ''' <summary>
    ''' With Recursive True and sample names, the arguments read /a "C:\Data" /save /c /t "acl.txt"
    ''' /T. The trailing /T is added either way, so Recursive only controls the lowercase /t.
    ''' </summary>
    Public Shared Function BackupFileFolderPermission(ByVal FileFolderName As String, ByVal BackupTXTFileName As String, Optional ByVal Recursive As Boolean = False) As Boolean

        Dim permission$ = "/c"
        If Recursive Then permission = "/c /t"

        Dim pProc As New Process
        pProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Call SetCACLS_Or_ICACLS(pProc)

        Try

            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /save " + permission + " """ + BackupTXTFileName + """ /T"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
                Return True
            End If
        Catch ex As Exception

        End Try
        ' Reached on a non-zero exit or after a swallowed exception, so the process is closed on
        ' every failing path.
        pProc.Close()
        Return False
    End Function
    ''' <summary>
    ''' Uses the same switch layout as BackupFileFolderPermission with /restore in place of /save,
    ''' reading BackupTXTFileName instead of writing it.
    ''' </summary>
    Public Shared Function RestoreFileFolderPermissionFromBackup(ByVal FileFolderName As String, ByVal BackupTXTFileName As String, Optional ByVal Recursive As Boolean = False) As Boolean

        Dim permission$ = "/c"
        If Recursive Then permission = "/c /t"

        Dim pProc As New Process
        pProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Call SetCACLS_Or_ICACLS(pProc)

        Try
            pProc.StartInfo.Arguments = "/a """ + FileFolderName + """ /restore " + permission + " """ + BackupTXTFileName + """ /T"

            Application.DoEvents()
            pProc.Start()

            While (pProc.HasExited = False)
                Application.DoEvents()
            End While

            If pProc.ExitCode = 0 Then
                pProc.Close()
                Return True
            End If
        Catch ex As Exception

        End Try

        pProc.Close()
        Return False
    End Function
End Class
