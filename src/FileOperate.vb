Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Delete|Move|Copy file|dir with shell api
''' </summary>
Public Class FileOperate

    ''' <summary>
    ''' Uses the ANSI entry point; the Short result is zero when the operation succeeds and nonzero
    ''' otherwise, and every public method returns it unchanged.
    ''' </summary>
    Private Declare Function SHFileOperation Lib "shell32.dll" Alias "SHFileOperationA" (ByRef lpFileOp As SHFILEOPSTRUCT) As Short

    ''' <summary>
    ''' hWnd and hNameMaps are never assigned in this class, so they stay zero on every call.
    ''' </summary>
    Private Structure SHFILEOPSTRUCT
        Dim hWnd As IntPtr
        Dim wFunc As Integer
        Dim pFrom As String
        Dim pTo As String
        Dim fFlags As Short
        Dim fAborted As Boolean
        Dim hNameMaps As Integer
        Dim sProgress As String
    End Structure

    ''' <summary>
    ''' The FOF_ values are separate bits, so summing them into fFlags acts as a bitwise Or.
    ''' </summary>
    Private Const FO_MOVE As Short = &H1
    Private Const FO_COPY As Short = &H2
    Private Const FO_DELETE As Short = &H3
    Private Const FOF_ALLOWUNDO As Short = &H40
    Private Const FOF_NOCONFIRMATION As Short = &H10
    Private Const FOF_NOERRORUI As Short = &H400
    Private Const FOF_SILENT As Short = &H4

    ''' <summary>
    ''' All four methods reuse this one shared structure, so a field a method leaves unset, such as
    ''' pTo during a delete, keeps what the previous call put there.
    ''' </summary>
    Private Shared SHFileOp As SHFILEOPSTRUCT

    ''' <summary>
    ''' Deletes permanently because FOF_ALLOWUNDO is left out; since sFile is ByRef, the caller's
    ''' variable keeps the null appended below.
    ''' </summary>
    Public Shared Function ShellDirectDelete(ByRef sFile As String, Optional ByVal ShowProgress As Boolean = True) As Short

        ' pFrom is read as a list of paths ended by an empty entry; this null plus the terminator
        ' added when marshalling closes the list for one path.
        sFile = sFile & ChrW(0)

        With SHFileOp

            .fAborted = True
            .wFunc = FO_DELETE
            .pFrom = sFile

            If ShowProgress Then
                ' &H10 + &H400 = &H410; adding FOF_SILENT gives &H414 and hides the progress
                ' dialog.
                .fFlags = FOF_NOCONFIRMATION + FOF_NOERRORUI
            Else
                .fFlags = FOF_NOCONFIRMATION + FOF_NOERRORUI + FOF_SILENT
            End If

        End With

        Return SHFileOperation(SHFileOp)

    End Function

    ''' <summary>
    ''' Differs from ShellDirectDelete only by FOF_ALLOWUNDO (&amp;H450, or &amp;H454 silent), which
    ''' sends the item to the Recycle Bin.
    ''' </summary>
    Public Shared Function ShellDelToRecycled(ByRef sFile As String, Optional ByVal ShowProgress As Boolean = True) As Short

        sFile = sFile & ChrW(0)

        With SHFileOp

            .fAborted = True
            .wFunc = FO_DELETE
            .pFrom = sFile

            If ShowProgress Then
                .fFlags = FOF_ALLOWUNDO + FOF_NOCONFIRMATION + FOF_NOERRORUI
            Else
                .fFlags = FOF_ALLOWUNDO + FOF_NOCONFIRMATION + FOF_NOERRORUI + FOF_SILENT
            End If

        End With

        Return SHFileOperation(SHFileOp)

    End Function

    Public Shared Function ShellMove(ByVal SourcePath As String, ByVal DsintedPath As String, Optional ByVal ShowProgress As Boolean = True, Optional ByVal MoveEntireDir As Boolean = True) As Short

        ' Makes sure pTo names an existing folder; DoEvents lets pending window messages run
        ' before the blocking shell call.
        If Not Directory.Exists(DsintedPath) Then Directory.CreateDirectory(DsintedPath)
        Application.DoEvents()

        If SourcePath.EndsWith("\") Then SourcePath = SourcePath.Remove(SourcePath.Length - 1, 1)
        If DsintedPath.EndsWith("\") Then DsintedPath = DsintedPath.Remove(DsintedPath.Length - 1, 1)

        With SHFileOp

            .fAborted = True

            .wFunc = FO_MOVE

            ' With MoveEntireDir, moving C:\A to D:\B gives D:\B\A; otherwise the pattern C:\A\*
            ' moves only the items inside A straight into D:\B.
            If MoveEntireDir = True Then
                .pFrom = SourcePath & ChrW(0)
            Else
                .pFrom = SourcePath & "\*" & ChrW(0)
            End If

            .pTo = DsintedPath & ChrW(0)

            If ShowProgress Then
                .fFlags = FOF_NOCONFIRMATION + FOF_NOERRORUI
            Else
                .fFlags = FOF_NOCONFIRMATION + FOF_NOERRORUI + FOF_SILENT
            End If

        End With

        Return SHFileOperation(SHFileOp)

    End Function

    ''' <summary>
    ''' Mirrors ShellMove with FO_COPY, so the source stays in place and the same folder-or-contents
    ''' choice applies.
    ''' </summary>
    Public Shared Function ShellCopy(ByVal SourcePath As String, ByVal DsintedPath As String, Optional ByVal ShowProgress As Boolean = True, Optional ByVal CopyEntireDir As Boolean = True) As Short

        If Not Directory.Exists(DsintedPath) Then Directory.CreateDirectory(DsintedPath)
        Application.DoEvents()

        If SourcePath.EndsWith("\") Then SourcePath = SourcePath.Remove(SourcePath.Length - 1, 1)
        If DsintedPath.EndsWith("\") Then DsintedPath = DsintedPath.Remove(DsintedPath.Length - 1, 1)

        With SHFileOp

            .fAborted = True

            .wFunc = FO_COPY

            If CopyEntireDir = True Then
                .pFrom = SourcePath & ChrW(0)
            Else
                .pFrom = SourcePath & "\*" & ChrW(0)
            End If

            .pTo = DsintedPath & ChrW(0)

            If ShowProgress Then
                .fFlags = FOF_NOCONFIRMATION + FOF_NOERRORUI
            Else
                .fFlags = FOF_NOCONFIRMATION + FOF_NOERRORUI + FOF_SILENT
            End If

        End With

        Return SHFileOperation(SHFileOp)

    End Function

End Class
