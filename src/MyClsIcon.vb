Imports Microsoft.Win32
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Runtime.InteropServices
Public Class MyClsIcon

#Region "API && Structures && Enums"

    ''' <summary>
    ''' Fills the SHFILEINFO passed by reference; the methods below read only its hIcon field.
    ''' </summary>
    Private Declare Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, _
    ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, _
    ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr

    ''' <summary>
    ''' The fixed string sizes of 260 and 80 characters let Marshal.SizeOf report the full native
    ''' size passed as cbFileInfo.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80)> _
        Public szTypeName As String
    End Structure

    ''' <summary>
    ''' LargeIcon is zero, so asking for a large icon means leaving SmallIcon out: Icon alone is
    ''' &amp;H100, Icon Or SmallIcon is &amp;H101.
    ''' </summary>
    <Flags()> _
Private Enum SHGFI As Integer
        SmallIcon = &H1
        LargeIcon = &H0
        Icon = &H100
        DisplayName = &H200
        Typename = &H400
        SysIconIndex = &H4000
        UseFileAttributes = &H10
    End Enum

    ''' <summary>
    ''' Writes one handle per requested icon into the first element of each array; ExtractIcons asks
    ''' for one and destroys whatever comes back.
    ''' </summary>
    Private Declare Function ExtractIconEx Lib "shell32.dll" Alias "ExtractIconExA" (ByVal szFileName As String, _
ByVal nIconIndex As Integer, _
ByVal phiconLarge As IntPtr(), _
ByVal phiconSmall As IntPtr(), _
ByVal nIcons As Integer) As Integer

    ''' <summary>
    ''' Imported by ordinal 62 with Unicode marshalling, so the StringBuilder is passed as a
    ''' wide-character buffer of nMaxFile characters.
    ''' </summary>
    Public Declare Unicode Function PickIconDlg Lib "shell32.dll" Alias "#62" (ByVal hwndOwner As IntPtr, ByVal lpstrFile As System.Text.StringBuilder, ByVal nMaxFile As Integer, ByRef lpdwIconIndex As Integer) As Integer

    Public Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As Integer) As Integer

    Public Enum IconSize
        LargeIcon = 0
        SmallIcon = 1
    End Enum

#End Region

#Region "Get Default Icon"

    ''' <summary>
    ''' Use the SHGetFileInfo shell API to get the file's default icon.
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <returns>Return Icon>Icon format</returns>
    Public Shared Function GetDefaultIcon(ByVal FileName As String, Optional ByVal IconSize As IconSize = IconSize.SmallIcon, Optional ByVal SaveIconPath As String = "") As Icon

        ' An exception while saving still returns the icon already wrapped; one raised before
        ' wrapping returns Nothing.
        Dim k As Icon = Nothing
        Try

            Dim shinfo As New SHFILEINFO()

            If IconSize = IconSize.SmallIcon Then
                SHGetFileInfo(FileName, 0, shinfo, _
        Marshal.SizeOf(shinfo), SHGFI.Icon _
        Or SHGFI.SmallIcon)

            Else
                SHGetFileInfo(FileName, 0, shinfo, _
        Marshal.SizeOf(shinfo), SHGFI.Icon)

            End If

            ' Icon.FromHandle does not own the shell's handle, so a clone is kept and the handle
            ' destroyed.
            k = CType(Icon.FromHandle(shinfo.hIcon).Clone(), Icon)
            DestroyIcon(shinfo.hIcon)

            ' An empty SaveIconPath means no file; otherwise FileMode.Create replaces any existing
            ' file at that path.
            If SaveIconPath <> "" Then
                Using fs5 As New FileStream(SaveIconPath, FileMode.Create)
                    k.Save(fs5)
                End Using
            End If

        Catch ex As Exception

        End Try


        Return k

    End Function

    ''' <summary>
    ''' At a scale of 1 the small icon is returned as is; otherwise the large one is resized, and a
    ''' saved file holds the unscaled large icon because saving happens before resizing.
    ''' </summary>
    Public Shared Function GetDefaultIconByDPI(ByVal FileName As String, Optional ByVal SaveIconPath As String = "") As Icon

        If DPI.GetDPIScale = 1 Then
            Return GetDefaultIcon(FileName, IconSize.SmallIcon, SaveIconPath)
        Else

            Dim ico As Icon = GetDefaultIcon(FileName, IconSize.LargeIcon, SaveIconPath)

            If ico IsNot Nothing Then

                ' 16 pixels times the scale, so a scale of 2 gives a 32 by 32 icon.
                Dim target As Integer = 16 * DPI.GetDPIScale

                ' ResizeImage disposes the temporary bitmap from ToBitmap, and ImageToIcon builds
                ' the result from the resized copy.
                Return ImageToIcon(ResizeImage(ico.ToBitmap, target, target))

            Else

                Return Nothing

            End If


        End If

    End Function

#End Region

#Region "Extract Icon"

    ''' <summary>
    ''' LargeIcon only decides which array ExtractIconEx fills: for a small icon the arrays are
    ''' swapped, so hImgLarge(0) always holds the size asked for and is the only one returned.
    ''' </summary>
    Public Shared Function ExtractIcons(ByVal iconfile As String, ByVal iconindex As Integer, ByVal LargeIcon As Boolean) As Icon

        Dim iNbr As Integer = 0
        Dim hImgSmall() As IntPtr = {IntPtr.Zero}
        Dim hImgLarge() As IntPtr = {IntPtr.Zero}

        Try

            ' -1 is treated as 0, so it yields the first icon in the file.
            If iconindex = -1 Then iconindex = 0
            If LargeIcon = True Then
                iNbr = ExtractIconEx(iconfile, iconindex, hImgLarge, hImgSmall, 1)
            Else
                iNbr = ExtractIconEx(iconfile, iconindex, hImgSmall, hImgLarge, 1)
            End If


            ' No icon extracted, or an empty handle, gives Nothing; the Finally block still runs.
            If iNbr <= 0 OrElse hImgLarge(0).Equals(IntPtr.Zero) Then
                Return Nothing
            End If

            ' A clone is returned because the Finally block destroys both extracted handles,
            ' including the one just wrapped.
            Return CType(Icon.FromHandle(hImgLarge(0)).Clone(), Icon)


        Catch ex As Exception
            Return Nothing
        Finally
            ' Runs on every exit path, so no extracted handle outlives the call; zero entries are
            ' skipped.
            For Each icon As IntPtr In hImgLarge
                If Not icon.Equals(IntPtr.Zero) Then
                    DestroyIcon(icon)
                End If
            Next

            For Each icon As IntPtr In hImgSmall
                If Not icon.Equals(IntPtr.Zero) Then
                    DestroyIcon(icon)
                End If
            Next
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same DPI rule as GetDefaultIconByDPI: the small icon at scale 1, otherwise the large one
    ''' resized to 16 times the scale.
    ''' </summary>
    Public Shared Function ExtractIconsByDPI(ByVal iconfile As String, ByVal iconindex As Integer) As Icon

        If DPI.GetDPIScale = 1 Then
            Return ExtractIcons(iconfile, iconindex, False)
        Else

            Dim ico As Icon = ExtractIcons(iconfile, iconindex, True)

            If ico IsNot Nothing Then

                Dim target As Integer = 16 * DPI.GetDPIScale

                Return ImageToIcon(ResizeImage(ico.ToBitmap, target, target))

            Else

                Return Nothing

            End If

        End If

    End Function

#End Region

#Region "Get Folder Icon"

    ''' <summary>
    ''' Use SHGetFileInfo to get the folder icon
    ''' </summary>
    ''' <param name="FolderPath"></param>
    ''' <returns>Return Icon>Icon format</returns>
    Public Shared Function GetFolderIcon(ByVal FolderPath As String, Optional ByVal IconSize As IconSize = IconSize.SmallIcon) As Icon

        ' Unlike GetDefaultIcon nothing is saved, so any exception returns Nothing.
        Dim k As Icon = Nothing
        Try

            Dim shinfo As New SHFILEINFO()

            ' The test here is on LargeIcon, so any other value, including the default, adds
            ' SHGFI.SmallIcon.
            If IconSize = IconSize.LargeIcon Then

                SHGetFileInfo(FolderPath, 0, shinfo, _
       Marshal.SizeOf(shinfo), SHGFI.Icon)

            Else

                SHGetFileInfo(FolderPath, 0, shinfo, _
                Marshal.SizeOf(shinfo), SHGFI.Icon Or SHGFI.SmallIcon)

            End If

            k = CType(Icon.FromHandle(shinfo.hIcon).Clone(), Icon)
            DestroyIcon(shinfo.hIcon)

        Catch ex As Exception

        End Try


        Return k

    End Function

    Public Shared Function GetFolderIconByDPI(ByVal FolderPath As String) As Icon

        If DPI.GetDPIScale = 1 Then
            Return GetFolderIcon(FolderPath, IconSize.SmallIcon)
        Else

            Dim ico As Icon = GetFolderIcon(FolderPath, IconSize.LargeIcon)

            If ico IsNot Nothing Then

                Dim target As Integer = 16 * DPI.GetDPIScale

                Return ImageToIcon(ResizeImage(ico.ToBitmap, target, target))

            Else

                Return Nothing

            End If

        End If

    End Function

#End Region

#Region "Split Path Index"

    ''' <summary>
    ''' Splits a location such as "shell32.dll,4" into {"shell32.dll","4"}; without a comma the
    ''' index defaults to "0", and with more commas Split returns more than two parts, k(0) being
    ''' the text before the first.
    ''' </summary>
    Public Shared Function SplitPathIndex(ByVal PathIndex As String) As String()

        Dim k(1) As String
        If PathIndex.Contains(",") Then
            k = PathIndex.Split(",")
        Else
            k(0) = PathIndex
            k(1) = "0"
        End If

        ' Only the path part is processed; the index part is returned as unparsed text.
        k(0) = ParseFilePath.GetFileImagePathFromCommandLine(k(0))

        Return k

    End Function

#End Region

#Region "ImageToIcon"

    ''' <summary>
    ''' Draws the whole source onto a new canvas of the requested size; on an exception the source
    ''' itself is returned instead.
    ''' </summary>
    Public Shared Function ResizeImage(ByVal OriginalImage As Bitmap, ByVal NewImageWidth As Integer, ByVal NewImageHeight As Integer) As Bitmap

        Try

            ' Output image of the requested size
            Dim modifiedImage As New Bitmap(NewImageWidth, NewImageHeight)

            ' Create new image (this is what actually changes the size of the image) 
            Dim graphicImage As Graphics = Graphics.FromImage(modifiedImage)

            ' Graphical quality of the new image 
            graphicImage.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

            ' Draw new image on the empty canvas 
            graphicImage.DrawImage(OriginalImage, New Rectangle(0, 0, NewImageWidth, NewImageHeight), New Rectangle(0, 0, OriginalImage.Width, OriginalImage.Height), GraphicsUnit.Pixel)

            ' Release the graphics and the original image
            graphicImage.Dispose()
            ' After this the caller's bitmap is unusable; the ByDPI callers pass a temporary from
            ' ToBitmap that nothing else holds.
            OriginalImage.Dispose()

            Return modifiedImage

        Catch ex As Exception
            Return OriginalImage
        End Try

    End Function

    Public Shared Function ImageToIcon(ByVal SourceImage As Image) As Icon

        Dim converBitmap As New Bitmap(SourceImage)

        Dim converIcon As Icon = Icon.FromHandle(converBitmap.GetHicon())
        ' The copy can be disposed at once because the icon wraps the separate handle GetHicon
        ' made from it.
        converBitmap.Dispose()

        Return converIcon

    End Function

#End Region

End Class
