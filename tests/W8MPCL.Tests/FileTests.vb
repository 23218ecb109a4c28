Imports W8MPCL

Public Class FilePermissionTests
    Implements IClassFixture(Of ToolsAtStartupPath)
    Private ReadOnly Folder As String = TempFolder()
    Private ReadOnly Missing As String = Path.Combine(TempFolder(), "missing")

    ''' <summary>
    ''' Taking the fixture makes xUnit create one ToolsAtStartupPath before the first test of this
    ''' class and share it across them; the instance itself is not used here.
    ''' </summary>
    Public Sub New(tools As ToolsAtStartupPath)
    End Sub

    <Fact>
    Public Sub EachCallSucceedsOnlyOnAnExistingFolder()
        Assert.True(FilePermission.ChangeFilePermission(Folder))
        Assert.True(FilePermission.SetFileFolderReadOnly(Folder, True, True))
        Assert.True(FilePermission.RestoreFileFolderPermission(Folder))
        ' With Deny the grants are only removed.
        Assert.True(FilePermission.ChangeFilePermission(Folder, True))
        Assert.False(FilePermission.ChangeFilePermission(Missing))
        Assert.False(FilePermission.SetFileFolderReadOnly(Missing))
        Assert.False(FilePermission.RestoreFileFolderPermission(Missing))
    End Sub

    <Fact>
    Public Sub BackupThenRestoreBringsTheEntriesBack()
        Dim backup As String = Path.Combine(TempFolder(), "acl.txt")
        ' Sets the read-only entries that the backup assertions below look for.
        FilePermission.SetFileFolderReadOnly(Folder)

        Assert.True(FilePermission.BackupFileFolderPermission(Folder, backup, True))
        Assert.Contains("grant Administrators:(OI)(CI)RX", IO.File.ReadAllText(backup))
        ' Users may still read and run it, but neither write nor delete it.
        Assert.Contains("deny Users:(OI)(CI)WD", IO.File.ReadAllText(backup))
        FilePermission.RestoreFileFolderPermission(Folder)
        Assert.True(FilePermission.RestoreFileFolderPermissionFromBackup(Folder, backup))
        Assert.False(FilePermission.BackupFileFolderPermission(Missing, backup))
        Assert.False(FilePermission.RestoreFileFolderPermissionFromBackup(Missing, backup))

        ' A second backup taken after the restore must match the first byte for byte, which shows
        ' that the restore brought back every entry.
        Dim saved As String = Path.Combine(TempFolder(), "again.txt")
        FilePermission.BackupFileFolderPermission(Folder, saved)
        Assert.Equal(IO.File.ReadAllText(backup), IO.File.ReadAllText(saved))
    End Sub
End Class

Public Class GetDigitalSignerTests
    Private Shared Sub Run(ByVal tool As String, ByVal arguments As String, ByVal folder As String)
        ' Standard input is closed so that any prompt the tool gives reads end of input instead of
        ' waiting. Standard output is drained before WaitForExit so that a full pipe cannot stall
        ' the child.
        Using p = Process.Start(New ProcessStartInfo(tool, arguments) With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            p.StandardInput.Close()
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub GivesTheSigningCompanyOfASignedFile()
        Dim folder As String = TempFolder()
        Dim signed As String = Path.Combine(folder, "app.exe")
        ' The test works on a copy, so the regedit.exe beside the tests stays unsigned for the
        ' test below.
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "regedit.exe"), signed)
        ' The O= part of the subject, W8MPCL Test Co, is the value that GetSigner is expected to
        ' return after the three steps below sign app.exe.
        Run("makecert", "-n ""CN=W8MPCL Test Signer, O=W8MPCL Test Co"" -sv key.pvk cert.cer", folder)
        Run("cert2spc", "cert.cer cert.spc", folder)
        Run("signcode", "-spc cert.spc -v key.pvk app.exe", folder)

        Assert.Equal("W8MPCL Test Co", GetDigitalSigner.GetSigner(signed))
    End Sub

    <Fact>
    Public Sub GivesNothingForUnsignedFilesAndMicrosoftPaths()
        Dim unsigned As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "regedit.exe")
        Assert.Equal("", GetDigitalSigner.GetSigner(unsigned))
        ' A path under a Microsoft folder gives "" even though no file exists there.
        Assert.Equal("", GetDigitalSigner.GetSigner("/opt/Microsoft/app.exe"))
    End Sub
End Class

Public Class MyClsIconTests
    <Fact>
    Public Sub ResizeImageDrawsAtTheNewSizeAndImageToIconConverts()
        Dim source As New Bitmap(10, 20)
        ' The aspect ratio is not kept: 10×20 becomes exactly 32×16, and the icon made from it has
        ' the same size.
        Dim resized As Bitmap = MyClsIcon.ResizeImage(source, 32, 16)
        Assert.Equal(New Size(32, 16), resized.Size)
        Assert.Equal(New Size(32, 16), MyClsIcon.ImageToIcon(resized).Size)
    End Sub
End Class

Public Class ParseFilePathTests
    ' Most branches pass their result through IIf(..., ToLongPathName(...), ...), which always calls
    ' kernel32's GetLongPathName and so throws here; these tests take the branches that do not.
    Private ReadOnly Folder As String = TempFolder()
    ''' <summary>
    ''' The expected path is built with a backslash and the lower-case name as written on disk.
    ''' </summary>
    Private ReadOnly Tool As String = Folder & "\w8tool.cmd"

    Public Sub New()
        IO.File.WriteAllText(Path.Combine(Folder, "w8tool.cmd"), "")
        ' Folder goes first in the process PATH, so the parser finds w8tool.cmd there before any
        ' other folder. Each test instance adds it again.
        Environment.SetEnvironmentVariable("PATH", Folder & ";" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    <Fact>
    Public Sub FindsAFileNamedOnACommandLineThroughPath()
        Assert.Equal(Tool, ParseFilePath.GetFileImagePathFromCommandLine("w8tool.cmd /x"))
        Environment.SetEnvironmentVariable("W8MPCL_TOOL", "W8TOOL.CMD")
        ' The variable gives W8TOOL.CMD, yet the lower-case Tool is expected, so the case of the
        ' result does not come from the command line.
        Assert.Equal(Tool, ParseFilePath.GetFileImagePathFromCommandLine("%W8MPCL_TOOL% /x"))
        ' A trailing ",-109" is split off as the index. With no comma, the index is "0".
        Assert.Equal({Tool, "-109"}, MyClsIcon.SplitPathIndex("w8tool.cmd,-109"))
        Assert.Equal({Tool, "0"}, MyClsIcon.SplitPathIndex("w8tool.cmd"))
        Assert.Equal("", ParseFilePath.GetFileImagePathFromCommandLine("nosuchw8tool.cmd"))
    End Sub

    <Fact>
    Public Sub GetPathextSplitsTheVariable()
        Environment.SetEnvironmentVariable("PATHEXT", ".COM;.CMD")
        Assert.Equal({".COM", ".CMD"}, ParseFilePath.GetPATHEXT().Cast(Of String).ToArray())
        Environment.SetEnvironmentVariable("PATHEXT", Nothing)
        ' With PATHEXT unset, the result is one empty string, not an empty array.
        Assert.Equal({""}, ParseFilePath.GetPATHEXT().Cast(Of String).ToArray())
    End Sub

    <Fact>
    Public Sub CheckFixPutsTheSystemFolderBeforeTheMachinesOwnPath()
        Const EnvironmentKey As String = "SYSTEM\CurrentControlSet\Control\Session Manager\Environment"
        Dim processPath As String = Environment.GetEnvironmentVariable("PATH")
        ' The machine's stored Path lacks the system folder, so the check has something to add in
        ' front.
        Registry.LocalMachine.CreateSubKey(EnvironmentKey).SetValue("Path", "%ProgramFiles%\Tool", RegistryValueKind.ExpandString)
        ' The process PATH is set to Folder alone, so the assertion can show that it does not leak
        ' into the stored value. The Finally puts PATH back even if the check throws.
        Environment.SetEnvironmentVariable("PATH", Folder)
        Try
            ParseFilePath.CheckFixEnvironmentVariablesPathAndEXT()
        Finally
            Environment.SetEnvironmentVariable("PATH", processPath)
        End Try

        Using key = Registry.LocalMachine.OpenSubKey(EnvironmentKey, True)
            ' The process's own entries stay out, and the value stays expandable.
            Assert.Equal("%SystemRoot%\System32;%ProgramFiles%\Tool", key.GetValue("Path", Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames))
            Assert.Equal(RegistryValueKind.ExpandString, key.GetValueKind("Path"))
            ' The value is removed so that later runs start without it.
            key.DeleteValue("Path")
        End Using
    End Sub

    <Fact>
    Public Sub FilePatternMatchesAWholePath()
        ' The pattern's result passes through GetLongPathName (see above), so it is checked here
        ' as GetFileImagePathFromCommandLine applies it.
        Dim pattern = GetType(ParseFilePath).GetField("regexFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The match stops at the space, so the switch after the path is not part of it.
        Assert.Equal("c:\windows\notepad.exe", Text.RegularExpressions.Regex.Match("c:\windows\notepad.exe /a", pattern.GetValue(Nothing)).Value)
    End Sub
End Class

Public Class FileOperateTests
    <Fact>
    Public Sub ShellMoveOfTheContentsStripsTheTrailingBackslashAndEndsBothLists()
        Dim target As String = Path.Combine(TempFolder(), "to")
        ' The shell call itself needs Windows; what it was given is left in the shared structure.
        Assert.ThrowsAny(Of Exception)(Function() FileOperate.ShellMove("D:\src\", target, False, False))

        Dim field = GetType(FileOperate).GetField("SHFileOp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim op As Object = field.GetValue(Nothing)
        ' The trailing backslash of "D:\src\" is dropped before "\*" is added. The single NUL plus
        ' the string's own terminator gives the double-NUL end that SHFileOperation needs for its
        ' file lists.
        Assert.Equal("D:\src\*" & ChrW(0), op.GetType().GetField("pFrom").GetValue(op))
        Assert.Equal(target & ChrW(0), op.GetType().GetField("pTo").GetValue(op))
        ' The target folder is created before the shell call fails.
        Assert.True(Directory.Exists(target))
    End Sub
End Class

Public Class MiscTests
    <Fact>
    Public Sub MatchGuidAcceptsGuidsWithOrWithoutBraces()
        Assert.True(MatchExtractGUID.MatchGUID("{01234567-89ab-cdef-0123-456789abcdef}"))
        ' Text after the GUID is allowed, but a character before it is not (next line), so the
        ' match is anchored at the start.
        Assert.True(MatchExtractGUID.MatchGUID("01234567-89AB-CDEF-0123-456789ABCDEF\tail"))
        Assert.False(MatchExtractGUID.MatchGUID("x01234567-89ab-cdef-0123-456789abcdef"))
    End Sub

    <Fact>
    Public Sub ExtractGuidTakesTheTrailingGuidOrHandlerPath()
        Const Id As String = "{01234567-89ab-cdef-0123-456789abcdef}"
        Dim handler As String = Id & "\shellex\ContextMenuHandlers\" & Id
        Assert.Equal(Id, MatchExtractGUID.ExtractGUID("HKEY_CLASSES_ROOT\CLSID\" & Id, False))
        ' With True, the whole handler path from the first GUID is returned. A plain CLSID key
        ' then gives "".
        Assert.Equal(handler, MatchExtractGUID.ExtractGUID("HKEY_CLASSES_ROOT\CLSID\" & handler, True))
        Assert.Equal("", MatchExtractGUID.ExtractGUID("HKEY_CLASSES_ROOT\CLSID\" & Id, True))
    End Sub

    <Fact>
    Public Sub IsEvenHandlesNegativeNumbers()
        Assert.True(MathClass.IsEven(-4))
        Assert.False(MathClass.IsEven(-3))
        Assert.True(MathClass.IsEven(0))
        Assert.False(MathClass.IsEven(7))
    End Sub

    <Fact>
    Public Sub NoOtherInstanceIsRunning()
        ' No second copy of the test process is running, so there is nothing to activate.
        Assert.False(InstanceRunning.ActivateExistingInstance())
    End Sub

    <Fact>
    Public Sub TasksAreCreatedFoundAndDeleted()
        Const Name As String = "W8MPCL.Tests task"
        Dim app As String = Path.Combine(TempFolder(), "App.exe")

        Assert.True(W8MPCL.TaskScheduler.CreateTaskOnLog(Name, app, "/Min"))

        ' The application path is matched regardless of case.
        Assert.True(W8MPCL.TaskScheduler.TaskExist(app.ToUpper))
        ' Parameters are compared regardless of case too, so "/min" matches "/Min" and "/max" does
        ' not.
        Assert.True(W8MPCL.TaskScheduler.TaskExist(app, True, "/min"))
        Assert.False(W8MPCL.TaskScheduler.TaskExist(app, True, "/max"))
        ' Creating again under the same name succeeds and leaves the task without parameters, so
        ' the "/min" check below fails.
        Assert.True(W8MPCL.TaskScheduler.CreateTaskOnLog(Name, app))
        Assert.False(W8MPCL.TaskScheduler.TaskExist(app, True, "/min"))
        Assert.True(W8MPCL.TaskScheduler.DeleteTask(Name))
        Assert.False(W8MPCL.TaskScheduler.TaskExist(app))
    End Sub
End Class
