Imports System.Runtime.InteropServices

Public Class InstanceRunning

    Const SW_SHOWNORMAL As Integer = 1

    <DllImport("user32", CharSet:=CharSet.Ansi, EntryPoint:="ShowWindowAsync", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal cmdShow As Integer) As Boolean
    End Function

    <DllImport("user32", CharSet:=CharSet.Ansi, EntryPoint:="SetForegroundWindow", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the first other process with the same name whose main module has the same company
    ''' name, or Nothing.
    ''' </summary>
    Private Shared Function GetProcess() As Process
        Try
            ' Récupère le processus courant
            Dim p As Process = Process.GetCurrentProcess()
            ' Récupère les processus ayant le même nom
            Dim pc() As Process = Process.GetProcessesByName(p.ProcessName)
            Dim t As Process

            For Each t In pc
                ' Retour du processus s'il existe
                If t.Id <> p.Id Then
                    ' Reading MainModule of a process from another user or bitness throws; that
                    ' process is skipped and the search goes on.
                    Try
                        If p.MainModule.FileVersionInfo.CompanyName = t.MainModule.FileVersionInfo.CompanyName Then
                            Return t
                        End If
                    Catch exx As Exception
                    End Try
                End If
            Next
        Catch exx As Exception
        End Try

        Return Nothing
    End Function

    Private Shared Sub BringToFront(ByVal p As Process)
        'Ajuste l'application si elle est en arrière plan ou réduite
        Try
            ' Restores a minimized window before bringing it forward; failures are ignored.
            ShowWindowAsync(p.MainWindowHandle, SW_SHOWNORMAL)
            SetForegroundWindow(p.MainWindowHandle)
        Catch exx As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True means another copy was found and brought forward; the caller decides whether to exit.
    ''' </summary>
    Public Shared Function ActivateExistingInstance() As Boolean
        Dim p As Process = GetProcess()
        If p IsNot Nothing Then
            BringToFront(p)
            Return True
        Else
            Return False
        End If
    End Function
End Class
