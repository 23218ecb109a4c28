' Exercises the library's registry helpers against a private key under HKEY_CURRENT_USER that each
' test rebuilds with FreshTestKey. The areas covered are .reg export and import, multi-key backups
' in new or append mode, moving, copying and renaming values and sub-keys, and owner and
' permission changes. The export, backup and permission helpers take a full name that joins the
' hive to TestKeyPath. The rename helpers take an open RegistryKey and a sub-key path relative to
' it. The permission tests take the ToolsAtStartupPath fixture, so the tools the library starts
' are in place before any of their calls run.
Imports DevComponents.DotNetBar
Imports W8MPCL

Public Class RegistryBackupTests
    ''' <summary>
    ''' The hive-qualified form that the export, backup and permission helpers take, while the
    ''' rename helpers work from the relative TestKeyPath.
    ''' </summary>
    Private Const KeyName As String = "HKEY_CURRENT_USER\" & TestKeyPath

    ''' <summary>
    ''' Builds the ArrayList, Bar and ProgressBarItem that BackupRegistryKeys takes, so each test
    ''' names only the mode, the file and the keys; a call with no keys passes an empty list.
    ''' </summary>
    Private Shared Function Backup(ByVal type As BackupRestoreRegistryKey.EnumBackupType, ByVal file As String, ParamArray keys() As String) As Boolean
        Return BackupRestoreRegistryKey.BackupRegistryKeys(type, New ArrayList(keys), file, New Bar, New ProgressBarItem)
    End Function

    <Fact>
    Public Sub ExportThenImportPutsTheKeyBack()
        ' The values cover the default (empty) name, a string with quotes and a backslash, and the
        ' DWord, MultiString, ExpandString and Binary kinds, so a round trip through the .reg text
        ' has to keep both the data and the kind of each.
        Using key = FreshTestKey(), nested = key.CreateSubKey("Nested")
            key.SetValue("", "default ""quoted"" \ text")
            key.SetValue("Count", 42, RegistryValueKind.DWord)
            nested.SetValue("Lines", {"a", "b"}, RegistryValueKind.MultiString)
            nested.SetValue("Path", "%TEMP%\x", RegistryValueKind.ExpandString)
            nested.SetValue("Bytes", New Byte() {1, 255}, RegistryValueKind.Binary)
        End Using
        Dim file As String = Path.Combine(TempFolder(), "key.reg")

        Assert.True(BackupRestoreRegistryKey.ExportRegKey(file, KeyName))
        ' With the whole tree deleted, the asserts below can only pass if the import recreated
        ' both keys and every value.
        Registry.CurrentUser.DeleteSubKeyTree(TestKeyPath)
        Assert.True(BackupRestoreRegistryKey.ImportRegKey(file))

        Using key = Registry.CurrentUser.OpenSubKey(TestKeyPath), nested = key.OpenSubKey("Nested")
            Assert.Equal("default ""quoted"" \ text", key.GetValue(""))
            Assert.Equal(42, key.GetValue("Count"))
            Assert.Equal({"a", "b"}, nested.GetValue("Lines"))
            ' Without DoNotExpandEnvironmentNames an ExpandString value comes back with %TEMP%
            ' replaced by the temp path, so the raw text is read for the comparison.
            Assert.Equal("%TEMP%\x", nested.GetValue("Path", Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames))
            Assert.Equal(New Byte() {1, 255}, nested.GetValue("Bytes"))
        End Using
    End Sub

    <Fact>
    Public Sub BackupKeepsOnlyKeysNoKeptParentCovers()
        Using key = FreshTestKey()
            key.CreateSubKey("A\Inner").SetValue("v", "inner")
            key.CreateSubKey("B").SetValue("v", "b")
            key.CreateSubKey("AB").SetValue("v", "ab")
        End Using
        Dim file As String = Path.Combine(TempFolder(), "backup.reg")

        ' A\Inner is listed before its parent A; because A is kept and covers it, A's own export
        ' writes the [A\Inner] section and no separate export repeats it, which the count of one
        ' below checks.
        Assert.True(Backup(BackupRestoreRegistryKey.EnumBackupType.BackupToNew, file, KeyName & "\B", KeyName & "\A\Inner", KeyName & "\A", KeyName & "\AB"))

        Dim lines = IO.File.ReadAllLines(file)
        ' A new backup starts with this header line.
        Assert.Equal("Windows Registry Editor Version 5.00", lines(0))
        ' Mono's registry reports sub-key names in lower case.
        Assert.Equal(1, lines.Count(Function(l) l.ToLower = ("[" & KeyName & "\A\Inner]").ToLower))
        Assert.Contains("[" & KeyName & "\B]", lines)
        ' A sibling whose name begins with a kept key's name is no sub-key of it.
        Assert.Contains("[" & KeyName & "\AB]", lines)
    End Sub

    <Fact>
    Public Sub AppendBackupAddsAfterTheFileWithoutAHeader()
        Using key = FreshTestKey()
            key.CreateSubKey("A").SetValue("v", "a")
            key.CreateSubKey("B").SetValue("v", "b")
        End Using
        Dim file As String = Path.Combine(TempFolder(), "backup.reg")
        ' This call's result is not checked; it only lays down a file holding the header and A's
        ' section for the append to extend.
        Backup(BackupRestoreRegistryKey.EnumBackupType.BackupToNew, file, KeyName & "\A")

        ' AppendBackup writes B's section after the existing content, so a single header must
        ' remain and A's section must come before B's.
        Assert.True(Backup(BackupRestoreRegistryKey.EnumBackupType.AppendBackup, file, KeyName & "\B"))

        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal(1, lines.Count(Function(l) l.StartsWith("Windows Registry Editor")))
        Assert.True(Array.IndexOf(lines, "[" & KeyName & "\A]") < Array.IndexOf(lines, "[" & KeyName & "\B]"))
    End Sub

    <Fact>
    Public Sub BackupOfNoKeysOrAMissingKeyFails()
        ' With an empty key list the call must return False.
        Assert.False(Backup(BackupRestoreRegistryKey.EnumBackupType.BackupToNew, Path.Combine(TempFolder(), "none.reg")))
        ' The missing key's export fails after the first key's; its temp file is not taken again.
        FreshTestKey().CreateSubKey("A").Dispose()
        ' Only A exists, so the second key fails and the whole backup returns False even though
        ' the first export succeeded.
        Assert.False(Backup(BackupRestoreRegistryKey.EnumBackupType.BackupToNew, Path.Combine(TempFolder(), "missing.reg"), KeyName & "\A", KeyName & "\Missing"))
    End Sub
End Class

Public Class RegistryKeyRenameTests
    <Fact>
    Public Sub MoveValueNameRenamesAndMovesValues()
        Using key = FreshTestKey()
            key.SetValue("Old", 7, RegistryValueKind.DWord)
            key.SetValue("Other", "x")

            ' MoveValueName takes the open key, a source sub-key path relative to it (empty for
            ' the key itself), the value name, the new name and an optional target sub-key; a
            ' missing value gives False.
            Assert.True(RegistryKeyRename.MoveValueName(key, "", "Old", "New"))
            ' The value leaves the key and lands under its new name in Target, which did not exist
            ' before, so the move creates the target sub-key.
            Assert.True(RegistryKeyRename.MoveValueName(key, "", "Other", "Moved", "Target"))
            Assert.False(RegistryKeyRename.MoveValueName(key, "", "Missing", "Any"))
            ' Moved onto itself, the value stays.
            Assert.True(RegistryKeyRename.MoveValueName(key, "", "New", "New"))

            ' Only New remains: Old was renamed, Other moved away, and the move onto itself kept
            ' New with its DWord kind.
            Assert.Equal({"New"}, key.GetValueNames())
            Assert.Equal(RegistryValueKind.DWord, key.GetValueKind("New"))
            Assert.Equal("x", key.OpenSubKey("Target").GetValue("Moved"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyValueNameKeepsTheSource()
        Using key = FreshTestKey()
            key.CreateSubKey("From").SetValue("Name", "v")

            ' The fourth argument is the target sub-key, where the value keeps its name; a missing
            ' source sub-key gives False.
            Assert.True(RegistryKeyRename.CopyValueName(key, "From", "Name", "To"))
            Assert.False(RegistryKeyRename.CopyValueName(key, "Nowhere", "Name", "To"))

            Assert.Equal("v", key.OpenSubKey("From").GetValue("Name"))
            Assert.Equal("v", key.OpenSubKey("To").GetValue("Name"))
        End Using
    End Sub

    <Fact>
    Public Sub RenameSubKeyMovesTheWholeTree()
        Using key = FreshTestKey()
            ' CreateSubKey builds the whole Src\Child\Grandchild path at once, and Src is reopened
            ' writable for a value of its own, so the rename has to carry values at every depth.
            key.CreateSubKey("Src\Child\Grandchild").SetValue("deep", 1)
            key.OpenSubKey("Src", True).SetValue("top", "t")

            Assert.True(RegistryKeyRename.RenameSubKey(key, "Src", "Dest"))

            ' The old name is gone after the rename, so the source is deleted once it has been
            ' copied.
            Assert.Null(key.OpenSubKey("Src"))
            Assert.Equal("t", key.OpenSubKey("Dest").GetValue("top"))
            Assert.Equal(1, key.OpenSubKey("Dest\Child\Grandchild").GetValue("deep"))
        End Using
    End Sub

    <Fact>
    Public Sub RenameSubKeyThatCannotCreateTheNewKeyFails()
        FreshTestKey().CreateSubKey("Src").Dispose()
        Using readOnlyKey = Registry.CurrentUser.OpenSubKey(TestKeyPath)
            ' This key is opened without the writable flag, so Dest cannot be created; the rename
            ' returns False and leaves Src where it was.
            Assert.False(RegistryKeyRename.RenameSubKey(readOnlyKey, "Src", "Dest"))
            Assert.NotNull(readOnlyKey.OpenSubKey("Src"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyKeyOfAMissingKeyThrows()
        Using key = FreshTestKey()
            ' Unlike the rename, CopyKey reports a missing source by throwing, and any exception
            ' type is accepted.
            Assert.ThrowsAny(Of Exception)(Function() RegistryKeyRename.CopyKey(key, "Missing", "Copy"))
        End Using
    End Sub
End Class

''' <summary>
''' As an IClassFixture, one ToolsAtStartupPath copies the tools before this class's first test and
''' removes them after its last.
''' </summary>
Public Class RegistryPermissionTests
    Implements IClassFixture(Of ToolsAtStartupPath)
    Private Const KeyName As String = "HKEY_CURRENT_USER\" & TestKeyPath
    ''' <summary>
    ''' A key these tests never create, so each call on it must report False.
    ''' </summary>
    Private Const Missing As String = "HKEY_CURRENT_USER\Software\W8MPCL.Tests.Missing"

    Public Sub New(tools As ToolsAtStartupPath)
        ' xUnit runs the constructor before each test, so every test starts from an empty test
        ' key; the fixture parameter is taken only so that xUnit supplies it.
        FreshTestKey().Dispose()
    End Sub

    <Fact>
    Public Sub OwnerCallsSucceedOnlyOnAnExistingKey()
        ' The owner calls come in two overloads, a root key with a relative path and a single full
        ' key name, and both must succeed on the existing key.
        Assert.True(RegistryPermission.SetToAdminOwener(Registry.CurrentUser, TestKeyPath))
        Assert.True(RegistryPermission.SetToTrustInstallerOwener(KeyName))
        Assert.True(RegistryPermission.SetToSystemOwener(Registry.CurrentUser, TestKeyPath))
        Assert.True(RegistryPermission.SetToSystemOwener(KeyName))
        Assert.False(RegistryPermission.SetToAdminOwener(Missing))
        Assert.False(RegistryPermission.SetToTrustInstallerOwener(Registry.CurrentUser, "Software\W8MPCL.Tests.Missing"))
    End Sub

    <Fact>
    Public Sub PermissionCallsSucceedOnlyOnAnExistingKey()
        Assert.True(RegistryPermission.ChangeRegistrKeyPermission(Registry.CurrentUser, TestKeyPath))
        Assert.True(RegistryPermission.ChangeRegistrKeyPermission(KeyName))
        ' With Deny the permissions are only stripped.
        Assert.True(RegistryPermission.ChangeRegistrKeyPermission(KeyName, True))
        ' SetUserControlPermission takes a group name, the full key name and a flag, and both flag
        ' values must succeed.
        Assert.True(RegistryPermission.SetUserControlPermission("Users", KeyName, False))
        Assert.True(RegistryPermission.SetUserControlPermission("Power Users", KeyName, True))
        Assert.True(RegistryPermission.RemoveAllPermissions(KeyName))
        Assert.True(RegistryPermission.RestoreKeyPermission(KeyName))
        Assert.True(RegistryPermission.SetKeyReadOnly(KeyName))
        Assert.False(RegistryPermission.ChangeRegistrKeyPermission(Missing))
        Assert.False(RegistryPermission.SetUserControlPermission("Users", Missing, True))
        Assert.False(RegistryPermission.SetKeyReadOnly(Missing))
    End Sub

    <Fact>
    Public Sub BackupKeyPermissionWritesTheKeysLineAndRestoreReadsItBack()
        Dim file As String = Path.Combine(TempFolder(), "regacl.txt"), again As String = Path.Combine(TempFolder(), "again.txt")
        ' Matches, in any case, a backup line that begins with the key name, a tab, SYSTEM and
        ' another tab.
        Dim ownedBySystem As Predicate(Of String) = Function(l) l.StartsWith(KeyName & vbTab & "SYSTEM" & vbTab, StringComparison.OrdinalIgnoreCase)
        Assert.True(RegistryPermission.SetToSystemOwener(KeyName))
        Assert.True(RegistryPermission.BackupKeyPermission(KeyName, file))
        Assert.Contains(IO.File.ReadAllLines(file), ownedBySystem)

        Assert.True(RegistryPermission.SetToAdminOwener(KeyName))
        ' The owner is changed to the admin group before the restore, so SYSTEM reappears in the
        ' second backup only if the restore applies the owner read from the first file.
        Assert.True(RegistryPermission.RestoreKeyPermissionFromBackup(KeyName, file))
        Assert.True(RegistryPermission.BackupKeyPermission(KeyName, again))
        Assert.Contains(IO.File.ReadAllLines(again), ownedBySystem)
    End Sub
End Class
