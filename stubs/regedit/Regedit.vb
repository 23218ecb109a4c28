' Stand-in for Windows' regedit.exe, which is not here: "/E file [key]" exports a key with its
' sub-keys (without a key, every hive) to a .reg file, and "/s file" imports one, over the
' registry that Microsoft.Win32.Registry reads on this machine. Exit code 0 on success, 1 if not.

Imports System.Text

Module Regedit
    Const Header As String = "Windows Registry Editor Version 5.00"

    Function Main(ByVal args() As String) As Integer
        Try
            If args.Length >= 2 AndAlso args(0).ToUpper = "/E" Then
                Dim text As New StringBuilder(Header & vbCrLf & vbCrLf)
                If args.Length = 2 Then
                    For Each hive As String In RegistryPath.Hives.Keys
                        ExportKey(RegistryPath.Hives(hive), hive, text)
                    Next
                Else
                    Dim key As RegistryKey = RegistryPath.OpenKey(args(2))
                    If key Is Nothing Then Return 1
                    ExportKey(key, args(2), text)
                End If
                ' regedit writes UTF-16 with a byte-order mark.
                File.WriteAllText(args(1), text.ToString, Encoding.Unicode)
                Return 0
            ElseIf args.Length = 2 AndAlso args(0).ToUpper = "/S" Then
                Import(args(1))
                Return 0
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
        Return 1
    End Function

    Sub ExportKey(ByVal key As RegistryKey, ByVal name As String, ByVal text As StringBuilder)
        ' Windows' regedit wraps long hex data onto lines ending in a backslash. This stub writes
        ' each value on one line; Import still reads wrapped lines.
        text.Append("[" & name & "]" & vbCrLf)
        For Each valueName As String In key.GetValueNames()
            text.Append(If(valueName = "", "@", Quote(valueName)) & "=" & FormatValue(key, valueName) & vbCrLf)
        Next
        text.Append(vbCrLf)
        For Each subName As String In key.GetSubKeyNames()
            Using subKey As RegistryKey = key.OpenSubKey(subName)
                ExportKey(subKey, name & "\" & subName, text)
            End Using
        Next
    End Sub

    Function Quote(ByVal s As String) As String
        Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

    Function FormatValue(ByVal key As RegistryKey, ByVal valueName As String) As String
        Dim value As Object = key.GetValue(valueName, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
        Select Case key.GetValueKind(valueName)
            Case RegistryValueKind.String
                Return Quote(CStr(value))
            Case RegistryValueKind.DWord
                Return "dword:" & CInt(value).ToString("x8")
            Case RegistryValueKind.QWord
                Return "hex(b):" & Hex(BitConverter.GetBytes(CLng(value)))
            Case RegistryValueKind.ExpandString
                Return "hex(2):" & Hex(Encoding.Unicode.GetBytes(CStr(value) & ChrW(0)))
            Case RegistryValueKind.MultiString
                Return "hex(7):" & Hex(Encoding.Unicode.GetBytes(String.Join(ChrW(0), CType(value, String())) & ChrW(0) & ChrW(0)))
            Case Else
                Return "hex:" & Hex(CType(value, Byte()))
        End Select
    End Function

    Function Hex(ByVal bytes() As Byte) As String
        Return BitConverter.ToString(bytes).Replace("-", ",").ToLower
    End Function

    ''' <summary>
    ''' Reads [key] sections and their "name"=value lines; a line ending in "\" continues on the
    ''' next, as regedit wraps long hex values.
    ''' </summary>
    Sub Import(ByVal fileName As String)
        Dim lines() As String = File.ReadAllLines(fileName)
        ' This stub accepts only the version 5.00 header, while Windows' regedit also imports
        ' REGEDIT4 files.
        If lines.Length = 0 OrElse lines(0).Trim <> Header Then Throw New InvalidDataException("Not a registry file: " & fileName)
        Dim key As RegistryKey = Nothing
        Dim i As Integer = 1
        While i < lines.Length
            Dim line As String = lines(i).Trim
            While line.EndsWith("\") AndAlso i + 1 < lines.Length AndAlso Not line.StartsWith("[")
                i += 1
                line = line.Substring(0, line.Length - 1) & lines(i).Trim
            End While
            i += 1
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                ' Windows' regedit deletes the key for a [-key] section and the value for name=-.
                ' In this stub, the first is looked up as a hive and the second has no type before
                ' a colon, so both make the import fail.
                key = RegistryPath.OpenKey(line.Substring(1, line.Length - 2), True)
                If key Is Nothing Then Throw New InvalidDataException("Unknown hive: " & line)
            ElseIf line <> "" AndAlso key IsNot Nothing Then
                Dim name As String = ""
                Dim rest As String
                If line.StartsWith("@=") Then
                    rest = line.Substring(2)
                Else
                    Dim close As Integer = ClosingQuote(line, 0)
                    name = Unquote(line.Substring(0, close + 1))
                    rest = line.Substring(close + 2)
                End If
                SetValue(key, name, rest)
            End If
        End While
    End Sub

    Function ClosingQuote(ByVal s As String, ByVal start As Integer) As Integer
        Dim j As Integer = start + 1
        While s(j) <> """"c
            If s(j) = "\"c Then j += 1
            j += 1
        End While
        Return j
    End Function

    Function Unquote(ByVal s As String) As String
        Dim result As New StringBuilder
        Dim j As Integer = 1
        While j < s.Length - 1
            If s(j) = "\"c Then j += 1
            result.Append(s(j))
            j += 1
        End While
        Return result.ToString
    End Function

    Sub SetValue(ByVal key As RegistryKey, ByVal name As String, ByVal data As String)
        If data.StartsWith("""") Then
            key.SetValue(name, Unquote(data), RegistryValueKind.String)
        ElseIf data.StartsWith("dword:") Then
            key.SetValue(name, Convert.ToInt32(data.Substring(6), 16), RegistryValueKind.DWord)
        Else
            Dim kind As String = data.Substring(0, data.IndexOf(":"c))
            Dim hexText As String = data.Substring(kind.Length + 1)
            Dim bytes As New List(Of Byte)
            For Each part As String In hexText.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                bytes.Add(Convert.ToByte(part, 16))
            Next
            Dim raw() As Byte = bytes.ToArray
            Select Case kind
                Case "hex"
                    key.SetValue(name, raw, RegistryValueKind.Binary)
                Case "hex(b)"
                    key.SetValue(name, BitConverter.ToInt64(raw, 0), RegistryValueKind.QWord)
                Case "hex(2)"
                    key.SetValue(name, Encoding.Unicode.GetString(raw).TrimEnd(ChrW(0)), RegistryValueKind.ExpandString)
                Case "hex(7)"
                    key.SetValue(name, Encoding.Unicode.GetString(raw).TrimEnd(ChrW(0)).Split(ChrW(0)), RegistryValueKind.MultiString)
                Case Else
                    Throw New InvalidDataException("Unknown value type: " & kind)
            End Select
        End If
    End Sub
End Module
