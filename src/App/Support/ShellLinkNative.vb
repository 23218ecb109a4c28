' These are COM interop declarations for reading and writing shell shortcuts. IShellLinkW gets and
' sets the target, arguments, icon and other link fields. IShellLinkDataList holds the link's flag
' word. IPersistFile loads an existing .lnk before it is read and saves it after changes. All
' three are IUnknown vtables, so methods must keep their native order even where unused.
Imports System.Runtime.InteropServices
Imports System.Text
Namespace Global.App.Support
''' <summary>
''' The shell link COM interfaces as Windows defines them, for ShellShortcut: IShellLinkW,
''' IShellLinkDataList (where the link flags live) and IPersistFile, which loads and saves the .lnk
''' file. Method order follows the native vtables.
''' </summary>
<ComImport(), Guid("000214F9-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellLinkW
    ''' <summary>
    ''' The caller supplies a StringBuilder whose capacity is at least cchMaxPath, and the shell
    ''' writes into it. The find data is filled alongside the path.
    ''' </summary>
    Sub GetPath(<Out(), MarshalAs(UnmanagedType.LPWStr)> pszFile As StringBuilder, cchMaxPath As Integer, <Out()> ByRef pfd As FindFileData, fFlags As FlagOptions)
    Sub GetIDList(<Out()> ByRef ppidl As IntPtr)
    Sub SetIDList(pidl As IntPtr)
    Sub GetDescription(<Out(), MarshalAs(UnmanagedType.LPWStr)> pszName As StringBuilder, cchMaxName As Integer)
    Sub SetDescription(<MarshalAs(UnmanagedType.LPWStr)> pszName As String)
    Sub GetWorkingDirectory(<Out(), MarshalAs(UnmanagedType.LPWStr)> pszDir As StringBuilder, cchMaxPath As Integer)
    Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> pszDir As String)
    Sub GetArguments(<Out(), MarshalAs(UnmanagedType.LPWStr)> pszArgs As StringBuilder, cchMaxPath As Integer)
    Sub SetArguments(<MarshalAs(UnmanagedType.LPWStr)> pszArgs As String)
    Sub GetHotKey(<Out()> ByRef pwHotkey As Short)
    Sub SetHotKey(wHotkey As Short)
    Sub GetShowCmd(<Out()> ByRef piShowCmd As Integer)
    Sub SetShowCmd(iShowCmd As Integer)
    Sub GetIconLocation(<Out(), MarshalAs(UnmanagedType.LPWStr)> pszIconPath As StringBuilder, cchIconPath As Integer, <Out()> ByRef piIcon As Integer)
    Sub SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> pszIconPath As String, iIcon As Integer)
    Sub SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> pszPathRel As String, dwReserved As Integer)
    ''' <summary>
    ''' The call is kept in its native slot so that SetPath, which follows it, maps to the right
    ''' vtable entry.
    ''' </summary>
    Sub Resolve(hwnd As IntPtr, fFlags As Integer)
    Sub SetPath(<MarshalAs(UnmanagedType.LPWStr)> pszFile As String)
End Interface

<ComImport(), Guid("45e2b4ae-b1c3-11d0-b92f-00a0c90312e1"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellLinkDataList
    Sub AddDataBlock(pDataBlock As IntPtr)
    Sub CopyDataBlock(dwSig As UInteger, <Out()> ByRef ppDataBlock As IntPtr)
    Sub RemoveDataBlock(dwSig As UInteger)
    ''' <summary>
    ''' SetFlags takes the whole flag word, so adding one bit while keeping the others means OR-ing
    ''' it into the value GetFlags returned.
    ''' </summary>
    Sub GetFlags(<Out()> ByRef pdwFlags As UInteger)
    Sub SetFlags(dwFlags As UInteger)
End Interface

<ComImport(), Guid("0000010b-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IPersistFile
    Sub GetClassID(<Out()> ByRef pClassID As Guid)
    ''' <summary>
    ''' PreserveSig returns the raw HRESULT instead of throwing, since a non-zero success code is an
    ''' ordinary answer here.
    ''' </summary>
    <PreserveSig()> Function IsDirty() As Integer
    Sub Load(<MarshalAs(UnmanagedType.LPWStr)> pszFileName As String, dwMode As Integer)
    ''' <summary>
    ''' fRemember is marshalled as a four-byte BOOL to match the native parameter.
    ''' </summary>
    Sub Save(<MarshalAs(UnmanagedType.LPWStr)> pszFileName As String, <MarshalAs(UnmanagedType.Bool)> fRemember As Boolean)
    Sub SaveCompleted(<MarshalAs(UnmanagedType.LPWStr)> pszFileName As String)
    Sub GetCurFile(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByRef ppszFileName As String)
End Interface

''' <summary>
''' WIN32_FIND_DATAW, filled by GetPath.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Friend Structure FindFileData
    Friend dwFileAttributes As Integer
    Friend ftCreationTime As ComTypes.FILETIME
    Friend ftLastAccessTime As ComTypes.FILETIME
    Friend ftLastWriteTime As ComTypes.FILETIME
    Friend nFileSizeHigh As Integer
    Friend nFileSizeLow As Integer
    Friend dwReserved0 As Integer
    Friend dwReserved1 As Integer
    ''' <summary>
    ''' ByValTStr with the Unicode charset embeds 260 two-byte characters inline, and 14 in the next
    ''' field. The struct size must match what the shell writes.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Friend cFileName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Friend cAlternateFileName As String
End Structure

''' <summary>
''' GetPath's SLGP_ flags.
''' </summary>
Friend Enum FlagOptions
    SLGP_SHORTPATH = &H1
    SLGP_UNCPRIORITY = &H2
    SLGP_RAWPATH = &H4
End Enum

''' <summary>
''' SHELL_LINK_DATA_FLAGS; SLDF_RUNAS_USER marks a link that runs as administrator.
''' </summary>
<Flags()>
Friend Enum LinkFlags As UInteger
    ''' <summary>
    ''' The UI suffix keeps the literal unsigned so it fits the UInteger enum and the flag word of
    ''' GetFlags and SetFlags.
    ''' </summary>
    SLDF_RUNAS_USER = &H2000UI
End Enum
End Namespace
