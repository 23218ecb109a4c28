Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports DevComponents.DotNetBar

Public Class BackupRestoreRegistryKey
    ''' <summary>
    ''' Shared scratch path: each key is exported here in turn, copied out, overwritten by the next
    ''' export and deleted at the end.
    ''' </summary>
    Private Shared TempRegFile As String = Path.GetTempPath & "findMyRegistry.cab"

    ' ##############################################################################################
    ' BackupRegistryKeys  //  Backup full registry keys
    ' *********************************
    '   BackupType = enum" BackupToNew", "AppendBackup", "BackupWhole"
    '   ALBackupKeys = ArrayList of backup keys
    '   BackupToRegFileName = Output backup reg file
    '   BarName, ProgressBarItemName = Bar and progress item that show the progress
    Public Shared Function BackupRegistryKeys(ByVal BackupType As EnumBackupType, ByVal ALBackupKeys As ArrayList, ByVal BackupToRegFileName As String, ByVal BarName As Bar, ByVal ProgressBarItemName As ProgressBarItem) As Boolean
        ' Any exception, including reading item 0 of an empty ALBackupKeys, ends the backup with
        ' False.
        Try
            Dim ALFullBackupKeys As New ArrayList
            ' ----- Remove un-necessary sub-keys from array list
            Dim Key As String, FirstSubKey As String

            ' Sorting puts a key before its sub-keys, so one pass drops keys already covered;
            ' e.g. HKCU\Soft, HKCU\Soft\X, HKCU\SoftX keeps HKCU\Soft and HKCU\SoftX.
            ALBackupKeys.Sort()
            Key = ALBackupKeys(0).ToString
            FirstSubKey = ALBackupKeys(0).ToString
            ALFullBackupKeys.Add(ALBackupKeys(0))
            For Index1 = 1 To (ALBackupKeys.Count - 1)
                Key = ALBackupKeys(Index1).ToString
                ' A key is left out when it is the last kept key or lies under it, since that key's
                ' regedit export already includes its sub-keys; the trailing backslash keeps a
                ' sibling such as HKCU\SoftX from passing for a sub-key of HKCU\Soft.
                If Not (Key & "\").StartsWith(FirstSubKey & "\") Then
                    ALFullBackupKeys.Add(Key)
                    FirstSubKey = Key
                End If
            Next

            '' ----- Add registry key/sub-keys
            Dim StrmWrtr As New StreamWriter(BackupToRegFileName, True, Encoding.Default)
            Dim StrmRdr As StreamReader
            ' The writer appends; only BackupToNew writes the header, so the other types add their
            ' lines after the file's existing content.
            If BackupType = EnumBackupType.BackupToNew Then
                StrmWrtr.WriteLine("Windows Registry Editor Version 5.00")
                StrmWrtr.WriteLine("")
            End If
            ' Progress counts the kept keys, not the keys passed in.
            ProgressBarItemName.Maximum = ALFullBackupKeys.Count
            ProgressBarItemName.Visible = True
            BarName.Refresh()
            ' ----- Backup full registry keys
            Dim Line As String
            For Index1 = 0 To ALFullBackupKeys.Count - 1
                ' DoEvents lets the form repaint between the blocking steps. A failed export ends
                ' the backup with False, as the temp file then holds an earlier key's export.
                If Not ExportRegKey(TempRegFile, ALFullBackupKeys(Index1).ToString) Then
                    StrmWrtr.Close()
                    Return False
                End If
                Application.DoEvents()

                ' ----- Read temp registry backup file & write to actual backup file
                StrmRdr = New StreamReader(TempRegFile, Encoding.Default)
                ' Blank lines and each export's own header are skipped, merging all exports under
                ' one header; a byte-order mark in regedit's output overrides Encoding.Default
                ' when reading.
                While StrmRdr.Peek() >= 0
                    Line = StrmRdr.ReadLine
                    If Line <> "" AndAlso Line <> "Windows Registry Editor Version 5.00" Then
                        StrmWrtr.WriteLine(Line)
                    End If
                End While
                StrmRdr.Close()
                ProgressBarItemName.Value = Index1 + 1
                Application.DoEvents()
            Next
            StrmWrtr.Close()
            ProgressBarItemName.Visible = False
            Try
                File.Delete(TempRegFile)
            Catch ex As Exception
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' ##############################################################################################
    ' ExportRegKey  //  Backup registry keys
    ' *********************************
    Public Shared Function ExportRegKey(ByVal RegFile As String, Optional ByVal ExportRegistryKey As String = "", Optional ByVal BackupWholeRegistry As Boolean = False) As Boolean
        Dim Proc As New Process
        Dim Exported As Boolean

        Try
            With Proc
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.CreateNoWindow = True
                .StartInfo.FileName = "regedit.exe"
                ' Without the key argument regedit /E exports the entire registry; both paths are
                ' quoted so they may contain spaces.
                If BackupWholeRegistry = False Then
                    .StartInfo.Arguments = "/E """ & RegFile & """" & " " & """" & ExportRegistryKey & """"
                Else
                    .StartInfo.Arguments = "/E """ & RegFile & """"
                End If
                .Start()
                ' Waits at most ten seconds; True only when regedit finished within them and
                ' reports success.
                Exported = .WaitForExit(10 * 1000) AndAlso .ExitCode = 0
                .Close()
            End With
            Return Exported
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' ##############################################################################################
    ' ImportRegKey  //  Restore registry keys
    ' *********************************
    Public Shared Function ImportRegKey(ByVal RegKey As String) As Boolean
        Dim Proc As New Process


        Try
            With Proc
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.CreateNoWindow = True
                .StartInfo.FileName = "regedit.exe"
                ' RegKey is the path of a .reg file; /s imports it without a confirmation prompt.
                .StartInfo.Arguments = "/s """ & RegKey & """"
                .Start()
                ' Waits up to sixty seconds; the import's result is not checked, so False comes
                ' only from an exception while starting.
                Call .WaitForExit(60 * 1000)
                .Close()
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' BackupRegistryKeys only tests for BackupToNew, to write the header; the other two values
    ''' behave alike there.
    ''' </summary>
    Enum EnumBackupType As Integer
        BackupToNew = 0
        AppendBackup = 1
        BackupWhole = 2
    End Enum

End Class
