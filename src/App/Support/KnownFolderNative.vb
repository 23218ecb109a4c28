' These are COM interop declarations for the shell's known-folder API. The managed
' KnownFolderDefinition carries strings, while its native twin carries raw pointers in the exact
' native field order. The two interfaces are declared as IUnknown vtables, so each method's
' position, not its name, decides which native slot is called. The manager is obtained by creating
' the empty ComImport class and casting it to IKnownFolderManagerNative. Folder objects come back
' from its GetFolder and Find calls as IKnownFolderNative.
Imports System.Runtime.InteropServices
Namespace Global.App.Support
''' <summary>
''' The shell's known-folder COM types (IKnownFolder, IKnownFolderManager, KNOWNFOLDER_DEFINITION
''' and their flags) as Windows defines them, for KnownFolder and KnownFolderManager. Method order
''' follows the native vtables; the names are the ones this library calls.
''' </summary>
Public Enum KnownFolderCategory
    Virtual = 1
    Fixed = 2
    Common = 3
    PerUser = 4
End Enum

<Flags()>
Public Enum KnownFolderRedirectionCapabilities
    ''' <summary>
    ''' AllowAll spans the low byte, so it includes Redirectable. DenyAll spans bits 8 to 19, so it
    ''' includes the three Deny values below.
    ''' </summary>
    AllowAll = &HFF
    Redirectable = &H1
    DenyAll = &HFFF00
    DenyPolicyRedirected = &H100
    DenyPolicy = &H200
    DenyPermissions = &H400
End Enum

<Flags()>
Public Enum KnownFolderRetrievalOptions
    None = 0
    SimpleIDList = &H100
    NotParentRelative = &H200
    DefaultPath = &H400
    Init = &H800
    NoAlias = &H1000
    DontUnexpand = &H2000
    DontVerify = &H4000
    Create = &H8000
End Enum

Public Enum KnownFolderFindMode
    ExactMatch = 0
    NearestParentMatch = 1
End Enum

<Flags()>
Public Enum DefinitionFlags As UInteger
    None = 0
    LocalRedirectOnly = &H2
    Roamable = &H4
    Precreate = &H8
    Stream = &H10
    PublishExpandedPath = &H20
End Enum

''' <summary>
''' A known folder's definition with managed strings, as KnownFolder.GetDefinition returns it and
''' KnownFolderManager.RegisterFolder takes it.
''' </summary>
Public Structure KnownFolderDefinition
    Public Category As KnownFolderCategory
    Public Name As String
    Public Description As String
    Public ParentID As Guid
    Public RelativePath As String
    Public ParsingName As String
    Public Tooltip As String
    Public LocalizedNameResource As String
    Public FriendlyLocalizedName As String
    Public IconResource As String
    Public Security As String
    Public Attributes As System.IO.FileAttributes
    Public DefinitionFlags As DefinitionFlags
    Public FolderTypeID As Guid
End Structure

''' <summary>
''' KNOWNFOLDER_DEFINITION: the strings are CoTaskMem pointers that their owner frees.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Friend Structure KnownFolderDefinitionNative
    ''' <summary>
    ''' Sequential layout maps fields by position, so reordering or inserting a field would shift
    ''' every later field the shell reads or writes.
    ''' </summary>
    Friend category As KnownFolderCategory
    Friend pszName As IntPtr
    Friend pszDescription As IntPtr
    Friend parentID As Guid
    Friend pszRelativePath As IntPtr
    Friend pszParsingName As IntPtr
    Friend pszTooltip As IntPtr
    Friend pszLocalizedName As IntPtr
    Friend pszIcon As IntPtr
    Friend pszSecurity As IntPtr
    ''' <summary>
    ''' Kept as UInteger to match the native size; converting to the managed Attributes needs an
    ''' explicit cast.
    ''' </summary>
    Friend dwAttributes As UInteger
    Friend kfdFlags As DefinitionFlags
    Friend fidType As Guid
End Structure

<ComImport(), Guid("3AA7AF7E-9B36-420c-A8E3-F77D4674A488"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IKnownFolderNative
    ''' <summary>
    ''' Without PreserveSig, a failing HRESULT becomes an exception and the last out value becomes
    ''' the return, so GetId returns the Guid directly.
    ''' </summary>
    Function GetId() As Guid
    Function GetCategory() As KnownFolderCategory
    Sub GetShellItem(<[In]()> dwFlags As Integer, <[In]()> ByRef riid As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef ppv As Object)
    ''' <summary>
    ''' The returned string is marshalled as LPWStr, so the marshaler copies it and releases the
    ''' native buffer.
    ''' </summary>
    Function GetPath(<[In]()> dwFlags As KnownFolderRetrievalOptions) As <MarshalAs(UnmanagedType.LPWStr)> String
    Sub SetPath(<[In]()> dwFlags As KnownFolderRetrievalOptions, <[In](), MarshalAs(UnmanagedType.LPWStr)> pszPath As String)
    ''' <summary>
    ''' The marshaler does not touch an IntPtr, so releasing the returned list is up to the caller.
    ''' </summary>
    Sub GetIDList(<[In]()> dwFlags As Integer, <Out()> ByRef ppidl As IntPtr)
    Function GetFolderType() As Guid
    Function GetRedirectionCapabilities() As KnownFolderRedirectionCapabilities
    ''' <summary>
    ''' Only the struct is copied out; its string pointers still point to native memory that must be
    ''' read and freed separately.
    ''' </summary>
    Sub GetFolderDefinition(<Out()> ByRef pKFD As KnownFolderDefinitionNative)
End Interface

<ComImport(), Guid("8BE2D872-86AA-4d47-B776-32CCA40C7018"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IKnownFolderManagerNative
    Sub GetFolderIdForKnownFolder(<[In]()> csidl As Integer, <Out()> ByRef knownFolderID As Guid)
    Sub GetCSIDLFromFolderId(<[In]()> ByRef knownFolderID As Guid, <Out()> ByRef csidl As Integer)
    ''' <summary>
    ''' Only a raw pointer and a count come back, so the caller reads count GUIDs from the pointer
    ''' itself.
    ''' </summary>
    Sub GetFolderIds(<Out()> ByRef folders As IntPtr, <Out()> ByRef count As UInteger)
    Sub GetFolder(<[In]()> ByRef knownFolderID As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef knownFolder As IKnownFolderNative)
    Sub GetFolderByName(<[In](), MarshalAs(UnmanagedType.LPWStr)> canonicalName As String, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef knownFolder As IKnownFolderNative)
    Sub RegisterFolder(<[In]()> ByRef knownFolderGuid As Guid, <[In]()> ByRef knownFolderDefinition As KnownFolderDefinitionNative)
    Sub UnregisterFolder(<[In]()> ByRef knownFolderGuid As Guid)
    Sub FindFolderFromPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> path As String, <[In]()> mode As KnownFolderFindMode, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef knownFolder As IKnownFolderNative)
    Sub FindFolderFromIDList(<[In]()> pidl As IntPtr, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef knownFolder As IKnownFolderNative)
    ''' <summary>
    ''' When redirection fails, error carries the shell's message, copied into a managed String.
    ''' </summary>
    Sub Redirect(<[In]()> ByRef knownFolderID As Guid, <[In]()> hwnd As IntPtr, <[In]()> flags As UInteger, <[In](), MarshalAs(UnmanagedType.LPWStr)> targetPath As String, <[In]()> exclusionCount As UInteger, <[In]()> exclusions As IntPtr, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByRef [error] As String)
End Interface

''' <summary>
''' The shell's KnownFolderManager class; creating it gives an IKnownFolderManagerNative.
''' </summary>
<ComImport(), Guid("4df0c730-df9d-4ae3-9153-aa6b82e9795a")>
Friend Class KnownFolderManagerNative
End Class
End Namespace
