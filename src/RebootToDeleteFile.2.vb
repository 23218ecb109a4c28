''' <summary>
''' Schedules a file for deletion at the next restart through the ANSI MoveFileEx call.
''' </summary>
Public Class RebootToDeleteFile

#Region "重启删除文件API函数"
    Private Declare Function MoveFileEx Lib "kernel32" Alias "MoveFileExA" _
       (ByVal existingFileName As String, _
       ByVal newFileName As String, ByVal _
       flags As Integer) As Integer

    Const MOVEFILE_DELAY_UNTIL_REBOOT = 4

    'flags:
    'MOVEFILE_DELAY_UNTIL_REBOOT,则newFileName必须为null，
    '当操作系统重新启动时，文件删除
#End Region

    '通过重启删除指定文件
    Public Shared Function RebootDelete(FileName As String) As Boolean
        Try
            ' Only a return of exactly 1 counts as success. An exception also yields False.
            If RebootToDeleteFile.MoveFileEx(FileName, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT) = 1 Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
