' Turns a command line into the path of the file it runs, or "" when no file is found.
' GetFileImagePathFromCommandLine cleans up the text, then tries fixed cases for rundll32,
' wscript, two named DLLs and caspol, then a pattern built from PATHEXT, then a search of PATH and
' of registry subkeys. ExtractDLLFromRundll32 passes the DLL part of a rundll32 line back into it.
' The pattern is shared state, built from the process PATHEXT when the class is first used.
' CheckFixEnvironmentVariablesPathAndEXT separately adds missing default entries to the machine
' PATH and PATHEXT, and nearly every step swallows exceptions.
Imports System.Text
Public Class ParseFilePath
    ''' <summary>
    ''' Built once, when the class is first used, from the PATHEXT in effect then. Later changes to
    ''' PATHEXT, including those made by CheckFixEnvironmentVariablesPathAndEXT, don't reach this
    ''' pattern. The extensions lose their dots, which the pattern writes before them, and match in
    ''' any case, since the command line is lowercased; the folders may run from a drive down.
    ''' </summary>
    Private Shared x64ProgramPathRegExExtract As String = "(?i)[a-zA-Z0-9 _\-\(\)\.:\\]+\\[a-zA-Z0-9 _\-\(\)\.]+\.(" + [String].Join("|", GetPATHEXT.ToArray).Replace(".", "") + ")\b"
    ''' <summary>
    ''' Declared Auto, so the Unicode or ANSI entry point is chosen at run time; it returns a
    ''' length, which ToLongPathName does not read.
    ''' </summary>
    Public Declare Auto Function GetLongPathName Lib "kernel32.dll" (ByVal lpszShortPath As String, ByVal lpszLongPath As StringBuilder, ByVal cchBuffer As Integer) As Integer
    Public Shared Function GetFileImagePathFromCommandLine(strValue As String) As String
        If Not strValue = "" Then
            If strValue.Contains("~") Then
                ' A full command line with arguments usually fails to convert and comes back
                ' unchanged, still holding its "~", so it goes on through the other steps. Only a
                ' string that converts fully returns here, and it skips all further cleanup.
                strValue = ToLongPathName(strValue)
                If Not strValue.Contains("~") Then
                    Return strValue
                End If
            End If
            ' Expansion comes before the rundll32 and pattern checks, so %SystemRoot%-style paths
            ' become rooted and can match the pattern.
            If strValue.Contains("%") Then
                strValue = Trim(Environment.ExpandEnvironmentVariables(strValue))
            End If
            ' Each pair of adjacent double quotes becomes one backslash, e.g. a""b.exe becomes
            ' a\b.exe.
            If strValue.Contains("""" + """") Then
                strValue = strValue.Replace("""" + """", "\")
            End If
            ' Only one trailing backslash is removed.
            If strValue.EndsWith("\") Then
                strValue = strValue.Remove(strValue.Length - 1, 1)
            End If
            strValue = CorrectSystemDirectoryCaseInsensitiveStr(strValue)
            Try
                ' If this block throws, strValue may already hold the extracted DLL text when the
                ' later checks run.
                If strValue.ToLower.Contains("rundll32.exe") Then
                    strValue = ExtractDLLFromRundll32(strValue)
                    If Not strValue = "" Then
                        ' A result shaped like "folder\file.ext" or "c:\folder\file.ext" is taken as
                        ' the path. A bare file name is looked up on PATH instead.
                        Dim ExtractedFilePath = Trim(System.Text.RegularExpressions.Regex.Match(strValue, x64ProgramPathRegExExtract).ToString())
                        ' The pattern only matches an extension that was listed in PATHEXT when
                        ' the class loaded. Any other result, such as a .dll outside that list,
                        ' goes to the PATH search.
                        If Not ExtractedFilePath = "" Then
                            Return strValue
                        Else
                            Return GetFilePathFromWhereFileStr(strValue)
                        End If
                    Else
                        ' Here strValue is "", so an empty extraction ends the whole lookup.
                        Return strValue
                    End If
                End If
            Catch ex As Exception
            End Try
            Try
                ' Any line naming wscript resolves to wscript.exe on PATH; the script it would run
                ' is not returned.
                If strValue.ToLower.Contains("wscript") Then
                    strValue = GetFilePathFromWhereFileStr("wscript.exe")
                    Return strValue
                End If
            Catch ex As Exception

            End Try
            Try
                ' As with wscript, the rest of the line is ignored and only the named DLL is
                ' looked up on PATH.
                If strValue.ToLower.Contains("sppcomapi.dll") Then
                    strValue = GetFilePathFromWhereFileStr("sppcomapi.dll")
                    Return strValue
                End If
            Catch ex As Exception
            End Try
            Try
                If strValue.ToLower.Contains("msihnd.dll") Then
                    strValue = GetFilePathFromWhereFileStr("msihnd.dll")
                    Return strValue
                End If
            Catch ex As Exception
            End Try
            Try
                ' Applies only to a line that starts with caspol, and only if that framework copy
                ' exists; otherwise the line falls through to the general search.
                If strValue.ToLower.StartsWith("caspol") AndAlso IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Windows).ToString + "\Microsoft.NET\Framework\v4.0.30319\caspol.exe") Then
                    strValue = Environment.GetFolderPath(Environment.SpecialFolder.Windows).ToString + "\Microsoft.NET\Framework\v4.0.30319\caspol.exe"
                    Return strValue
                End If
            Catch ex As Exception

            End Try
            If strValue.Length > 3 Then
                Try
                    ' The match is the first run of path characters ending in "\name.ext", with
                    ' ext taken from PATHEXT. Example: "c:\program files\app\run.exe" -x gives
                    ' c:\program files\app\run.exe, because the leading quote is not in the
                    ' character class.
                    Dim ExtractedFilePath = Trim(System.Text.RegularExpressions.Regex.Match(strValue, x64ProgramPathRegExExtract).ToString())
                    If Not ExtractedFilePath = "" Then
                        ' IIf evaluates both of its arguments, so ToLongPathName is called either
                        ' way; only the chosen value is kept.
                        ExtractedFilePath = IIf(ExtractedFilePath.Contains("~"), ToLongPathName(ExtractedFilePath), ExtractedFilePath).ToString
                        Return ExtractedFilePath
                    Else

                        ' IsMatch is unanchored, so an "s" plus two letters, then a space and more
                        ' text, anywhere in the line takes this branch. Each PATHEXT extension is
                        ' appended to the whole line and checked as a file path, relative to the
                        ' current folder when not rooted. If none exists the result is "", with no
                        ' PATH search.
                        If System.Text.RegularExpressions.Regex.IsMatch(strValue, "s[a-z][a-z] ['a-z A-Z 0-9 *]+") Then
                            For Each extension In GetPATHEXT
                                ExtractedFilePath = strValue + extension
                                ExtractedFilePath = IIf(ExtractedFilePath.Contains("~"), ToLongPathName(ExtractedFilePath), ExtractedFilePath).ToString
                                If IO.File.Exists(ExtractedFilePath) Then
                                    Return ExtractedFilePath
                                End If
                            Next
                            Return ""
                        End If

                        ' Keeps the first space-separated token without its quotes, e.g. notepad
                        ' c:\x.txt gives notepad. Lines that contain system32 keep their spaces.
                        If Not strValue.Contains("system32") Then
                            strValue = strValue.Split(" ")(0).Trim(""""c)
                        End If

                        ' For a bare name, each PATHEXT extension is tried on PATH in order, e.g.
                        ' notepad tries notepad.COM, then notepad.EXE. A name that already ends in
                        ' .exe tries notepad.exe.COM and so on before the plain lookup below.
                        If Not strValue.Contains(".dll") Then
                            For Each extension In GetPATHEXT
                                ExtractedFilePath = strValue + extension
                                ExtractedFilePath = GetFilePathFromWhereFileStr(ExtractedFilePath)
                                If Not ExtractedFilePath = "" Then
                                    ExtractedFilePath = IIf(ExtractedFilePath.Contains("~"), ToLongPathName(ExtractedFilePath), ExtractedFilePath).ToString

                                    Return ExtractedFilePath
                                End If
                            Next
                        End If

                        ' The last resort is the token as written, which is how DLL names and
                        ' names that carry their extension are found.
                        Return GetFilePathFromWhereFileStr(strValue)
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Lowercases the line, takes the text after rundll32.exe (after its opening quote when one
    ''' follows), cuts it at the first comma and resolves that DLL name through
    ''' GetFileImagePathFromCommandLine. Returns "" on empty input or on any exception, including a
    ''' line with no rundll32.exe, where the split has no second part.
    ''' </summary>
    Public Shared Function ExtractDLLFromRundll32(strRundll As String) As String
        Try
            If Not strRundll = "" Then
                strRundll = strRundll.ToLower
                If Not strRundll.Contains("rundll32.exe """) Then
                    ' Regex.Split treats the dots as any character and splits at every occurrence;
                    ' only the part after the first one is kept.
                    strRundll = Trim(System.Text.RegularExpressions.Regex.Split(strRundll, "rundll32.exe")(1))
                ElseIf strRundll.Contains("rundll32.exe """) Then
                    strRundll = Trim(System.Text.RegularExpressions.Regex.Split(strRundll, "rundll32.exe """)(1))
                Else
                    Return ""
                End If
                ' Example: shell32.dll,control_rundll gives shell32.dll; a line with no comma is
                ' kept whole.
                Dim strSplitComma = strRundll.Split(",")(0)
                If Not strSplitComma = "" Then
                    If strSplitComma.Contains("""") Then
                        strSplitComma = Trim(strSplitComma.Replace("""", ""))
                    End If
                    ' Example: with the system folder at c:\windows\system32, system32\shell32.dll
                    ' becomes c:\windows\system32\shell32.dll.
                    If strSplitComma.StartsWith("system32") Then
                        ' The parent of the system folder is the Windows folder, e.g. C:\Windows.
                        strSplitComma = IO.Directory.GetParent(Environment.SystemDirectory).ToString + "\" + strSplitComma
                    End If
                    ' A name with no .dll, such as shell32, becomes shell32.dll.
                    If Not strSplitComma.Contains(".dll") Then
                        strSplitComma = strSplitComma + ".dll"
                    End If
                End If
                strSplitComma = IIf(strSplitComma.Contains("~"), ToLongPathName(strSplitComma), strSplitComma).ToString

                ' A plain DLL name holds no rundll32.exe, so the recursive call takes the general
                ' path, and the caller then checks its result against the pattern.
                Return GetFileImagePathFromCommandLine(strSplitComma)

            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function
    'Find filepath from Environment variables array str
    Private Shared Function GetFilePathFromWhereFileStr(strValue As String) As String
        ' Joins the name to each folder of the process PATH in order and returns the first path
        ' that exists. It then checks subkeys of the machine Environment key whose name equals the
        ' file name, ignoring case, and joins their Path value. Returns "" when nothing exists or
        ' anything throws, such as when the key is missing.
        Try
            Dim d1 As String
            Dim result As String = ""
            Dim result1 As String = ""
            For Each d In Environment.GetEnvironmentVariables()
                If CType(d, DictionaryEntry).Key.ToString.ToLower = "path" Then
                    result1 = CType(d, DictionaryEntry).Value.ToString
                    Exit For
                End If
            Next
            ' An empty entry, as from a trailing semicolon, yields "\name", which is looked for at
            ' the root of the current drive.
            For Each d1 In result1.Split(";")
                If d1.EndsWith("\") Then
                    result = d1 + strValue
                Else
                    result = d1 + "\" + strValue
                End If

                If CheckFileExists(result) Then
                    Return result
                End If
            Next
            Dim arraySub = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Environment")
            For Each d As String In arraySub.GetSubKeyNames
                If d.ToLower = strValue.ToLower Then
                    result = arraySub.OpenSubKey(d).GetValue("Path").ToString
                    ' One trailing slash or backslash is dropped before the name is joined.
                    If result.EndsWith("\") OrElse result.EndsWith("/") Then
                        result = result.Remove(result.Length - 1, 1)
                    End If
                    result = result + "\" + strValue
                    If CheckFileExists(result) Then
                        Return result
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Writes machine-level variables, so it needs rights to change them. Any failure is swallowed.
    ''' In each chain, only the first missing entry in the listed order is added per call. The
    ''' machine target leaves this process's own environment unchanged. A missing Path entry is put
    ''' in front of the machine's own Path value, as stored.
    ''' </summary>
    Public Shared Sub CheckFixEnvironmentVariablesPathAndEXT()
        ' Entries are compared whole and in lowercase, so c:\windows\system32\ with a trailing
        ' backslash does not count as c:\windows\system32. If no PATH is set, the list holds one
        ' empty string.
        Dim arayListPath = New ArrayList
        Dim strCurrentPath As String = ""
        Dim currentPath As String = ""

        Try
            For Each d In Environment.GetEnvironmentVariables()
                If CType(d, DictionaryEntry).Key.ToString.ToLower = "path" Then
                    strCurrentPath = CType(d, DictionaryEntry).Value.ToString
                    currentPath = strCurrentPath.ToLower
                    Exit For
                End If
            Next
            arayListPath.AddRange(currentPath.Split(";"))
        Catch ex As Exception

        End Try

        'Check default path of system32
        Try
            ' The process's PATH also holds the user's entries, expanded, so the machine's value is
            ' read from the registry unexpanded and written back as an expandable string, with the
            ' missing entry placed in front.
            Dim environmentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Environment", True)
            Dim machinePath As String = environmentKey.GetValue("Path", "", Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames).ToString
            ' Example: with SystemRoot at C:\Windows, the first check looks for
            ' c:\windows\system32. When that entry is present, the Windows folder and then Wbem
            ' are checked.
            If Not arayListPath.Contains(Environment.ExpandEnvironmentVariables("%SystemRoot%\system32").ToLower) Then
                environmentKey.SetValue("Path", "%systemroot%\system32;" + machinePath, Microsoft.Win32.RegistryValueKind.ExpandString)
            ElseIf Not arayListPath.Contains(Environment.ExpandEnvironmentVariables("%SystemRoot%").ToLower) Then
                environmentKey.SetValue("Path", "%systemroot%;" + machinePath, Microsoft.Win32.RegistryValueKind.ExpandString)
            ElseIf Not arayListPath.Contains(Environment.ExpandEnvironmentVariables("%SystemRoot%\System32\Wbem").ToLower) Then
                environmentKey.SetValue("Path", "%systemroot%\System32\Wbem;" + machinePath, Microsoft.Win32.RegistryValueKind.ExpandString)
            End If
            environmentKey.Close()
        Catch ex As Exception

        End Try

        ' The PATHEXT list is uppercased for the checks, but any write keeps the process value, in
        ' its own case, after the new entry.
        Dim arayListPathEXT = New ArrayList

        Dim strCurrentPathEXT As String = ""
        Dim currentPathEXT As String = ""

        Try
            For Each d In Environment.GetEnvironmentVariables()
                If CType(d, DictionaryEntry).Key.ToString.ToLower = "pathext" Then
                    strCurrentPathEXT = CType(d, DictionaryEntry).Value.ToString
                    currentPathEXT = strCurrentPathEXT.ToUpper
                    Exit For
                End If
            Next
            arayListPathEXT.AddRange(currentPathEXT.Split(";"))
        Catch ex As Exception

        End Try

        'Check default PATHEXT
        Try
            If Not arayListPathEXT.Contains(".COM") Then
                ' Example: with no PATHEXT set, strCurrentPathEXT is "" and the machine value
                ' becomes ".COM;".
                Environment.SetEnvironmentVariable("pathext", ".COM;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".EXE") Then
                Environment.SetEnvironmentVariable("pathext", ".EXE;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".BAT") Then
                Environment.SetEnvironmentVariable("pathext", ".BAT;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".VBS") Then
                Environment.SetEnvironmentVariable("pathext", ".VBS;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".JS") Then
                Environment.SetEnvironmentVariable("pathext", ".JS;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".WSH") Then
                Environment.SetEnvironmentVariable("pathext", ".WSH;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".MSC") Then
                Environment.SetEnvironmentVariable("pathext", ".MSC;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".PY") Then
                Environment.SetEnvironmentVariable("pathext", ".PY;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".PYW") Then
                Environment.SetEnvironmentVariable("pathext", ".PYW;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".INF") Then
                Environment.SetEnvironmentVariable("pathext", ".INF;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            ElseIf Not arayListPathEXT.Contains(".LNK") Then
                Environment.SetEnvironmentVariable("pathext", ".LNK;" + strCurrentPathEXT, EnvironmentVariableTarget.Machine)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the process PATHEXT entries in stored order and case, with their dots. A missing
    ''' PATHEXT gives a list of one empty string, so callers try the bare name once and the class
    ''' pattern's extension group is empty. Stray semicolons also add empty entries.
    ''' </summary>
    Public Shared Function GetPATHEXT() As ArrayList
        Dim arayListPathEXT = New ArrayList
        Dim strCurrentPathEXT As String = ""
        Try
            For Each d In Environment.GetEnvironmentVariables()
                If CType(d, DictionaryEntry).Key.ToString.ToLower = "pathext" Then
                    strCurrentPathEXT = CType(d, DictionaryEntry).Value.ToString
                    Exit For
                End If
            Next

            For Each item In strCurrentPathEXT.Split(";")

                arayListPathEXT.Add(item)
            Next
        Catch ex As Exception

        End Try

        Return arayListPathEXT
    End Function
    ''' <summary>
    ''' The Catch returns Nothing, which as a Boolean is False.
    ''' </summary>
    Private Shared Function CheckFileExists(strValue As String) As Boolean
        Try
            If IO.File.Exists(strValue) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Example: with the system folder at C:\Windows\System32, this returns C:\.
    ''' </summary>
    Private Shared Function GetParentDirectory() As String
        Return IO.Directory.GetParent(IO.Directory.GetParent(Environment.SystemDirectory.ToString).ToString).ToString
    End Function
    ''' <summary>
    ''' Uses a 256-character buffer and does not read the length the call returns. When nothing is
    ''' written to the buffer, as when the call fails, the input comes back unchanged.
    ''' </summary>
    Public Shared Function ToLongPathName(shortName As String) As String
        Dim longNameBuff As New StringBuilder(256)
        Dim longNameLen As Integer = longNameBuff.Capacity

        GetLongPathName(shortName, longNameBuff, longNameLen)
        Dim result As String = longNameBuff.ToString
        If Not result = "" Then
            Return result
        Else
            Return shortName
        End If
    End Function

    ''' <summary>
    ''' Lowercases the whole string, which every later step of GetFileImagePathFromCommandLine
    ''' relies on, then restores a capital S in the system32 segment after sysprep\..; e.g.
    ''' c:\windows\system32\sysprep\..\system32\a.exe becomes
    ''' c:\windows\system32\sysprep\..\System32\a.exe. On an exception it returns the string as
    ''' changed so far.
    ''' </summary>
    Private Shared Function CorrectSystemDirectoryCaseInsensitiveStr(strValue As String) As String
        Try
            strValue = strValue.ToLower()
            If strValue.Contains(Environment.SystemDirectory.ToLower + "\sysprep\..\system32") AndAlso Not strValue.Contains(Environment.SystemDirectory.ToLower + "\sysprep\..\System32") Then
                strValue = strValue.Replace(Environment.SystemDirectory.ToLower + "\sysprep\..\system32", Environment.SystemDirectory.ToLower + "\sysprep\..\System32")
            End If
        Catch ex As Exception

        End Try
        Return strValue
    End Function
End Class
