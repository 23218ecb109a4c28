Imports System.Runtime.InteropServices
Public Class RefreshSettings
    ''' <summary>
    ''' 后面 2 个参数的值。如果设置为 uFlagsSHCNF_PATHDWORD，请同时指出dwItem1定义的路径。
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum SHCN_ItemFlags As Integer
        SHCNF_IDLIST = &H0

        ''' <summary>
        ''' dwItem1 包含指向以 null 结尾的文件或文件夹路径缓冲区的指针
        ''' </summary>
        ''' <remarks></remarks>
        SHCNF_PATHA = &H1

        SHCNF_PRINTERA = &H2

        SHCNF_DWORD = &H3

        SHCNF_PATHW = &H5

        SHCNF_PRINTERW = &H6

        SHCNF_TYPE = &HFF

        SHCNF_FLUSH = &H1000

        ''' <summary>
        ''' 通知接收者在处理事件之前不应等待返回
        ''' </summary>
        ''' <remarks></remarks>
        SHCNF_FLUSHNOWAIT = &H2000

        SHCNF_PATH = &H5

        SHCNF_PRINTER = &H6
    End Enum
    ''' <summary>
    '''  标志，指示事件发生。或其中两个或多个︰要发送任何通知，只需指定其中一个SHCNE值。
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum SHCN_EventIDs As Integer
        SHCNE_RENAMEITEM = &H1
        SHCNE_CREATE = &H2 '创建项目和 PIDL 的名称作为指向参数 dwItem1 中的 SHITEMID 结构的指针。 PIDL 完全指定创建的父文件夹的项目。 不设置参数 dwItem2。
        ''' <summary>
        ''' 包含 PIDL 参数 dwItem1 中指定的对象子级从父文件夹中删除，并包含 PIDL 中指定的对象的名称作为指向参数 dwItem1 中的 SHITEMID 结构的指针。所述 PIDL 的完全指定的项目被移除的子文件夹。 不设置参数 dwItem2。
        ''' </summary>
        ''' <remarks></remarks>
        SHCNE_DELETE = &H4
        SHCNE_MKDIR = &H8
        SHCNE_RMDIR = &H10
        SHCNE_MEDIAINSERTED = &H20
        SHCNE_MEDIAREMOVED = &H40
        SHCNE_DRIVEREMOVED = &H80
        SHCNE_DRIVEADD = &H100
        SHCNE_NETSHARE = &H200
        SHCNE_NETUNSHARE = &H400
        ''' <summary>
        ''' 例如，具有脱机内容的共享或连接的网络驱动器可通过此事件消息通知此事件的外壳程序，以用脱机文件图标标记它。 指定 dwItem1 指向具有附加 SFGAO_OFFLINE 属性的对象的 pidl，并且 dwItem2 指向不具有附加 SFGAO_OFFLINE 属性的 pidl。
        ''' </summary>
        ''' <remarks></remarks>
        SHCNE_ATTRIBUTES = &H800
        ''' <summary>
        ''' 更新其子文件夹中的项目，，以及那些在程序标准对话框文件顶级命名空间中查看文件夹时程序可打开对话框。
        ''' </summary>
        ''' <remarks></remarks>
        SHCNE_UPDATEDIR = &H1000
        ''' <summary>
        ''' 更新 dwItem1 的父文件夹中的对象。
        ''' </summary>
        ''' <remarks></remarks>
        SHCNE_UPDATEITEM = &H2000
        SHCNE_SERVERDISCONNECT = &H4000
        SHCNE_UPDATEIMAGE = &H8000
        SHCNE_DRIVEADDGUI = &H10000
        SHCNE_RENAMEFOLDER = &H20000
        SHCNE_FREESPACE = &H40000
        SHCNE_EXTENDED_EVENT = &H4000000
        SHCNE_ASSOCCHANGED = &H8000000
        SHCNE_DISKEVENTS = &H2381F
        SHCNE_GLOBALEVENTS = &HC0581E0
        SHCNE_ALLEVENTS = &H7FFFFFFF '所有事件
        SHCNE_INTERRUPT = &H80000000 '中断前面的事件处理程序选中多个属性共享插值提供。只能通过 SHChangeNotifyRegister 发送到处理程序。如果接收方不能处理插值通知，则它应该结束并寻找自己。
    End Enum
    ''' <summary>
    ''' 向外壳程序通知全局更改
    ''' </summary>
    ''' <param name="wEventId">发生的事件，标识发生事件的硬件或软件环境</param>
    ''' <param name="uFlags">指定 dwItem1 和 dwItem2 的含义</param>
    ''' <param name="dwItem1">LPCVOID类型 取决于 wEventId 和 uFlags 的值</param>
    ''' <param name="dwItem2">LPCVOID类型 取决于 wEventId 和 uFlags 的值</param>
    ''' <remarks></remarks>
    Private Declare Function SHChangeNotify Lib "Shell32.dll" (ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As Integer, ByVal dwItem2 As Integer) As Integer
    ''' <summary>
    ''' 快速刷新图标
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RefreshIcon()
        Try
            ' The file-association-changed event has no items, hence the zero arguments.
            SHChangeNotify(SHCN_EventIDs.SHCNE_ASSOCCHANGED, SHCN_ItemFlags.SHCNF_FLUSHNOWAIT, 0, 0)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' 刷新所有资源管理器窗口
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RefreshWindowsExplorer()
        Try
            Dim guidShell32 As New Guid("13709620-C279-11CE-A49E-444553540000")
            ' Passing True makes a missing class throw. Like every failure in this method, that
            ' exception is swallowed and no window is refreshed.
            Dim shell32Type As Type = Type.GetTypeFromCLSID(guidShell32, True)
            Dim shell32Obj As Object = Activator.CreateInstance(shell32Type)

            ' All members are reached late-bound by name through InvokeMember, so a renamed or
            ' missing member only surfaces at run time.
            Dim windows As Object = shell32Type.InvokeMember("Windows", Reflection.BindingFlags.InvokeMethod, Nothing, shell32Obj, New Object() {})
            Dim windowsType As Type = windows.GetType()
            Dim windowCount As Object = windowsType.InvokeMember("Count", Reflection.BindingFlags.GetProperty, Nothing, windows, Nothing)

            ' A single window that fails to refresh ends the loop, because the Try surrounds it.
            ' Later windows are then skipped.
            For i As Integer = 0 To CInt(windowCount) - 1
                Dim item As Object = windowsType.InvokeMember("Item", Reflection.BindingFlags.InvokeMethod, Nothing, windows, New Object() {i})
                Dim itemType As Type = item.[GetType]()
                Dim itemName As String = CStr(itemType.InvokeMember("Name", Reflection.BindingFlags.GetProperty, Nothing, item, Nothing))

                ' Windows whose Name equals "Windows Explorer", ignoring case, are left alone;
                ' every other window is refreshed.
                If itemName.ToLower() <> "Windows Explorer".ToLower() Then
                    itemType.InvokeMember("Refresh", Reflection.BindingFlags.InvokeMethod, Nothing, item, Nothing)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' 重启资源管理器
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RestartExplorer()
        ' Every process named explorer that this account can see is killed. Nothing in this method
        ' starts it again.
        For Each p As Process In Process.GetProcessesByName("explorer")
            ' Processes that already exited or deny access are skipped so the rest are still
            ' killed.
            Try
                p.Kill()
            Catch
            End Try
        Next
    End Sub
End Class
