''' <summary>
''' Scales WinForms, AdvTree and DotNetBar control sizes by the ratio of the user's LogPixels
''' registry value to 96. AppliedDPI reads and writes that value through MyClsREG_DWORD, and
''' GetDPIScale turns it into a factor. Every Set routine then multiplies the control's current
''' sizes by that factor in place. A routine should run once per control, since a second call
''' compounds the factor. Errors are swallowed, so the control may be left partly or wholly
''' unscaled.
''' </summary>
Public Class DPI

    '常数
    Public Shared Property AppliedDPI As Integer
        Get
            ' Reads LogPixels under HKCU\Control Panel\Desktop, passing &H60 (96) as the last
            ' argument, which is the same base that GetDPIScale divides by.
            Return MyClsREG_DWORD.GetRegValue(Microsoft.Win32.Registry.CurrentUser, "Control Panel\Desktop", "LogPixels", &H60)
        End Get
        Set(value As Integer)
            MyClsREG_DWORD.SetRegValue(Microsoft.Win32.Registry.CurrentUser, "Control Panel\Desktop", "LogPixels", value, -2)
        End Set
    End Property
    Public Shared Function GetDPIScale() As Single
        Dim _Scale As Single = 1.0
        Try
            ' Example: LogPixels 144 gives 144 / 96 = 1.5. If the read throws, the factor stays
            ' 1.0 and sizes are left unchanged.
            _Scale = AppliedDPI / 96.0
        Catch ex As Exception
        End Try
        Return _Scale
    End Function

    '控件相关
    Public Shared Sub SetListViewColumnWidth(ByVal ListViewName As ListView)
        Try
            For Each ch As ColumnHeader In ListViewName.Columns
                ' Width is an Integer, so the Single product is rounded on assignment: a width of
                ' 100 at 1.5 becomes 150.
                ch.Width = ch.Width * GetDPIScale()
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub SetTreeViewItemHeight(ByVal TreeViewName As TreeView)
        Try
            TreeViewName.ItemHeight = TreeViewName.ItemHeight * GetDPIScale()
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub SetAdvTreeColumnWidth(ByVal AdvTreeName As DevComponents.AdvTree.AdvTree)
        Try
            For Each ch As DevComponents.AdvTree.ColumnHeader In AdvTreeName.Columns
                ' Hidden columns are skipped and keep their unscaled width.
                If ch.Visible Then
                    ch.Width.Absolute = ch.Width.Absolute * GetDPIScale()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub SetComboBoxItemSize(ByVal ComboBoxItemName As DevComponents.DotNetBar.ComboBoxItem)
        Try
            ' If one setter throws, the sizes after it stay unscaled.
            ComboBoxItemName.ItemHeight = ComboBoxItemName.ItemHeight * GetDPIScale()
            ComboBoxItemName.ComboWidth = ComboBoxItemName.ComboWidth * GetDPIScale()
            ComboBoxItemName.DropDownWidth = ComboBoxItemName.DropDownWidth * GetDPIScale()
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub SetWizardButtonHeight(ByVal WizardName As DevComponents.DotNetBar.Wizard)
        Try
            WizardName.ButtonHeight = WizardName.ButtonHeight * GetDPIScale()
        Catch ex As Exception
        End Try
    End Sub

    '控件容器
    Public Shared Sub SetBarHeight(ByVal BarName As DevComponents.DotNetBar.Bar, ByVal ImageOnAbove As Boolean)
        Try
            Dim _DPIScale As Single = GetDPIScale()
            Dim _BaseHeight As Integer
            ' Base heights before scaling are 48 with the image above the text, and 40 otherwise.
            If ImageOnAbove Then
                _BaseHeight = 48
            Else
                _BaseHeight = 40 '无文字时
            End If
            For Each bi As DevComponents.DotNetBar.BaseItem In BarName.Items
                If TypeOf bi Is DevComponents.DotNetBar.ButtonItem Then
                    Dim btni As DevComponents.DotNetBar.ButtonItem = bi
                    ' The button grows only by the image's growth: a 32-pixel image at 1.5 adds 32
                    ' * 0.5 = 16 to the current width, while the height becomes 48 * 1.5 = 72.
                    Dim _Width As Integer = btni.ImageFixedSize.Width * (_DPIScale - 1)
                    btni.FixedSize = New Size(btni.Size.Width + _Width, _BaseHeight * _DPIScale)
                    ' The image is resized only after FixedSize has been computed from its
                    ' unscaled width.
                    btni.ImageFixedSize = New Size(btni.ImageFixedSize.Width * _DPIScale, btni.ImageFixedSize.Height * _DPIScale)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub SetItemPanelImageFixedSize(ByVal ItemPaneName As DevComponents.DotNetBar.ItemPanel)
        Try
            Dim _DPIScale As Single = GetDPIScale()
            For Each bi As DevComponents.DotNetBar.BaseItem In ItemPaneName.Items
                If TypeOf (bi) Is DevComponents.DotNetBar.ButtonItem Then
                    Dim btni As DevComponents.DotNetBar.ButtonItem = bi
                    btni.ImageFixedSize = New Size(btni.ImageFixedSize.Width * _DPIScale, btni.ImageFixedSize.Height * _DPIScale)
                End If
            Next
            ' Runs once after the loop, even when the panel holds no ButtonItem.
            ItemPaneName.ItemSpacing = ItemPaneName.ItemSpacing * _DPIScale
        Catch ex As Exception
        End Try
    End Sub

End Class
