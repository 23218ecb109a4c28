Imports System.Runtime.InteropServices
Imports App.Support

Public Class KnownFolderManager

    ''' <summary>
    ''' Created once when the class is first used and shared by every method here, so all lookups go
    ''' through this one manager object.
    ''' </summary>
    Private Shared Manager As IKnownFolderManagerNative = DirectCast(New KnownFolderManagerNative(), IKnownFolderManagerNative)

    ''' <summary>
    ''' Find a known folder object for a given CSIDL value.
    ''' </summary>
    ''' <param name="csidl"></param>
    ''' <returns>KnownFolder</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKnownFolder(csidl As Integer) As KnownFolder
        ' The CSIDL is first mapped to a folder ID and that ID then to the folder, so the two
        ' calls must stay in this order.
        Dim knownFolderID As Guid

        Manager.GetFolderIdForKnownFolder(csidl, knownFolderID)

        Dim kf As IKnownFolderNative = Nothing

        Manager.GetFolder(knownFolderID, kf)

        ' No check is made on kf; if the lookup leaves it Nothing, the wrapper is still returned
        ' and throws on its first member access.
        Return New KnownFolder(kf)
    End Function


    ''' <summary>
    ''' Finds a known folder object for a given known folder ID.
    ''' </summary>
    ''' <param name="knownFolderID"></param>
    ''' <returns>KnownFolder</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKnownFolder(knownFolderID As Guid) As KnownFolder
        Dim kf As IKnownFolderNative = Nothing

        Manager.GetFolder(knownFolderID, kf)

        Return New KnownFolder(kf)
    End Function


    ''' <summary>
    ''' Finds a known folder object for a given known folder canonical name.
    ''' </summary>
    ''' <param name="canonicalName"></param>
    ''' <returns>KnownFolder</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKnownFolder(canonicalName As String) As KnownFolder
        Dim kf As IKnownFolderNative = Nothing

        Manager.GetFolderByName(canonicalName, kf)

        Return New KnownFolder(kf)
    End Function


    ''' <summary>
    ''' Finds a known folder from the path.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="mode"></param>
    ''' <returns>KnownFolder</returns>
    ''' <remarks></remarks>
    Public Shared Function FindFolderFromPath(path As String, mode As KnownFolderFindMode) As KnownFolder
        Dim kf As IKnownFolderNative = Nothing

        Manager.FindFolderFromPath(path, mode, kf)

        Return New KnownFolder(kf)
    End Function


    ''' <summary>
    ''' Find the CSIDL for a given known folder.
    ''' </summary>
    ''' <param name="knownFolderID"></param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCsidl(knownFolderID As Guid) As Integer
        Dim csidl As Integer

        Manager.GetCSIDLFromFolderId(knownFolderID, csidl)

        Return csidl
    End Function


    ''' <summary>
    ''' Find the file system path for a given known folder.
    ''' </summary>
    ''' <param name="knownFolderID"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Shared Function GetKnownFolderPath(knownFolderID As Guid) As String
        Dim kf As IKnownFolderNative = Nothing

        Manager.GetFolder(knownFolderID, kf)

        ' Uses default retrieval options, the same as KnownFolder.Path.
        Return kf.GetPath(KnownFolderRetrievalOptions.None)
    End Function


    ''' <summary>
    ''' Get all Known folder IDs,
    ''' </summary>
    ''' <returns>A list of Guids, each of which is a known folder ID</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKnownFolderIdentifiers() As Guid()
        ' Filled by the native call with one block of memory that this method owns and must free.
        Dim folderIds As IntPtr
        Dim count As UInteger = 0

        ' List all known folders
        Manager.GetFolderIds(folderIds, count)

        ' Now that we know the number of folder IDs in the array,
        ' convert raw pointers into Guid objects and put them in our return array as
        ' this is a more easy to understand and type-safe manner of dealing with Guids
        Dim folders As Guid()
        Dim nextPtr As IntPtr

        Try
            ' VB array bounds are inclusive, so an upper bound of count - 1 gives exactly count
            ' elements.
            folders = New Guid(CInt(count - 1)) {}
            nextPtr = folderIds

            ' Note count-1: unit32 in C# and long in VB.NET
            ' because comparing long and int is a pain
            For i As Integer = 0 To CInt(count - 1)
                ' Each entry is copied out as a Guid value, so the array stays valid after the
                ' block is freed below.
                folders(i) = CType(Marshal.PtrToStructure(nextPtr, GetType(Guid)), Guid)
                ' Entries sit back to back, 16 bytes each; with count 3 the reads happen at
                ' offsets 0, 16 and 32.
                nextPtr = IntPtr.Add(nextPtr, Marshal.SizeOf(GetType(Guid)))
            Next
        Finally
            ' Freed once, after every entry is copied, and also when the copy throws.
            Marshal.FreeCoTaskMem(folderIds)
        End Try

        Return folders
    End Function


    ''' <summary>
    ''' Registers a new known folder with the system.
    ''' </summary>
    ''' <param name="knownFolderGuid"></param>
    ''' <param name="knownFolderDefinition"></param>
    ''' <remarks></remarks>
    Public Shared Sub RegisterFolder(knownFolderGuid As Guid, knownFolderDefinition As KnownFolderDefinition)
        Dim pDefinition As KnownFolderDefinitionNative = Nothing

        ' Every pointer is zeroed before the Try so the Finally frees only what was allocated;
        ' freeing IntPtr.Zero does nothing.
        pDefinition.pszName = IntPtr.Zero
        pDefinition.pszDescription = IntPtr.Zero
        pDefinition.pszRelativePath = IntPtr.Zero
        pDefinition.pszParsingName = IntPtr.Zero
        pDefinition.pszTooltip = IntPtr.Zero
        pDefinition.pszLocalizedName = IntPtr.Zero
        pDefinition.pszIcon = IntPtr.Zero
        pDefinition.pszSecurity = IntPtr.Zero

        Try
            pDefinition.category = knownFolderDefinition.Category

            ' Use StringToCoTask to free memory
            pDefinition.pszName = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.Name)
            ' A string member that is Nothing is passed as IntPtr.Zero.
            pDefinition.pszDescription = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.Description)
            pDefinition.parentID = knownFolderDefinition.ParentID
            pDefinition.pszRelativePath = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.RelativePath)
            pDefinition.pszParsingName = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.ParsingName)
            pDefinition.pszTooltip = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.Tooltip)
            pDefinition.pszLocalizedName = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.LocalizedNameResource)
            pDefinition.pszIcon = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.IconResource)
            pDefinition.pszSecurity = Marshal.StringToCoTaskMemAuto(knownFolderDefinition.Security)
            ' The FileAttributes flags are passed as their raw unsigned bits.
            pDefinition.dwAttributes = CUInt(knownFolderDefinition.Attributes)
            pDefinition.kfdFlags = knownFolderDefinition.DefinitionFlags
            pDefinition.fidType = knownFolderDefinition.FolderTypeID

            ' The strings are only lent for this call and are freed right after it returns or
            ' throws.
            Manager.RegisterFolder(knownFolderGuid, pDefinition)
        Finally
            ' Memory allocated for PWSTR members of knownFolderDefinition
            ' must be freed
            Marshal.FreeCoTaskMem(pDefinition.pszName)
            Marshal.FreeCoTaskMem(pDefinition.pszDescription)
            Marshal.FreeCoTaskMem(pDefinition.pszRelativePath)
            Marshal.FreeCoTaskMem(pDefinition.pszParsingName)
            Marshal.FreeCoTaskMem(pDefinition.pszTooltip)
            Marshal.FreeCoTaskMem(pDefinition.pszLocalizedName)
            Marshal.FreeCoTaskMem(pDefinition.pszIcon)
            Marshal.FreeCoTaskMem(pDefinition.pszSecurity)
        End Try
    End Sub


    ''' <summary>
    ''' Unregisters a known folder from the system.
    ''' </summary>
    ''' <param name="knownFolderGuid"></param>
    ''' <remarks></remarks>
    Public Shared Sub UnregisterFolder(knownFolderGuid As Guid)
        Manager.UnregisterFolder(knownFolderGuid)
    End Sub

    ''' <summary>
    ''' Writes the folder's shell registration under HKEY_CLASSES_ROOT\CLSID\ClassID and returns
    ''' True only when every write succeeds. CreateSubKey opens a key that already exists, so
    ''' calling again with the same ClassID overwrites the values.
    ''' </summary>
    Public Shared Function CreateCustomClassFolder(ClassID As String, FolderTitle As String, FolderPath As String, Optional ByVal IconPath As String = "", Optional ByVal IconIndex As Integer = 0) As Boolean
        Try

            'Folder GUID must be in {clsid} format
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID).SetValue("", FolderTitle)
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID).SetValue(StringTable.GetString(1286), FolderPath)

            ' An empty IconPath falls back to a fixed icon value from the string table.
            If IconPath = "" Then
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\DefaultIcon").SetValue("", StringTable.GetString(1326))
            Else
                ' The value is the path, a separator and the index. With the default IconIndex it
                ' ends in 0.
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\DefaultIcon").SetValue("", IconPath & StringTable.GetString(1262) & IconIndex)
            End If

            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & StringTable.GetString(1397)).SetValue("", StringTable.GetString(1428))
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & StringTable.GetString(1397)).SetValue(StringTable.GetString(1451), StringTable.GetString(1480))

            ' Fixed class ID written under Instance; its start-up settings go in InitPropertyBag
            ' below.
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\Instance").SetValue("CLSID", "{0E5AAE11-A475-4c5b-AB00-C66DE400274E}")

            ' An Integer value is stored as a DWORD.
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\Instance\InitPropertyBag").SetValue("Attributes", 21)
            ' ExpandString lets environment variables such as %USERPROFILE% in FolderPath be
            ' expanded when the value is read.
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\Instance\InitPropertyBag").SetValue(StringTable.GetString(1668), FolderPath, Microsoft.Win32.RegistryValueKind.ExpandString)

            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & StringTable.GetString(1681)).SetValue("", StringTable.GetString(1770))
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & StringTable.GetString(1847)).SetValue("", StringTable.GetString(1940))
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & StringTable.GetString(2017)).SetValue("", StringTable.GetString(2106))
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & StringTable.GetString(2183)).SetValue("", StringTable.GetString(2274))

            ' Worked value: &HF080004D - &H10000000 - 1 = &HE080004C. As Integer literals the hex
            ' values are negative, so the result fits the signed 32 bits a DWORD is written from.
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\ShellFolder").SetValue("Attributes", &HF080004D - &H10000000 - 1, Microsoft.Win32.RegistryValueKind.DWord)
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\ShellFolder").SetValue(StringTable.GetString(2418), "")
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\" & ClassID & "\ShellFolder").SetValue(StringTable.GetString(2457), "")
            Return True
        Catch ex As Exception 'something didn't work out
        End Try
        ' Any exception ends up here, and keys written before it stay in place.
        Return False
    End Function


End Class
