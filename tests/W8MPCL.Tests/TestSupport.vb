' Helpers shared by the tests: a registry key of their own, modal windows answered from the test,
' and the tool stand-ins laid out where the library starts them.

' The tests share the registry, the library's static state and one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestSupport
    Public Const TestKeyPath As String = "Software\W8MPCL.Tests"

    ''' <summary>
    ''' A fresh, empty HKEY_CURRENT_USER\Software\W8MPCL.Tests.
    ''' </summary>
    Public Function FreshTestKey() As RegistryKey
        Registry.CurrentUser.DeleteSubKeyTree(TestKeyPath, False)
        Return Registry.CurrentUser.CreateSubKey(TestKeyPath)
    End Function

    Public Function TempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "W8MPCL.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Runs action on this thread; each modal window it opens meanwhile is handed to answer,
    ''' which must close or hide it.
    ''' </summary>
    Public Sub AnswerModals(ByVal answer As Action(Of Form), ByVal action As Action)
        Dim timer As New Timer With {.Interval = 200}
        ' Only the newest modal window is answered, and outside the tick, since answering may open
        ' another one (a message box over a dialog) with a message loop of its own.
        AddHandler timer.Tick, Sub()
                                   Dim open As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible AndAlso f.Modal)
                                   If open IsNot Nothing Then open.BeginInvoke(answer, open)
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub
End Module

''' <summary>
''' The library starts ICASLS64.exe and RegOwner*.exe from Application.StartupPath, which under the
''' test host is the host's folder, not the test output folder where the build laid them out; this
''' copies them there for the tests and takes them away after.
''' </summary>
Public Class ToolsAtStartupPath
    Implements IDisposable
    Private ReadOnly Copied As New List(Of String)

    Public Sub New()
        Dim source As String = AppDomain.CurrentDomain.BaseDirectory
        For Each tool As String In {"Tools32\ICASLS64.exe", "Tools64\ICASLS64.exe", "RegOwner64.exe", "RegOwner86.exe"}
            Dim target As String = Path.Combine(Application.StartupPath, tool.Replace("\", Path.DirectorySeparatorChar))
            If Not File.Exists(target) Then
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.Copy(Path.Combine(source, tool.Replace("\", Path.DirectorySeparatorChar)), target)
                Copied.Add(target)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each target As String In Copied
            File.Delete(target)
        Next
    End Sub
End Class
