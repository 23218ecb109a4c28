Imports System.Management
Imports Microsoft.Win32

Public Class SystemRestore
    '  RestorePointType
    '  APPLICATION_INSTALL, APPLICATION_UNINSTALL, DEVICE_DRIVER_INSTALL, 
    '  MODIFY_SETTINGS, CHECKPOINT, 
    Public Shared Function CreateSystemPoint(ByVal RestorePointName As String) As Boolean
        Try
            Dim objRestore As Object = GetObject("winmgmts://./root/default")
            Dim errResult As String

            ' The WMI method returns a numeric code; converted to text, only "0" counts as
            ' success, and any other code or an exception yields False.
            errResult = objRestore.CreateRestorePoint(RestorePointName, 12, 100)

            If errResult = "0" Then
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' Calls the WMI SystemRestore class's Enable or Disable method, with DriveLetter passed
    ''' unchanged as its Drive argument.
    ''' </summary>
    Public Shared Function EnableSRForPartitoin(ByVal Enable As Boolean, ByVal DriveLetter As String) As Boolean

        Try
            Dim Scope As New ManagementScope("\\.\ROOT\default")
            Dim Path As New ManagementPath("SystemRestore")
            Dim Options As New ObjectGetOptions()
            Dim SystemRestore As New ManagementClass(Scope, Path, Options)
            Dim Command As String

            If Enable = True Then
                Command = "Enable"
            Else
                Command = "Disable"
            End If

            Dim Args As ManagementBaseObject = SystemRestore.GetMethodParameters(Command)
            Args("Drive") = DriveLetter

            ' The method's return value is not inspected, so True means only that the call raised
            ' no exception.
            Call SystemRestore.InvokeMethod(Command, Args, Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
