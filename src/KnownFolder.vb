Imports System.Runtime.InteropServices
Imports App.Support

''' <summary>
''' The wrapper class to Windows KnownFolder
''' </summary>
''' <remarks></remarks>
Public Class KnownFolder

    ' The native IKnownFolder object
    Private pKnownFolder As IKnownFolderNative = Nothing

    ''' <summary>
    ''' Stores the native object as given, without a null check. Only code in this assembly can
    ''' create a KnownFolder.
    ''' </summary>
    Friend Sub New(knownFolder As IKnownFolderNative)
        pKnownFolder = knownFolder
    End Sub


    ''' <summary>
    ''' This property returns the file system path for the known folder.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Path() As String
        Get
            ' Path reads and writes with default retrieval options.
            Return GetPath(KnownFolderRetrievalOptions.None)
        End Get
        Set(value As String)
            SetPath(value, KnownFolderRetrievalOptions.None)
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the file system path for the known folder,
    ''' without requiring knownfolder instance.
    ''' </summary>
    ''' <param name="options"></param>
    ''' <returns>file system path</returns>
    ''' <remarks></remarks>
    Public Function GetPath(options As KnownFolderRetrievalOptions) As String
        ' An instance call on the wrapped native object, so a KnownFolder must exist.
        Return pKnownFolder.GetPath(options)
    End Function

    ''' <summary>
    ''' Sets the file system path for the known folder, without
    ''' requiring a knownfolder instance
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="options"></param>
    ''' <remarks></remarks>
    Public Sub SetPath(path As String, options As KnownFolderRetrievalOptions)
        ' The native method takes the options before the path, the reverse of this method's
        ' parameters.
        pKnownFolder.SetPath(options, path)
    End Sub


    ''' <summary>
    ''' This property returns the known folder ID for the known folder.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Id() As Guid
        Get
            Return pKnownFolder.GetId()
        End Get
    End Property


    ''' <summary>
    ''' This property returns the known folder type.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The known folder type</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FolderType As Guid
        Get
            Return pKnownFolder.GetFolderType()
        End Get
    End Property


    ''' <summary>
    ''' This property returns the category for the known folder.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Category() As KnownFolderCategory
        Get
            Return pKnownFolder.GetCategory()
        End Get
    End Property


    ''' <summary>
    ''' This property returns the known folder's redirection capabilities.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RedirectionCapabilities() As KnownFolderRedirectionCapabilities
        Get
            Return pKnownFolder.GetRedirectionCapabilities()
        End Get
    End Property

    Public Function GetDefinition() As KnownFolderDefinition
        Dim retVal As KnownFolderDefinition = Nothing
        Dim nativeFd As KnownFolderDefinitionNative
        ' The native call fills nativeFd with strings it allocated. This method owns them and
        ' frees each one in the Finally, also when copying throws.
        pKnownFolder.GetFolderDefinition(nativeFd)
        Try
            retVal.Category = nativeFd.category
            ' PtrToStringUni returns Nothing for a null member and freeing IntPtr.Zero does
            ' nothing, so absent fields are allowed.
            retVal.Name = Marshal.PtrToStringUni(nativeFd.pszName)
            retVal.Description = Marshal.PtrToStringUni(nativeFd.pszDescription)
            retVal.ParentID = nativeFd.parentID
            retVal.RelativePath = Marshal.PtrToStringUni(nativeFd.pszRelativePath)
            retVal.ParsingName = Marshal.PtrToStringUni(nativeFd.pszParsingName)
            retVal.Tooltip = Marshal.PtrToStringUni(nativeFd.pszTooltip)
            retVal.LocalizedNameResource = Marshal.PtrToStringUni(nativeFd.pszLocalizedName)
            ' Derived from LocalizedNameResource, so it must be set after that field.
            retVal.FriendlyLocalizedName = GetResourceStringFromFile.GetResourceFromIndirectString(retVal.LocalizedNameResource)
            retVal.IconResource = Marshal.PtrToStringUni(nativeFd.pszIcon)
            retVal.Security = Marshal.PtrToStringUni(nativeFd.pszSecurity)
            retVal.Attributes = CType(CInt(nativeFd.dwAttributes), System.IO.FileAttributes)
            retVal.DefinitionFlags = nativeFd.kfdFlags
            retVal.FolderTypeID = nativeFd.fidType
        Finally
            ' Free the buffers allocated during this call
            Marshal.FreeCoTaskMem(nativeFd.pszName)
            Marshal.FreeCoTaskMem(nativeFd.pszDescription)
            Marshal.FreeCoTaskMem(nativeFd.pszRelativePath)
            Marshal.FreeCoTaskMem(nativeFd.pszParsingName)
            Marshal.FreeCoTaskMem(nativeFd.pszTooltip)
            Marshal.FreeCoTaskMem(nativeFd.pszLocalizedName)
            Marshal.FreeCoTaskMem(nativeFd.pszIcon)
            Marshal.FreeCoTaskMem(nativeFd.pszSecurity)
        End Try

        Return retVal
    End Function
End Class
