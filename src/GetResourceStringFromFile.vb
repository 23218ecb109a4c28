Imports System.Runtime.InteropServices
Imports System.Text

Public Class GetResourceStringFromFile
    <DllImport("shlwapi.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function SHLoadIndirectString(ByVal pszSource As String, ByVal pszOutBuf As StringBuilder, ByVal cchOutBuf As Integer, ByVal ppvReserved As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Resolves an indirect string such as "@shell32.dll,-8964" through the Windows shell; plain
    ''' text comes back unchanged and a failed lookup gives "". Without the shell (no shlwapi.dll)
    ''' the call throws, and callers treat that as unresolved.
    ''' </summary>
    Public Shared Function GetResourceFromIndirectString(ByVal IndirectString As String) As String
        Dim buffer As New StringBuilder(1024)
        If SHLoadIndirectString(IndirectString, buffer, buffer.Capacity, IntPtr.Zero) <> 0 Then Return ""
        Return buffer.ToString
    End Function
End Class
