' Shared by the ICASLS64 (icacls) and RegOwner stand-ins: the owner and access entries they keep
' for each file or registry path, in a text file of their own, since neither Windows security
' descriptors nor the tools that edit them exist here.

Imports System.IO

''' <summary>
''' One path's owner and entries.
''' </summary>
Public Class AclRecord
    Public Owner As String = ""
    Public Entries As New List(Of String)
End Class

''' <summary>
''' Records by path (any case), read from and written to lines of "path TAB owner TAB entry|entry";
''' a backup file made by /save or -sf has the same form.
''' </summary>
Public Class AclStore
    Public ReadOnly Records As New Dictionary(Of String, AclRecord)(StringComparer.OrdinalIgnoreCase)

    Public Shared Function Load(ByVal FileName As String) As AclStore
        Dim store As New AclStore
        If File.Exists(FileName) Then
            For Each line As String In File.ReadAllLines(FileName)
                Dim parts() As String = line.Split(ControlChars.Tab)
                If parts.Length <> 3 Then Throw New InvalidDataException("Not an ACL line: " & line)
                Dim record As AclRecord = store.Item(parts(0))
                record.Owner = parts(1)
                record.Entries = New List(Of String)(parts(2).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries))
            Next
        End If
        Return store
    End Function

    ''' <summary>
    ''' The record of a path, made empty when it has none.
    ''' </summary>
    Public Function Item(ByVal PathName As String) As AclRecord
        If Not Records.ContainsKey(PathName) Then Records(PathName) = New AclRecord
        Return Records(PathName)
    End Function

    ''' <summary>
    ''' Writes the records of PathName and, with Recursive, of every path below it.
    ''' </summary>
    Public Sub Save(ByVal FileName As String, Optional ByVal PathName As String = Nothing, Optional ByVal Recursive As Boolean = True)
        Dim lines As New List(Of String)
        If PathName IsNot Nothing Then Item(PathName)
        For Each pair In Records
            If PathName Is Nothing OrElse String.Equals(pair.Key, PathName, StringComparison.OrdinalIgnoreCase) OrElse
                (Recursive AndAlso (pair.Key.StartsWith(PathName & "\", StringComparison.OrdinalIgnoreCase) OrElse
                                    pair.Key.StartsWith(PathName & "/", StringComparison.OrdinalIgnoreCase))) Then
                lines.Add(pair.Key & ControlChars.Tab & pair.Value.Owner & ControlChars.Tab & String.Join("|", pair.Value.Entries))
            End If
        Next
        File.WriteAllLines(FileName, lines)
    End Sub

    Public Shared ReadOnly Property StoreFile(ByVal Name As String) As String
        Get
            Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Directory.CreateDirectory(folder)
            Return Path.Combine(folder, Name)
        End Get
    End Property
End Class
