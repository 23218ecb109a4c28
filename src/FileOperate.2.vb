''' <summary>
''' Wraps the ANSI SHFileOperation shell call to delete, recycle, move or copy files and folders,
''' and returns its Short result, where zero means success. All four functions fill the one Shared
''' fileOp structure, so the fields they don't set (Hwnd, NameMappings, ProgressTitle, and To for
''' deletes) keep values from earlier calls. Path strings get an extra trailing null because the
''' shell reads a double-null-terminated list. Every call passes FOF_NOCONFIRMATION and
''' FOF_NOERRORUI. ShowProgress only decides whether FOF_SILENT hides the progress window.
''' </summary>
Public Class FileOperate

#Region "API定义"
    Private Declare Function SHFileOperation Lib "shell32.dll" Alias "SHFileOperationA" (ByRef lpFileOp As ShellOperationInfo) As Short
    ''' <summary>
    ''' Field order and types follow the shell's SHFILEOPSTRUCT layout, which the call reads by
    ''' position.
    ''' </summary>
    Private Structure ShellOperationInfo
        Dim Hwnd As IntPtr
        Dim Operation As Integer
        Dim From As String
        Dim [To] As String
        Dim Flags As Short
        Dim AnyOperationsAborted As Boolean
        Dim NameMappings As Integer
        Dim ProgressTitle As String
    End Structure
    Private Const FO_DELETE As Short = &H3
    Private Const FO_MOVE As Short = &H1
    Private Const FO_COPY As Short = &H2
    Private Const FOF_ALLOWUNDO As Short = &H40
    Private Const FOF_NOCONFIRMATION As Short = &H10
    Private Const FOF_SILENT As Short = 4
    Private Const FOF_NOERRORUI As Short = &H400
    Private Shared fileOp As ShellOperationInfo
#End Region

#Region "API实现函数"
    ''' <summary>
    ''' sFile is ByRef, so the caller's variable also gets the null that ends the list of paths.
    ''' </summary>
    Public Shared Function ShellDirectDelete(ByRef sFile As String, Optional ShowProgress As Boolean = True) As Short
        ' One null is added here, and the marshalled string's own terminator supplies the second
        ' that ends the list. Several paths can be passed by joining them with ChrW(0).
        sFile &= ChrW(0)
        fileOp.AnyOperationsAborted = True
        fileOp.Operation = FO_DELETE
        fileOp.From = sFile
        If ShowProgress Then
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_NOERRORUI
        Else
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_NOERRORUI Or FOF_SILENT
        End If
        Return SHFileOperation(fileOp)
    End Function
    Public Shared Function ShellDelToRecycled(ByRef sFile As String, Optional ShowProgress As Boolean = True) As Short
        sFile &= ChrW(0)
        fileOp.AnyOperationsAborted = True
        fileOp.Operation = FO_DELETE
        fileOp.From = sFile
        If ShowProgress Then
            ' FOF_ALLOWUNDO is the only difference from ShellDirectDelete, and it sends the items
            ' to the Recycle Bin instead of removing them.
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_ALLOWUNDO Or FOF_NOERRORUI
        Else
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_ALLOWUNDO Or FOF_NOERRORUI Or FOF_SILENT
        End If
        Return SHFileOperation(fileOp)
    End Function
    Public Shared Function ShellMove(SourcePath As String, DsintedPath As String, Optional ShowProgress As Boolean = True, Optional MoveEntireDir As Boolean = True) As Short
        ' The destination is created before the shell call, so it exists even if the move fails.
        If Not IO.Directory.Exists(DsintedPath) Then IO.Directory.CreateDirectory(DsintedPath)
        ' Lets pending window messages run before the shell call blocks this thread.
        Application.DoEvents()
        ' Trailing backslashes are stripped so the null and the \* suffix attach to a bare path.
        If SourcePath.EndsWith("\") Then SourcePath = SourcePath.Remove(SourcePath.Length - 1, 1)
        If DsintedPath.EndsWith("\") Then DsintedPath = DsintedPath.Remove(DsintedPath.Length - 1, 1)
        fileOp.AnyOperationsAborted = True
        fileOp.Operation = FO_MOVE
        ' With True, moving C:\a to D:\b ends as D:\b\a. With False, C:\a\* moves only the
        ' folder's contents into D:\b.
        If MoveEntireDir Then
            fileOp.From = SourcePath & ChrW(0)
        Else
            fileOp.From = SourcePath & "\*" & ChrW(0)
        End If
        fileOp.To = DsintedPath & ChrW(0)
        If ShowProgress Then
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_NOERRORUI
        Else
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_NOERRORUI Or FOF_SILENT
        End If
        Return SHFileOperation(fileOp)
    End Function
    ''' <summary>
    ''' Follows the same steps as ShellMove with FO_COPY, leaving the source in place.
    ''' </summary>
    Public Shared Function ShellCopy(SourcePath As String, DsintedPath As String, Optional ShowProgress As Boolean = True, Optional CopyEntireDir As Boolean = True) As Short
        If Not IO.Directory.Exists(DsintedPath) Then IO.Directory.CreateDirectory(DsintedPath)
        Application.DoEvents()
        If SourcePath.EndsWith("\") Then SourcePath = SourcePath.Remove(SourcePath.Length - 1, 1)
        If DsintedPath.EndsWith("\") Then DsintedPath = DsintedPath.Remove(DsintedPath.Length - 1, 1)
        fileOp.AnyOperationsAborted = True
        fileOp.Operation = FO_COPY
        If CopyEntireDir Then
            fileOp.From = SourcePath & ChrW(0)
        Else
            fileOp.From = SourcePath & "\*" & ChrW(0)
        End If
        fileOp.To = DsintedPath & ChrW(0)
        If ShowProgress Then
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_NOERRORUI
        Else
            fileOp.Flags = FOF_NOCONFIRMATION Or FOF_NOERRORUI Or FOF_SILENT
        End If
        Return SHFileOperation(fileOp)
    End Function
#End Region

End Class
