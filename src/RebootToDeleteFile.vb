Imports System.IO.Stream

Public Class RebootToDeleteFile

    Private Declare Function MoveFileEx Lib "kernel32" Alias "MoveFileExA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal dwFlags As Integer) As Integer
    Private Const MOVEFILE_DELAY_UNTIL_REBOOT As Integer = &H4

    ''' <summary>
    ''' MoveFileEx with no new name and the delay-until-reboot flag queues the file for deletion at
    ''' the next restart; only a result of exactly 1 gives True, and exceptions give False.
    ''' </summary>
    Public Shared Function RebootDelete(ByVal FileName As String) As Boolean

        Try

            If MoveFileEx(FileName, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT) = 1 Then Return True

        Catch ex As Exception

        End Try

        Return False

    End Function

End Class
