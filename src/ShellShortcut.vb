' Reads and edits a Windows shortcut file through a COM shell-link object. The constructor creates
' the object, keeps an IShellLinkW view and an IShellLinkDataList view of it, and loads the file
' when it already exists. Each property calls straight into the object, so edits live only in
' memory until Save writes them to the path given to the constructor. After Dispose releases the
' object, no member may be used.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Text
Imports App.Support

Public Class ShellShortcut
    Implements IDisposable

#Region " API "
    ''' <summary>
    ''' Icon uses ExtractIcon and DestroyIcon together: the handle the first returns is freed with
    ''' the second.
    ''' </summary>
    Private Class NativeMethods
        <DllImport("shell32.dll", EntryPoint:="ExtractIcon", CharSet:=CharSet.Auto)>
        Friend Shared Function ExtractIcon(ByVal hInst As IntPtr, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As IntPtr
        End Function
        <DllImport("user32.dll", EntryPoint:="DestroyIcon")>
        Friend Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
        End Function
    End Class
#End Region

#Region " Enum "
    Private Const MAX_PATH As Integer = 260
    ''' <summary>
    ''' Buffer size, in characters, for Arguments and Description; MAX_PATH sizes the path buffers.
    ''' </summary>
    Private Const INFOTIPSIZE As Integer = &H400
    ''' <summary>
    ''' Show-window codes as stored in a shortcut; WindowStyle maps them to and from
    ''' ProcessWindowStyle.
    ''' </summary>
    Private Const SW_SHOWMINIMIZED As Integer = 2
    Private Const SW_MAXIMIZE As Integer = 3
    Private Const SW_SHOWMINNOACTIVE As Integer = 7
    Private Const SW_NORMAL As Integer = 1
#End Region

#Region " Variable "
    Private _link As IShellLinkW
    ''' <summary>
    ''' Same COM object as _link, cast to the interface that exposes the link flags.
    ''' </summary>
    Private _linkDataList As IShellLinkDataList
    ''' <summary>
    ''' File that Save writes to, set once by the constructor.
    ''' </summary>
    Private _linkfile As String
#End Region

#Region " Property "
    Public Property Arguments() As String
        Get
            ' The buffer capacity is passed as the most characters the object may write into it.
            Dim buffer As New StringBuilder(INFOTIPSIZE)
            _link.GetArguments(buffer, buffer.Capacity)
            Return buffer.ToString
        End Get
        Set(ByVal value As String)
            _link.SetArguments(value)
        End Set
    End Property
    Public Property Description() As String
        Get
            Dim buffer As New StringBuilder(INFOTIPSIZE)
            _link.GetDescription(buffer, buffer.Capacity)
            Return buffer.ToString
        End Get
        Set(ByVal value As String)
            _link.SetDescription(value)
        End Set
    End Property
    Public Property WorkingDirectory() As String
        Get
            Dim buffer As New StringBuilder(MAX_PATH)
            _link.GetWorkingDirectory(buffer, buffer.Capacity)
            Return buffer.ToString
        End Get
        Set(ByVal value As String)
            _link.SetWorkingDirectory(value)
        End Set
    End Property
    Public Property Path() As String
        Get
            Dim buffer As New System.Text.StringBuilder(MAX_PATH)
            Dim fd As FindFileData
            ' fd receives find data for the target but is discarded; SLGP_UNCPRIORITY selects the
            ' form of path requested.
            _link.GetPath(buffer, buffer.Capacity, fd, FlagOptions.SLGP_UNCPRIORITY)
            Return buffer.ToString
        End Get
        Set(ByVal value As String)
            _link.SetPath(value)
        End Set
    End Property
    Public Property IconPath() As String
        Get
            Dim IconIndex As Integer
            Dim buffer As New System.Text.StringBuilder(MAX_PATH)
            _link.GetIconLocation(buffer, buffer.Capacity, IconIndex)
            Return buffer.ToString()
        End Get
        Set(ByVal value As String)
            ' SetIconLocation sets path and index together, so the current index is read back
            ' first to keep it unchanged.
            _link.SetIconLocation(value, Me.IconIndex)
        End Set
    End Property
    Public Property IconIndex() As Integer
        Get
            Dim iconIdx As Integer
            Dim buffer As New System.Text.StringBuilder(MAX_PATH)
            _link.GetIconLocation(buffer, buffer.Capacity, iconIdx)
            Return iconIdx
        End Get
        Set(ByVal value As Integer)
            ' The current path is read back so only the index changes.
            _link.SetIconLocation(Me.IconPath, value)
        End Set
    End Property
    Public ReadOnly Property Icon() As System.Drawing.Icon
        Get
            Dim IconIndex As Integer
            Dim buffer As New System.Text.StringBuilder(MAX_PATH)
            _link.GetIconLocation(buffer, buffer.Capacity, IconIndex)
            ' ExtractIcon takes this module's instance handle plus the stored icon path and index.
            Dim hInst As IntPtr = Marshal.GetHINSTANCE(Me.GetType.Module)
            Dim hIcon As IntPtr = NativeMethods.ExtractIcon(hInst, buffer.ToString, IconIndex)
            ' Zero means no icon was found at the stored location, and one that the file there is
            ' not an executable, library or icon file.
            If hIcon.ToInt32() = 0 OrElse hIcon.ToInt32() = 1 Then Return Nothing
            ' Icon.FromHandle does not own the handle, so a clone is returned and the native
            ' handle is destroyed here.
            Dim icoTmp As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
            Dim ico As System.Drawing.Icon = CType(icoTmp.Clone, System.Drawing.Icon)
            icoTmp.Dispose()
            NativeMethods.DestroyIcon(hIcon)
            Return ico
        End Get
    End Property
    Public Property WindowStyle() As System.Diagnostics.ProcessWindowStyle
        Get
            Dim Cmd As Integer
            _link.GetShowCmd(Cmd)
            ' Both minimized codes read back as Minimized, and any other code, including 1, as
            ' Normal; for example 7 gives Minimized.
            Select Case Cmd
                Case SW_SHOWMINIMIZED, SW_SHOWMINNOACTIVE
                    Return ProcessWindowStyle.Minimized
                Case SW_MAXIMIZE
                    Return ProcessWindowStyle.Maximized
                Case Else
                    Return ProcessWindowStyle.Normal
            End Select
        End Get
        Set(ByVal value As System.Diagnostics.ProcessWindowStyle)
            Dim Cmd As Integer
            Select Case value
                Case ProcessWindowStyle.Normal
                    Cmd = SW_NORMAL
                Case ProcessWindowStyle.Minimized
                    ' Minimized is stored as 7, the code that does not activate the window; Hidden
                    ' and any other value throw.
                    Cmd = SW_SHOWMINNOACTIVE
                Case ProcessWindowStyle.Maximized
                    Cmd = SW_MAXIMIZE
                Case Else
                    Throw New ArgumentException("Invalid ProcessWindowStyle.")
            End Select
            _link.SetShowCmd(Cmd)
        End Set
    End Property
    Public Property Hotkey() As Keys
        Get
            Dim Key As Integer
            Dim wHotKey As Short
            _link.GetHotKey(wHotKey)
            ' The modifier byte moves from bits 8 to 15 up to bits 16 to 23, where Keys keeps
            ' modifiers; for example &H0241 becomes &H20041, which is Keys.Control Or Keys.A.
            Key = ((wHotKey And &HFF00I) * &H100I) Or (wHotKey And &HFFI)
            Return CType(Key, Keys)
        End Get
        Set(ByVal value As Keys)
            ' Only a value with at least one modifier is written, and a bare key leaves the stored
            ' hotkey unchanged; the reverse shift packs Keys.Control Or Keys.A (&H20041) into
            ' &H0241.
            If value And Keys.Modifiers Then
                Dim [mod] As Short = CShort((value And &HFFFF0000) \ &H100) Or CShort(value And &HFFFF)
                _link.SetHotKey([mod])
            End If
        End Set
    End Property
    Public Property RunAsAdmin() As Boolean
        Get
            Return GetFlag(LinkFlags.SLDF_RUNAS_USER)
        End Get
        Set(ByVal value As Boolean)
            ' The flag is changed only when the requested state differs from the stored one, which
            ' the Xor in RemoveFlag relies on.
            If value AndAlso Not GetFlag(LinkFlags.SLDF_RUNAS_USER) Then
                SetFlag(LinkFlags.SLDF_RUNAS_USER)
            ElseIf Not value AndAlso GetFlag(LinkFlags.SLDF_RUNAS_USER) Then
                RemoveFlag(LinkFlags.SLDF_RUNAS_USER)
            End If
        End Set
    End Property
#End Region

#Region " Function "
    Private Function GetFlag(ByVal Flag As LinkFlags) As Boolean
        Dim uiFlags As UInteger
        Me._linkDataList.GetFlags(uiFlags)
        ' True only when every bit of Flag is also set in the stored flags.
        Return (uiFlags And Flag) = Flag
    End Function

    Private Sub SetFlag(ByVal Flag As LinkFlags)
        ' Reads the stored flags, ORs in SLDF_RUNAS_USER and writes the result back.
        Me.MyFlags = Me.MyFlags Or LinkFlags.SLDF_RUNAS_USER
    End Sub

    Private Sub RemoveFlag(ByVal Flag As LinkFlags)
        ' Xor toggles the bit; RunAsAdmin calls this only while the bit is set, so here it clears
        ' it.
        Me.MyFlags = Me.MyFlags Xor LinkFlags.SLDF_RUNAS_USER
    End Sub

    Private Property MyFlags() As LinkFlags
        Get
            Dim uiFlags As UInteger
            ' Flags are read through IShellLinkDataList, a second interface on the same COM
            ' object.
            Me._linkDataList.GetFlags(uiFlags)
            Return CType(uiFlags, LinkFlags)
        End Get
        Set(ByVal value As LinkFlags)
            Me._linkDataList.SetFlags(CUInt(value))
        End Set
    End Property
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Being private, this is reached only through an IDisposable reference or a Using block; a
    ''' second call finds _link Nothing and returns at once.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        If Me._link Is Nothing Then Exit Sub
        Marshal.ReleaseComObject(Me._link)
        ' The instance must not be used after this, since _linkDataList refers to the released
        ' object.
        Me._link = Nothing
    End Sub
#End Region

#Region " Methode "
    Public Sub New(ByVal linkPath As String)
        ' CLSID of the COM class activated below; both interface fields end up pointing at this
        ' one instance.
        Dim shell As New Guid("00021401-0000-0000-c000-000000000046")
        Dim persist As IPersistFile
        Dim link As Type = Type.GetTypeFromCLSID(shell)
        Me._link = CType(Activator.CreateInstance(link), IShellLinkW)
        Me._linkDataList = CType(Me._link, IShellLinkDataList)
        Me._linkfile = linkPath
        ' A missing file is not an error: the object starts empty and Save will create the file at
        ' linkPath.
        If IO.File.Exists(linkPath) Then
            persist = CType(Me._link, IPersistFile)
            persist.Load(linkPath, 0)
        End If
    End Sub
    Public Sub Save()
        Dim persist As IPersistFile = CType(Me._link, IPersistFile)
        ' Writes every in-memory change to the constructor's path, creating or replacing the file
        ' there.
        persist.Save(Me._linkfile, True)
    End Sub
    Private ReadOnly Property LinkObject() As Object
        Get
            Return Me._link
        End Get
    End Property
#End Region

End Class
