' Wraps shell32 and user32 calls that fetch shell icons for files and folders and pull icons out
' of icon resources. Each native handle is cloned into a managed Icon and then destroyed. The
' ByDPI variants return the 16-pixel icon unchanged when DPI.GetDPIScale returns 1. Otherwise they
' fetch the large icon and shrink it through ResizeImage and ImageToIcon. SplitPathIndex separates
' a "path,index" string so that its parts can be passed to ExtractIcons.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Public Class MyClsIcon
    ''' <summary>
    ''' 获取默认图标参数定列表
    ''' </summary>
    ''' <remarks></remarks>
    Enum IconSize
        ''' <summary>
        ''' 大图标/32x32
        ''' </summary>
        ''' <remarks></remarks>
        LargeIcon = 0
        ''' <summary>
        ''' 小图标/16x16
        ''' </summary>
        ''' <remarks></remarks>
        SmallIcon = 1
    End Enum
    ''' <summary>
    ''' SHGetFileInfo 标志
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> _
    Private Enum IconFlags As Integer
        SmallIconFlag = &H1
        NoFlags = &H0
        IconFlag = &H100
        DisplayNameFlag = &H200
        TypeNameFlag = &H400
        SystemIconIndexFlag = &H4000
        UseFileAttributesFlag = &H10
    End Enum
    ''' <summary>
    ''' 说明SHGetFileInfo函数的SHFILEINFO结构
    ''' </summary>
    ''' <remarks></remarks>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure ShellFileInfo
        ''' <summary>
        ''' Field order and the fixed string lengths must mirror the native SHFILEINFO layout,
        ''' because SizeOf(info) is passed as the buffer size and the shell writes the fields by
        ''' position.
        ''' </summary>
        Dim _hIcon As IntPtr
        Dim _iIcon As Integer
        Dim _dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> Dim _szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80)> Dim _szTypeName As String
    End Structure
    ''' <summary>
    ''' 使用API SHGetFileInfo获取文件或文件夹相关信息
    ''' </summary>
    ''' <param name="pszPath">文件/文件夹路径</param>
    ''' <param name="dwFileAttributes">文件/文件夹属性，如果uFlags参数未包含SHGFI_USEFILEATTRIBUTES标志，则该参数无效</param>
    ''' <param name="psfi">指向接收文件信息SHFILEINFO结构的指针。</param>
    ''' <param name="cbSizeFileInfo">指定SHFILEINFO结构的大小（以字节为单位）</param>
    ''' <param name="uFlags">指示要检索的文件信息标志的组合，是枚举IconFlags之值的组合
    ''' <para>SHGFI_DISPLAYNAME 检索显示名称并将其放在psfi.szDisplayName中。 这是本地化的名称，如果有的话。</para>
    ''' <para>SHGFI_TYPENAME 检索文件的类型描述并将其放置在psfi.szTypeName中</para>
    ''' <para>SHGFI_ATTRIBUTES 检索项目属性并将它们放置在psfi.dwAttributes中。</para>
    ''' <para>SHGFI_ICONLOCATION 检索包含图标的文件的名称及其在psfi.szDisplayName和psfi.iIcon成员中的位置。 呼叫者负责确保psfi.szDisplayName足够大以接收路径和文件名。</para>
    ''' <para>SHGFI_EXETYPE 返回一个值，指定可执行文件类型：返回值的低字包含以下值之一。</para>
    ''' <para>返回值的高字包含以下两个值之一：</para>
    ''' <para>SHGFI_SYSICONINDEX 唯一返回系统图像列表中的图标索引。 图标索引在psfi.iIcon中返回。 这是十六进制常量0x4000。SHGFI_SYSICONINDEX标志通常作为唯一标志指定。</para>
    ''' <para>SHGFI_SELECTED设置文件是否被选中时显示的图标的标志。 如果用户选择该项目，则可能会显示文件icon的打开版本。 例如，如果用户选择一个文件夹，则可以使用SHGFI_SELECTED标志获取图标的打开文件夹版本。</para>
    ''' <para>SHGFI_LINKOVERLAY 修改图标以包含图标文件的链接覆盖。</para>
    ''' <para>SHGFI_ICON 检索图标的句柄并将其放在psfi.hIcon中。这是十六进制常量0x100</para>
    ''' <para>SHGFI_LARGEICON 检索大图标（32 x 32像素）</para>
    ''' <para>SHGFI_SMALLICON 检索小图标（16 x 16像素）</para>
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function SHGetFileInfo Lib "shell32.dll" ( _
            ByVal pszPath As String, _
            ByVal dwFileAttributes As Integer, _
            ByRef psfi As ShellFileInfo, _
            ByVal cbSizeFileInfo As Integer, _
            ByVal uFlags As Integer _
        ) As IntPtr
    ''' <summary>
    ''' 旧式提取图标API，获取文件的大/小图标
    ''' </summary>
    ''' <param name="lpFileName">指向文件名的指针</param>
    ''' <param name="nIconIndex">返回图标的索引</param>
    ''' <param name="phiconLarge">指向32X32大图标数组的指针，若为null则不提取大图标</param>
    ''' <param name="phiconSmall">指向16X16小图标数组的指针，若为null则不提取小图标</param>
    ''' <param name="nIcons">传送的图标句柄数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function ExtractIconEx Lib "shell32.dll" Alias "ExtractIconExA" ( _
        ByVal lpFileName As String, _
        ByVal nIconIndex As Integer, _
        ByVal phiconLarge As IntPtr(), _
        ByVal phiconSmall As IntPtr(), _
        ByVal nIcons As Integer _
    ) As Integer
    ''' <summary>
    ''' 显示图标选择对话框
    ''' </summary>
    ''' <param name="hwndOwner">对话框所有者</param>
    ''' <param name="lpstrFile">预定义的路径</param>
    ''' <param name="nMaxFile">预定义的路径长度</param>
    ''' <param name="lpdwIconIndex">图标索引</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Unicode Function PickIconDlg Lib "shell32.dll" Alias "#62" (ByVal hwndOwner As System.IntPtr, ByVal lpstrFile As System.Text.StringBuilder, ByVal nMaxFile As Integer, ByRef lpdwIconIndex As Integer) As Integer
    ''' <summary>
    ''' 销毁图标资源
    ''' </summary>
    ''' <param name="hIcon">图标句柄</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As Integer) As Integer
    ''' <summary>
    ''' 获取系统默认文件图标
    ''' </summary>
    ''' <param name="FileName">文件名称，只能是绝对路径</param>
    ''' <param name="IconSize">图标大小</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDefaultIcon(ByVal FileName As String, Optional ByVal IconSize As IconSize = IconSize.SmallIcon, Optional ByVal SaveIconPath As String = "") As Icon
        Dim ico As Icon = Nothing
        Try
            Dim info As New ShellFileInfo
            If IconSize = IconSize.SmallIcon Then
                ' SHGetFileInfo's return value is ignored, so failure shows up only as an
                ' exception from Icon.FromHandle, which the catch turns into Nothing.
                Call SHGetFileInfo(FileName, 0, info, SizeOf(info), IconFlags.IconFlag Or IconFlags.SmallIconFlag)
            Else
                ' Or NoFlags adds no bits; IconFlag alone, without SmallIconFlag, makes the shell
                ' return the large icon.
                Call SHGetFileInfo(FileName, 0, info, SizeOf(info), IconFlags.IconFlag Or IconFlags.NoFlags)
            End If
            ' The returned Icon is a clone, since the FromHandle wrapper does not own the shell's
            ' handle, which is destroyed here.
            ico = CType(Icon.FromHandle(info._hIcon).Clone(), Icon)
            DestroyIcon(CInt(info._hIcon))
            ' An error while saving is swallowed, but the icon already cloned is still returned.
            If Not SaveIconPath = "" Then
                Using fs As New FileStream(SaveIconPath, FileMode.Create)
                    ico.Save(fs)
                End Using
            End If
        Catch ex As Exception

        End Try
        Return ico
    End Function
    ''' <summary>
    ''' 获取系统默认文件图标/根据DPI设置
    ''' </summary>
    ''' <param name="FileName">文件名称，只能是绝对路径</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDefaultIconByDPI(ByVal FileName As String, Optional ByVal SaveIconPath As String = "") As Icon
        ' In the scaled branch, any SaveIconPath file receives the unresized large icon, because
        ' GetDefaultIcon saves before the resize happens here.
        If DPI.GetDPIScale = 1 Then 'DPI<150%
            Return GetDefaultIcon(FileName, IconSize.SmallIcon, SaveIconPath)
        Else '150%<=DPI<=300%
            Dim ico As Icon = GetDefaultIcon(FileName, IconSize.LargeIcon, SaveIconPath)
            If ico IsNot Nothing Then
                Dim OldWidth As Integer = 16 '原图标宽度 DPI<150%
                ' A scale of 1.5, for example, gives CInt(16 * 1.5) = 24, so the large icon is
                ' drawn down to 24x24.
                Dim NewIconWidth As Integer = CInt(OldWidth * DPI.GetDPIScale) '新图标宽度
                Dim NewIconHeight As Integer = NewIconWidth '新图标高度
                ' ResizeImage disposes the bitmap made by ToBitmap when it succeeds, so it is not
                ' reused afterwards.
                Dim resizedIcon As Bitmap = ResizeImage(ico.ToBitmap, NewIconWidth, NewIconHeight) '调整图标大小
                Return ImageToIcon(resizedIcon)
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' 从DLL及ICO文件中提取图标/忽略DPI设置
    ''' </summary>
    ''' <param name="iconfile">文件路径</param>
    ''' <param name="iconindex">图标索引</param>
    ''' <param name="LargeIcon">是否大图标</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExtractIcons(ByVal iconfile As String, ByVal iconindex As Integer, ByVal LargeIcon As Boolean) As Icon
        Dim count As New Integer
        ' Each array has one slot, matching nIcons = 1, so ExtractIconEx writes at most one handle
        ' into each.
        Dim phiconSmall As IntPtr() = New IntPtr(0) {}
        Dim phiconLarge As IntPtr() = New IntPtr(0) {}
        Try
            ' An index of -1 is treated as the first icon.
            If iconindex = -1 Then iconindex = 0
            If LargeIcon = True Then
                count = ExtractIconEx(iconfile, iconindex, phiconLarge, phiconSmall, 1)
            Else
                count = ExtractIconEx(iconfile, iconindex, phiconSmall, phiconLarge, 1)
            End If
            If (count > 0 AndAlso Not phiconLarge(0).Equals(IntPtr.Zero)) Then
                ' Cloned because the Finally block destroys the native handle even on this Return
                ' path.
                Dim ico As Icon = CType(System.Drawing.Icon.FromHandle(phiconLarge(0)).Clone(), Icon)
                Return ico
            End If
        Catch ex As Exception

        Finally
            ' Both arrays are cleaned up, since ExtractIconEx fills one handle in each when both
            ' arrays are passed.
            For Each i As IntPtr In phiconLarge
                If (Not i.Equals(IntPtr.Zero)) Then
                    DestroyIcon(CInt(i))
                End If
            Next
            For Each i As IntPtr In phiconSmall
                If (Not i.Equals(IntPtr.Zero)) Then
                    DestroyIcon(CInt(i))
                End If
            Next
        End Try
        ' Reached when count is 0, when the handle is zero, or after an exception.
        Return Nothing
    End Function
    ''' <summary>
    ''' 从DLL及ICO文件中提取图标/根据DPI设置
    ''' </summary>
    ''' <param name="iconfile">文件路径</param>
    ''' <param name="iconindex">图标索引</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExtractIconsByDPI(ByVal iconfile As String, ByVal iconindex As Integer) As Icon
        ' Same scaling rule as GetDefaultIconByDPI: at a scale of 1 the 16-pixel icon is extracted
        ' directly. At any other scale the large icon is extracted and resized.
        If DPI.GetDPIScale = 1 Then 'DPI<150
            Return ExtractIcons(iconfile, iconindex, False)
        Else '150%<=DPI<=300%
            ' The value 16 * scale is not checked against the large icon's size, so a larger scale
            ' would enlarge it instead of shrinking it.
            Dim ico As Icon = ExtractIcons(iconfile, iconindex, True)
            If ico IsNot Nothing Then
                Dim OldWidth As Integer = 16 '原图标宽度 DPI<150%
                Dim NewIconWidth As Integer = CInt(OldWidth * DPI.GetDPIScale) '新图标宽度
                Dim NewIconHeight As Integer = NewIconWidth '新图标高度
                Dim resizedIcon As Bitmap = ResizeImage(ico.ToBitmap, NewIconWidth, NewIconHeight) '调整图标大小
                Return ImageToIcon(resizedIcon)
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' 获取系统默认文件夹图标
    ''' </summary>
    ''' <param name="FolderPath">文件夹路径</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFolderIcon(ByVal FolderPath As String, Optional ByVal IconSize As IconSize = IconSize.SmallIcon) As Icon
        Dim ico As Icon = Nothing
        Try
            Dim info As New ShellFileInfo
            ' The branches are tested in the reverse order from GetDefaultIcon, but the mapping is
            ' the same: large uses IconFlag alone and small adds SmallIconFlag.
            If IconSize = IconSize.LargeIcon Then
                Call SHGetFileInfo(FolderPath, 0, info, SizeOf(info), IconFlags.IconFlag Or IconFlags.NoFlags)
            Else
                Call SHGetFileInfo(FolderPath, 0, info, SizeOf(info), IconFlags.IconFlag Or IconFlags.SmallIconFlag)
            End If
            ' Same clone-then-destroy order as in GetDefaultIcon, so the returned Icon does not
            ' depend on the shell's handle.
            ico = CType(Icon.FromHandle(info._hIcon).Clone(), Icon)
            DestroyIcon(CInt(info._hIcon))
        Catch ex As Exception

        End Try
        Return ico
    End Function
    ''' <summary>
    ''' 获取系统默认文件夹图标/根据DPI设置
    ''' </summary>
    ''' <param name="FolderPath">文件夹路径</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFolderIconByDPI(ByVal FolderPath As String) As Icon
        If DPI.GetDPIScale = 1 Then 'DPI<150%
            Return GetFolderIcon(FolderPath, IconSize.SmallIcon)
        Else '150%<=DPI<=300%
            Dim ico As Icon = GetFolderIcon(FolderPath, IconSize.LargeIcon)
            If ico IsNot Nothing Then
                Dim OldWidth As Integer = 16 '原图标宽度 DPI<150%
                Dim NewIconWidth As Integer = CInt(OldWidth * DPI.GetDPIScale) '新图标宽度
                Dim NewIconHeight As Integer = NewIconWidth '新图标高度
                Dim resizedIcon As Bitmap = ResizeImage(ico.ToBitmap, NewIconWidth, NewIconHeight) '调整图标大小
                Return ImageToIcon(resizedIcon)
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' 根据DPI设置调整图像大小
    ''' </summary>
    ''' <param name="OriginalImage">原图像</param>
    ''' <param name="NewImageWidth">新图像宽度</param>
    ''' <param name="NewImageHeight">新图像高度</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ResizeImage(ByVal OriginalImage As Bitmap, ByVal NewImageWidth As Integer, ByVal NewImageHeight As Integer) As Bitmap
        Dim newImage As Bitmap
        Dim Gr As Graphics
        Try
            ' The new Bitmap uses the default 32-bit ARGB format, so transparent icon pixels stay
            ' transparent after scaling.
            newImage = New Bitmap(NewImageWidth, NewImageHeight)
            Gr = Graphics.FromImage(newImage)
            Gr.InterpolationMode = InterpolationMode.HighQualityBicubic
            ' The whole source is stretched into the whole target rectangle, so width and height
            ' scale independently. Square icons keep their shape only because callers pass equal
            ' sizes.
            Gr.DrawImage(OriginalImage, New Rectangle(0, 0, NewImageWidth, NewImageHeight), New Rectangle(0, 0, OriginalImage.Width, OriginalImage.Height), GraphicsUnit.Pixel)
            Gr.Dispose()
            ' The caller's bitmap is disposed on success. Callers must use only the returned
            ' bitmap.
            OriginalImage.Dispose()
            Return newImage
        Catch ex As Exception

        End Try
        ' Only reached after an exception, and it hands back the input bitmap unscaled.
        Return OriginalImage
    End Function
    ''' <summary>
    ''' 将Image转换为Icon
    ''' </summary>
    ''' <param name="SourceImage">需转换的图像</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ImageToIcon(ByVal SourceImage As Image) As Icon
        ' The source is copied, so this method does not dispose SourceImage.
        Dim bj As New Bitmap(SourceImage)
        ' The Icon wraps the GetHicon handle without owning it, so disposing bj on the next line
        ' leaves the icon usable.
        Dim newIcon As Icon = Icon.FromHandle(bj.GetHicon)
        bj.Dispose()
        Return newIcon
    End Function
    ''' <summary>
    ''' 分离参数和图标完整路径
    ''' </summary>
    ''' <param name="PathIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SplitPathIndex(ByVal PathIndex As String) As String()
        ' Holds two elements by default: index 0 for the path and index 1 for the icon index as
        ' text.
        Dim str As String() = New String(1) {}
        ' For example, "shell32.dll,-4" splits into {"shell32.dll", "-4"}. Each extra comma adds
        ' another element, and all of them are returned.
        If PathIndex.Contains(",") Then
            str = PathIndex.Split(","c)
        Else
            str(0) = PathIndex
            ' Without a comma, the index defaults to "0", the first icon.
            str(1) = "0"
        End If
        ' Only the path element goes through ParseFilePath.GetFileImagePathFromCommandLine. The
        ' index stays an unparsed string, so the caller converts it before passing it to
        ' ExtractIcons.
        str(0) = ParseFilePath.GetFileImagePathFromCommandLine(str(0))
        Return str
    End Function
End Class
