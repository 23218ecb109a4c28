Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Management

Public Class ParseFilePath
    ''' <summary>
    ''' Declares the kernel32 GetLongPathName call that ToLongPathName uses. It writes the long form
    ''' of an existing 8.3 short path (one with "~" parts) into the StringBuilder, up to cchBuffer
    ''' characters, and returns the length written.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetLongPathName( _
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpszShortPath As String, _
        ByVal lpszLongPath As Text.StringBuilder, ByVal cchBuffer As Integer) As Integer
    End Function

    ''' <summary>
    ''' GetFileImagePathFromCommandLine takes the first match of this pattern in a command line as
    ''' the file path. In the rundll32 branch, a match decides whether the extracted path is
    ''' returned as is or searched for on PATH.
    ''' </summary>
    Private Shared regexFile As String = "[\w\\:\.]*\.[xeplmcim]{3}"
    Public Shared Function GetFileImagePathFromCommandLine(ByVal strValue As String) As String
        If strValue <> "" Then
            If strValue.Contains("~") Then
                ' ToLongPathName returns its input unchanged when the lookup fails, for example
                ' when arguments follow the path. So the early return happens only when every "~"
                ' part was expanded.
                strValue = ToLongPathName(strValue)
                If Not strValue.Contains("~") Then
                    Return strValue
                End If
            End If
            If strValue.Contains("%") Then
                strValue = Trim(Environment.ExpandEnvironmentVariables(strValue))
            End If
            If strValue.Contains(Chr(34)) Then
                ' Quotes become backslashes, so a quoted value such as "C:\app\a.exe" turns into
                ' \C:\app\a.exe\ before the next step trims the trailing backslash.
                strValue = strValue.Replace(Chr(34), "\")
            End If
            If strValue.EndsWith("\") Then
                strValue = strValue.Remove(strValue.Length - 1, 1)
            End If
            strValue = ConvertSvchostPath(strValue)
            Try 'RunDll32
                ' ExtractDLLFromRundll32 calls back into this function with just the DLL part, so
                ' that part goes through the same chain a second time.
                If strValue.ToLower.Contains("rundll32.exe") Then
                    strValue = ExtractDLLFromRundll32(strValue)
                    If strValue <> "" Then
                        If Trim(System.Text.RegularExpressions.Regex.Match(strValue, regexFile).ToString) <> "" Then
                            Return strValue
                        Else
                            Return FullPathEnvironmentVariablesExist(strValue)
                        End If
                    Else
                        Return strValue
                    End If
                End If
            Catch ex As Exception

            End Try

            Try 'drvinst.exe
                If strValue.ToLower.Contains("drvinst.exe") Then
                    ' Only the bare executable name is looked up on PATH; the rest of the command
                    ' line is discarded.
                    strValue = FullPathEnvironmentVariablesExist("drvinst.exe")
                    Return strValue
                End If
            Catch ex As Exception

            End Try

            Try 'javaw.exe
                If strValue.ToLower.Contains("javaw.exe") Then
                    strValue = FullPathEnvironmentVariablesExist("javaw.exe")
                    Return strValue
                End If
            Catch ex As Exception

            End Try

            Try 'svchost -k
                ' The value is already lowercased here, so this matches a command line with
                ' "svchost -k" in any case, as long as it has no ".exe" between the name and "-k".
                If strValue.ToLower.Contains("svchost -k") Then
                    strValue = FullPathEnvironmentVariablesExist("svchost.exe")
                    Return strValue
                End If
            Catch ex As Exception

            End Try

            Try 'QuickTime
                ' The result is returned only if qttask.exe exists under this machine's Program
                ' Files folder; otherwise the value falls through to the generic handling below.
                If strValue.ToLower.StartsWith("c:\program files\quicktime") Then
                    If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\QuickTime\qttask.exe") Then
                        strValue = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\QuickTime\qttask.exe"
                        Return strValue
                    End If
                End If
            Catch ex As Exception

            End Try

            If strValue.Length > 3 Then
                Try
                    Dim str As String = Trim(System.Text.RegularExpressions.Regex.Match(strValue, regexFile).ToString)
                    If str <> "" Then
                        str = IIf(str.Contains("~"), ToLongPathName(str), str).ToString
                        Return str
                    Else 'No RegEx Expressions
                        ' A bare word such as "notepad" is tried with each PATHEXT extension
                        ' appended. File.Exists resolves these relative to the current directory,
                        ' not PATH. If none exists, the function returns "" without reaching the
                        ' PATH search below.
                        If System.Text.RegularExpressions.Regex.IsMatch(strValue, "^[\w]{1,256}$") Then  'Only letters and numbers
                            For Each strSingleEXT As String In GetPATHEXT()
                                str = strValue + strSingleEXT
                                str = IIf(str.Contains("~"), ToLongPathName(str), str).ToString
                                If File.Exists(str) Then
                                    Return str
                                End If
                            Next
                            Return ""
                        End If
                        ' For a value with no folder part, only the first space-separated token is
                        ' kept. For example, "cmd /c dir" becomes "cmd".
                        If Not strValue.Contains("\") Then
                            strValue = strValue.Split(CChar(" "))(0).Trim(Chr(34))
                        End If
                        ' For a name without an extension, each PATHEXT extension is tried on PATH
                        ' in list order, and the first file found is returned. For example, "cmd"
                        ' is tried as "cmd.COM", then "cmd.EXE".
                        If Not strValue.Contains(".") Then
                            For Each FileExt As String In GetPATHEXT()
                                str = strValue & FileExt
                                str = FullPathEnvironmentVariablesExist(str)
                                If str <> "" Then
                                    str = IIf(str.Contains("~"), ToLongPathName(str), str).ToString
                                    Return str
                                End If
                            Next
                        End If
                    End If
                    ' This is the last resort: a PATH search for the value as it stands. Any
                    ' exception in this block leaves the function to return "".
                    Return FullPathEnvironmentVariablesExist(strValue)
                Catch
                End Try
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Takes the text after "rundll32.exe" (with or without an opening quote) and keeps the part
    ''' before the first comma, which drops the entry-point name. For example, rundll32.exe
    ''' shell32.dll,Control_RunDLL gives "shell32.dll". The text is lowercased first, and any
    ''' exception, such as a split with no second part, returns "".
    ''' </summary>
    Public Shared Function ExtractDLLFromRundll32(ByVal strRundll As String) As String
        Try
            If strRundll <> "" Then  'Contains!
                strRundll = strRundll.ToLower
                If Not strRundll.Contains("rundll32.exe """) Then
                    strRundll = Trim(System.Text.RegularExpressions.Regex.Split(strRundll, "rundll32.exe")(1))
                ElseIf strRundll.Contains("rundll32.exe """) Then
                    strRundll = Trim(System.Text.RegularExpressions.Regex.Split(strRundll, "rundll32.exe """)(1))
                Else
                    Return ""

                End If
                Dim dllfilereturn As String = strRundll.Split(CChar(","))(0)
                If dllfilereturn <> "" Then  'dll File
                    If dllfilereturn.Contains("""") Then
                        dllfilereturn = Trim(dllfilereturn.Replace("""", ""))
                    End If
                    ' GetSystemRoot returns a drive root such as "C:\", so without its backslash it
                    ' gives the drive, "C:".
                    If dllfilereturn.StartsWith("\") Then
                        dllfilereturn = GetSystemRoot().TrimEnd("\"c) & dllfilereturn
                    End If
                    If Not dllfilereturn.Contains(".") Then
                        dllfilereturn = dllfilereturn & "\"
                    End If
                End If
                dllfilereturn = IIf(dllfilereturn.Contains("~"), ToLongPathName(dllfilereturn), dllfilereturn).ToString
                ' The extracted DLL path goes through the full command-line parser, including the
                ' PATH search for names without a folder.
                Return GetFileImagePathFromCommandLine(dllfilereturn)
            End If
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the first folder-plus-FileName combination that exists, or "". It searches the
    ''' process PATH first, then registry subkeys of the system Environment key whose name equals
    ''' FileName, ignoring case, and reads each one's "path" value. A missing key or value raises an
    ''' exception that is caught, so the result is "".
    ''' </summary>
    Private Shared Function FullPathEnvironmentVariablesExist(ByVal FileName As String) As String
        Try
            Dim strPath As String = ""
            ' The loop matches the variable name in any case and stops at the first hit. If there
            ' is no PATH, strPath stays "", and the split yields a single empty entry, so only "\"
            ' & FileName is tested.
            For Each hi As DictionaryEntry In Environment.GetEnvironmentVariables
                If hi.Key.ToString.ToLower = "path" Then
                    strPath = hi.Value.ToString
                    Exit For
                End If
            Next
            For Each strSinglePath As String In strPath.Split(CChar(";"))
                Dim str As String
                If strSinglePath.EndsWith("\") Then
                    str = strSinglePath & FileName
                Else
                    str = strSinglePath & "\" & FileName
                End If
                ' Entries are joined with exactly one backslash, so "C:\Tools" and "C:\Tools\"
                ' both give C:\Tools\FileName.
                If FileExist(str) Then
                    Return str
                End If
            Next

            Dim regSysEnv As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Environment")
            'SYSTEM\CurrentControlSet\Control\Session Manager\Environment
            For Each strSysKey As String In regSysEnv.GetSubKeyNames
                If strSysKey.ToLower = FileName.ToLower Then
                    Dim strPath2 As String = regSysEnv.OpenSubKey(strSysKey).GetValue("path").ToString
                    If strPath2.EndsWith("\") OrElse strPath2.EndsWith("/") Then
                        strPath2 = strPath2.Remove(strPath2.Length - 1, 1) 'Remove the /  or \ if there is a / or \ on the end
                    End If
                    Dim str As String = strPath2 & "\" & FileName
                    If FileExist(str) Then
                        Return str
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reads the process PATH and PATHEXT and writes at most one missing entry for each back at
    ''' machine scope; a missing PATH entry is put in front of the machine's own Path value, as
    ''' stored. Each ElseIf chain stops at the first missing item, so restoring several
    ''' missing items takes several calls. Any failure, including missing rights to write machine
    ''' variables, is swallowed.
    ''' </summary>
    Public Shared Sub CheckFixEnvironmentVariablesPathAndEXT()
        Dim alstPathEnv As New ArrayList
        Dim strPath As String = ""
        Dim strPathL As String = ""
        Try
            For Each hi As DictionaryEntry In Environment.GetEnvironmentVariables
                If hi.Key.ToString.ToLower = "path" Then
                    strPath = hi.Value.ToString
                    strPathL = strPath.ToLower
                    Exit For
                End If
            Next
            ' Entries are lowercased and compared whole, so "c:\windows\system32\" with a trailing
            ' backslash does not count as a match for the expanded System32 folder.
            alstPathEnv.AddRange(strPathL.Split(CChar(";")))
        Catch
        End Try

        Try
            ' The process PATH also holds the user's entries, expanded, so the machine's value is
            ' read from the registry unexpanded and written back as an expandable string.
            Dim regSysEnv As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Environment", True)
            Dim strMachinePath As String = regSysEnv.GetValue("Path", "", RegistryValueOptions.DoNotExpandEnvironmentNames).ToString
            If Not alstPathEnv.Contains(System.Environment.ExpandEnvironmentVariables("%SystemRoot%\System32").ToLower) Then
                ' The missing folder is prepended in its unexpanded %...% form. For example, a
                ' machine Path of "%SystemRoot%;C:\" becomes
                ' "%SystemRoot%\System32;%SystemRoot%;C:\".
                regSysEnv.SetValue("Path", "%SystemRoot%\System32;" & strMachinePath, RegistryValueKind.ExpandString)
            ElseIf Not alstPathEnv.Contains(System.Environment.ExpandEnvironmentVariables("%SystemRoot%").ToLower) Then
                regSysEnv.SetValue("Path", "%SystemRoot%;" & strMachinePath, RegistryValueKind.ExpandString)
            ElseIf Not alstPathEnv.Contains(System.Environment.ExpandEnvironmentVariables("%SystemDrive%\").ToLower) Then
                regSysEnv.SetValue("Path", "%SystemDrive%\;" & strMachinePath, RegistryValueKind.ExpandString)
            End If
            regSysEnv.Close()
        Catch
        End Try


        Dim alstPath As New ArrayList
        Dim strPathEXT As String = ""
        Dim strPathEXTL As String = ""
        Try
            For Each hi As DictionaryEntry In Environment.GetEnvironmentVariables
                If hi.Key.ToString.ToLower = "pathext" Then
                    strPathEXT = hi.Value.ToString
                    strPathEXTL = strPathEXT.ToLower
                    Exit For
                End If
            Next
            ' If PATHEXT is missing, the list holds only "", so the first check below finds ".com"
            ' absent and writes ".COM;" followed by an empty value.
            alstPath.AddRange(strPathEXTL.Split(CChar(";")))
        Catch
        End Try

        Try
            ' The checks run in a fixed order. For example, ".COM;.BAT" lacks ".exe" first and
            ' becomes ".EXE;.COM;.BAT", and ".cmd" would be added only on a later call.
            If Not alstPath.Contains(".com") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".COM;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".exe") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".EXE;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".bat") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".BAT;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".cmd") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".CMD;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".vbs") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".VBS;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".vbe") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".VBE;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".js") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".JS;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".jse") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".JSE;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".wsf") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".WSF;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".wsh") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".WSH;" & strPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not alstPath.Contains(".msc") Then
                Environment.SetEnvironmentVariable("PATHEXT", ".MSC;" & strPathEXT, EnvironmentVariableTarget.Machine)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Entries keep their stored case and order. A missing or empty PATHEXT yields a list holding
    ''' one "", so callers then try the bare name with no extension.
    ''' </summary>
    Public Shared Function GetPATHEXT() As ArrayList  'Returns the Environment Variable PATHEXT and splits it into an Arraylist
        Dim alstPath As New ArrayList
        Try
            Dim strPath As String = ""
            For Each hi As DictionaryEntry In Environment.GetEnvironmentVariables
                If hi.Key.ToString.ToLower = "pathext" Then
                    strPath = hi.Value.ToString
                    Exit For
                End If
            Next
            For Each strSinglePath As String In strPath.Split(CChar(";"))
                alstPath.Add(strSinglePath)
            Next
        Catch
        End Try
        Return alstPath
    End Function

    ''' <summary>
    ''' Any exception from File.Exists is reported as False, so callers move on to the next
    ''' candidate.
    ''' </summary>
    Private Shared Function FileExist(ByVal FileName As String) As Boolean
        Try
            If File.Exists(FileName) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function GetSystemRoot() As String
        ' This takes the parent of the parent of the system directory. For example,
        ' C:\Windows\System32 gives C:\Windows, then C:\.
        Return System.IO.Directory.GetParent(System.IO.Directory.GetParent(Environment.SystemDirectory).ToString).ToString
    End Function

    Public Shared Function ToLongPathName(ByVal shortName As String) As String
        ' The buffer holds 256 characters. If the call fails, for example because the path does
        ' not exist, the buffer stays empty, and the short name is returned unchanged.
        Dim sb As New Text.StringBuilder(256)
        Dim len As Integer = sb.Capacity
        GetLongPathName(shortName, sb, len)
        Dim longName As String = sb.ToString()
        If longName <> "" Then
            Return longName
        Else
            Return shortName
        End If
    End Function

    ''' <summary>
    ''' Always returns the lowercased input. A reference to "svchost.ex" in the system directory
    ''' that lacks the final "e" is completed. For example, c:\windows\system32\svchost.ex -k
    ''' netsvcs becomes c:\windows\system32\svchost.exe -k netsvcs. Exceptions are swallowed and
    ''' leave the value as it stood.
    ''' </summary>
    Private Shared Function ConvertSvchostPath(ByVal SvchostPath As String) As String
        Try
            SvchostPath = SvchostPath.ToLower
            If (SvchostPath.Contains(Environment.SystemDirectory.ToLower & "\svchost.ex") _
                AndAlso Not SvchostPath.Contains(Environment.SystemDirectory.ToLower & "\svchost.exe")) Then
                SvchostPath = SvchostPath.Replace(Environment.SystemDirectory.ToLower & "\svchost.ex", Environment.SystemDirectory.ToLower & "\svchost.exe")
            End If
        Catch ex As Exception
        End Try
        Return SvchostPath
    End Function
End Class
