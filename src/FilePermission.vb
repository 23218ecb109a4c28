Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Public Class FilePermission
    ''' <summary>
    ''' Every public method passes its process through here, so all tool runs use the same bundled
    ''' executable under the application's startup folder. Only the folder changes with the OS
    ''' bitness; the file name is the same in both cases.
    ''' </summary>
    Private Shared Sub SetProcessFileName(ByVal ProcessName As Process)
        If Not System.Environment.Is64BitOperatingSystem Then
            ProcessName.StartInfo.FileName = Windows.Forms.Application.StartupPath + "\Tools32\ICASLS64.exe"
        Else
            ProcessName.StartInfo.FileName = Windows.Forms.Application.StartupPath + "\Tools64\ICASLS64.exe"
        End If
    End Sub

    ''' <summary>
    ''' The first rule on the item, inherited rules included, that matches and names the current
    ''' user or one of its groups decides: True for an Allow rule, False for a Deny rule, which
    ''' comes first in the list. False if none do.
    ''' </summary>
    Public Shared Function CanDeleteFileFolder(ByVal FileFolderName As String) As Boolean
        Dim folderAcl As DirectorySecurity = Directory.GetAccessControl(FileFolderName, AccessControlSections.All)
        Dim CurrentUser As WindowsIdentity = WindowsIdentity.GetCurrent()

        For Each accessRule As FileSystemAccessRule In folderAcl.GetAccessRules(True, True, GetType(SecurityIdentifier))
            ' The comparison is on the enum's text, so a rule matches only if its rights are
            ' exactly one of these two values. A rule that combines several flags renders as a
            ' comma-separated list and is skipped.
            If (accessRule.FileSystemRights.ToString.ToLower = "deletesubdirectoriesandfiles" OrElse accessRule.FileSystemRights.ToString.ToLower = "fullcontrol") AndAlso
                (accessRule.IdentityReference.Equals(CurrentUser.User) OrElse CurrentUser.Groups.Contains(accessRule.IdentityReference)) Then
                Return accessRule.AccessControlType = AccessControlType.Allow
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses one Process object for up to three tool runs here and two more inside
    ''' RemoveFileFolderAllPermissions. The order is: take ownership, strip the grants of two broad
    ''' groups, then grant Users full access; with Deny the chain ends after the stripping, whose
    ''' result is returned. Any failing step stops the chain, and the method returns False.
    ''' </summary>
    Public Shared Function ChangeFilePermission(ByVal FileOrDirectoryName As String, Optional ByVal Deny As Boolean = False) As Boolean
        Dim FileProcess As New Process
        FileProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        SetProcessFileName(FileProcess)

        Try
            ' The quotes around the path keep a name with spaces as a single argument.
            FileProcess.StartInfo.Arguments = """" + FileOrDirectoryName + """ /setowner ""NT SERVICE\TrustedInstaller"" /T /C"
            Application.DoEvents()
            FileProcess.Start()
            ' Polls instead of blocking, so the Windows Forms message loop keeps running while the
            ' tool works. The UI stays responsive, but it can raise events during this wait.
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            ' ExitCode is read before Close because Close releases the process information that
            ' ExitCode comes from.
            If FileProcess.ExitCode <> 0 Then
                FileProcess.Close()
                Return False
            End If
            FileProcess.Close()
            If Deny = False Then
                If RemoveFileFolderAllPermissions(FileOrDirectoryName) Then
                    ' Reuses the same Process and StartInfo for another run and changes only
                    ' Arguments, so the hidden window style and the executable carry over.
                    FileProcess.StartInfo.Arguments = """" + FileOrDirectoryName + """ /grant ""Users:(F)"" /T /C"
                    FileProcess.Start()
                    Do Until FileProcess.HasExited
                        Application.DoEvents()
                    Loop
                    If FileProcess.ExitCode = 0 Then
                        FileProcess.Close()
                        Return True
                    Else
                        FileProcess.Close()
                        Return False
                    End If
                End If
            Else
                ' Only the removal runs here, and its result is the method's.
                Return RemoveFileFolderAllPermissions(FileOrDirectoryName)
            End If
        Catch ex As Exception

        End Try
        ' Also reached when Start or any other call throws, because the Catch swallows the
        ' exception.
        Return False
    End Function

    ''' <summary>
    ''' Makes two runs in a fixed order. The second is attempted only if the first exits with zero,
    ''' and True needs both to exit with zero.
    ''' </summary>
    Private Shared Function RemoveFileFolderAllPermissions(ByVal FileOrDirectoryName As String) As Boolean
        Dim FileProcess As New Process
        FileProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        SetProcessFileName(FileProcess)

        Try
            ' Removes the grants of Authenticated Users. Together with the Everyone removal below,
            ' these are the two groups ChangeFilePermission strips before granting Users.
            FileProcess.StartInfo.Arguments = """" + FileOrDirectoryName + """ /remove:g ""Authenticated Users"" /T /C"
            Application.DoEvents()
            FileProcess.Start()
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            If FileProcess.ExitCode <> 0 Then
                FileProcess.Close()
                Return False
            End If
            FileProcess.StartInfo.Arguments = """" + FileOrDirectoryName + """ /remove:g ""Everyone"" /T /C"
            Application.DoEvents()
            FileProcess.Start()
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            If FileProcess.ExitCode = 0 Then
                FileProcess.Close()
                Return True
            Else
                FileProcess.Close()
                Return False
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Makes four runs whose order matters. Administrators get the grant first, then the current
    ''' user and Users are denied writing (and deleting, unless CanDeleted), and ownership goes to
    ''' Administrators last. A failure part way through leaves the earlier steps applied.
    ''' </summary>
    Public Shared Function SetFileFolderReadOnly(ByVal FileFolderName As String, Optional ByVal CanExcuted As Boolean = True, Optional ByVal CanDeleted As Boolean = False) As Boolean
        Dim UserName As String = System.Environment.UserDomainName + "\" + System.Environment.UserName
        Dim ICaclsPro As New Process
        ICaclsPro.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        SetProcessFileName(ICaclsPro)

        ' Example: the defaults give "(OI)(CI)RX"; CanExcuted False with CanDeleted True gives
        ' "(OI)(CI)RD"; both True give "(OI)(CI)RXD". The denied rights are "(OI)(CI)WD" by
        ' default and "(OI)(CI)W" with CanDeleted.
        Dim InheritenceSwitchArg As String = "(OI)(CI)R"
        Dim DenySwitchArg As String = "(OI)(CI)W"
        If CanExcuted = True Then
            InheritenceSwitchArg = InheritenceSwitchArg + "X"
        End If
        If CanDeleted = True Then
            InheritenceSwitchArg = InheritenceSwitchArg + "D"
        Else
            DenySwitchArg = DenySwitchArg + "D"
        End If
        Try
            ' With the defaults the argument becomes "path" /T /C /grant:r
            ' "Administrators:(OI)(CI)RX".
            ICaclsPro.StartInfo.Arguments = """" + FileFolderName + """ /T /C /grant:r ""Administrators:" + InheritenceSwitchArg + """"
            Application.DoEvents()
            ICaclsPro.Start()
            Do Until ICaclsPro.HasExited
                Application.DoEvents()
            Loop
            If ICaclsPro.ExitCode <> 0 Then
                ICaclsPro.Close()
                Return False
            Else
                ICaclsPro.Close()
            End If

            ' Denies writing, and deleting unless CanDeleted, so the item stays readable.
            ICaclsPro.StartInfo.Arguments = """" + FileFolderName + """ /T /C /deny """ + UserName + ":" + DenySwitchArg + """"
            Application.DoEvents()
            ICaclsPro.Start()
            Do Until ICaclsPro.HasExited
                Application.DoEvents()
            Loop
            If ICaclsPro.ExitCode <> 0 Then
                ICaclsPro.Close()
                Return False
            Else
                ICaclsPro.Close()
            End If

            ICaclsPro.StartInfo.Arguments = """" + FileFolderName + """ /T /C /deny ""Users:" + DenySwitchArg + """"
            Application.DoEvents()
            ICaclsPro.Start()
            Do Until ICaclsPro.HasExited
                Application.DoEvents()
            Loop
            If ICaclsPro.ExitCode <> 0 Then
                ICaclsPro.Close()
                Return False
            Else
                ICaclsPro.Close()
            End If

            ICaclsPro.StartInfo.Arguments = """" + FileFolderName + """ /setowner Administrators /T /C"
            Application.DoEvents()
            ICaclsPro.Start()
            Do Until ICaclsPro.HasExited
                Application.DoEvents()
            Loop
            If ICaclsPro.ExitCode <> 0 Then
                ICaclsPro.Close()
                Return False
            Else
                ICaclsPro.Close()
            End If

            ' Reached only when all four runs exit with zero.
            Return True

        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Resets the item's permissions, then hands ownership to TrustedInstaller. The second run
    ''' starts only after the reset exits with zero.
    ''' </summary>
    Public Shared Function RestoreFileFolderPermission(ByVal FileFolderName As String) As Boolean
        Dim FileProcess As New Process
        FileProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        SetProcessFileName(FileProcess)


        Try
            FileProcess.StartInfo.Arguments = """" + FileFolderName + """ /T /C /reset"
            Application.DoEvents()
            FileProcess.Start()
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            If FileProcess.ExitCode = 0 Then
                FileProcess.Close()
            Else
                FileProcess.Close()
                Return False
            End If

            ' Uses the same owner and switches as the first step of ChangeFilePermission.
            FileProcess.StartInfo.Arguments = """" + FileFolderName + """ /setowner ""NT SERVICE\TrustedInstaller"" /T /C"
            Application.DoEvents()
            FileProcess.Start()
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            If FileProcess.ExitCode = 0 Then
                FileProcess.Close()
            Else
                FileProcess.Close()
                Return False
            End If

            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Saves the item's permissions to a text file with the /save switch, which the file name
    ''' follows. It takes the same file-name and Recursive parameters as
    ''' RestoreFileFolderPermissionFromBackup.
    ''' </summary>
    Public Shared Function BackupFileFolderPermission(ByVal FileFolderName As String, ByVal BackupTXTFileName As String, Optional ByVal Recursive As Boolean = False) As Boolean
        ' Keeps its trailing space so the argument string is spaced correctly whether this is
        ' empty or not.
        Dim RecursiveSwitchArg As String = ""
        If Recursive = True Then
            RecursiveSwitchArg = "/T "
        End If
        Dim FileProcess As New Process
        FileProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        SetProcessFileName(FileProcess)


        Try
            ' Example: Recursive True gives "dir" /save "acl.txt" /T /C; False gives "dir" /save
            ' "acl.txt" /C.
            FileProcess.StartInfo.Arguments = """" + FileFolderName + """ /save """ + BackupTXTFileName + """ " + RecursiveSwitchArg + "/C"
            Application.DoEvents()
            FileProcess.Start()
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            If FileProcess.ExitCode = 0 Then
                FileProcess.Close()
                Return True
            End If
        Catch ex As Exception

        End Try

        ' Shared exit for a non-zero exit code and for an exception; Close is called here in both
        ' cases.
        FileProcess.Close()
        Return False
    End Function

    ''' <summary>
    ''' Builds its arguments like BackupFileFolderPermission, with /restore in place of /save, but
    ''' without /T, which /restore does not take: a file saved with Recursive already holds the
    ''' entries of the items below, so Recursive changes nothing here.
    ''' </summary>
    Public Shared Function RestoreFileFolderPermissionFromBackup(ByVal FileFolderName As String, ByVal BackupTXTFileName As String, Optional ByVal Recursive As Boolean = False) As Boolean
        Dim FileProcess As New Process
        FileProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        SetProcessFileName(FileProcess)

        Try
            ' Example: "dir" /restore "acl.txt" /C.
            FileProcess.StartInfo.Arguments = """" + FileFolderName + """ /restore """ + BackupTXTFileName + """ /C"
            Application.DoEvents()
            FileProcess.Start()
            Do Until FileProcess.HasExited
                Application.DoEvents()
            Loop
            If FileProcess.ExitCode = 0 Then
                FileProcess.Close()
                Return True
            End If
        Catch ex As Exception

        End Try

        ' Reached on a non-zero exit code or a swallowed exception, and the method returns False
        ' for both.
        FileProcess.Close()
        Return False
    End Function

End Class
