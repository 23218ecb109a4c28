' Checks the library's UI helpers: DPI scaling of WinForms and DotNetBar controls from a stored
' value, the stored colour scheme, Windows 8.1 and 64-bit detection, and balloon tip styling. It
' also covers the splash, login and MDI forms and class id lookups under HKEY_CLASSES_ROOT.
' Several classes clear their registry values in the constructor, which xUnit runs before each
' test, and some clear them again in Dispose, so a value one test writes does not carry over to
' the next.
Imports DevComponents.DotNetBar
Imports W8MPCL

Public Class DpiTests
    Implements IDisposable
    Private Const DesktopKey As String = "Control Panel\Desktop"

    Public Sub New()
        ' Deleting LogPixels is what resets AppliedDPI between tests, leaving the scale at 1.0 as
        ' the first assert expects.
        Registry.CurrentUser.CreateSubKey(DesktopKey).DeleteValue("LogPixels", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.CreateSubKey(DesktopKey).DeleteValue("LogPixels", False)
    End Sub

    <Fact>
    Public Sub TheScaleFollowsTheStoredDpi()
        Assert.Equal(1.0!, DPI.GetDPIScale())
        DPI.AppliedDPI = 120
        Assert.Equal(120, DPI.AppliedDPI)
        ' The scale is AppliedDPI over 96: 120 / 96 = 1.25.
        Assert.Equal(1.25!, DPI.GetDPIScale())
    End Sub

    <Fact>
    Public Sub ControlsAreScaled()
        ' At 120 DPI most sizes below are multiplied by 1.25: column 100 becomes 125, item height
        ' 16 becomes 20, the combo widths 80 and 120 become 100 and 150, and the wizard button 24
        ' becomes 30.
        DPI.AppliedDPI = 120
        Dim list As New ListView
        list.Columns.Add("a", 100)
        Dim tree As New TreeView With {.ItemHeight = 16}
        Dim bar As New Bar
        Dim barButton As New ButtonItem With {.Size = New Size(40, 30), .ImageFixedSize = New Size(32, 32)}
        bar.Items.Add(barButton)
        Dim panel As New ItemPanel With {.ItemSpacing = 4}
        Dim panelButton As New ButtonItem With {.ImageFixedSize = New Size(16, 16)}
        panel.Items.Add(panelButton)
        Dim combo As New ComboBoxItem With {.ItemHeight = 16, .ComboWidth = 80, .DropDownWidth = 120}
        Dim wizard As New Wizard With {.ButtonHeight = 24}
        Dim advTree As New DevComponents.AdvTree.AdvTree
        Dim shown As New DevComponents.AdvTree.ColumnHeader, hidden As New DevComponents.AdvTree.ColumnHeader With {.Visible = False}
        shown.Width.Absolute = 100
        ' The hidden column gets the same width and is expected to stay at 100, so only visible
        ' AdvTree columns are scaled.
        hidden.Width.Absolute = 100
        advTree.Columns.Add(shown)
        advTree.Columns.Add(hidden)

        DPI.SetListViewColumnWidth(list)
        DPI.SetTreeViewItemHeight(tree)
        ' Called with True; the asserts expect the bar button to get a FixedSize of 48×60 and its
        ' 32×32 image to become 40×40.
        DPI.SetBarHeight(bar, True)
        DPI.SetItemPanelImageFixedSize(panel)
        DPI.SetComboBoxItemSize(combo)
        DPI.SetWizardButtonHeight(wizard)
        DPI.SetAdvTreeColumnWidth(advTree)

        Assert.Equal(125, list.Columns(0).Width)
        Assert.Equal(20, tree.ItemHeight)
        Assert.Equal(New Size(48, 60), barButton.FixedSize)
        Assert.Equal(New Size(40, 40), barButton.ImageFixedSize)
        Assert.Equal(New Size(20, 20), panelButton.ImageFixedSize)
        ' 4 × 1.25 = 5, next to the panel button's 16×16 image becoming 20×20.
        Assert.Equal(5, panel.ItemSpacing)
        Assert.Equal({20, 100, 150}, {combo.ItemHeight, combo.ComboWidth, combo.DropDownWidth})
        Assert.Equal(30, wizard.ButtonHeight)
        Assert.Equal({125, 100}, {shown.Width.Absolute, hidden.Width.Absolute})
    End Sub
End Class

Public Class ColorSchemeTests
    ''' <summary>
    ''' The colour scheme is stored under ColorScheme in this key, which is built from the company
    ''' and product names.
    ''' </summary>
    Private Shared ReadOnly ProductKey As String = "Software\" & SoftwareInfo.CompanyName & "\" & SoftwareInfo.ProductName

    <Fact>
    Public Sub AStoredSchemeIsAppliedAndAnUnknownOneGivesTheDefault()
        Dim manager As New StyleManager
        DotNetBarColorSchemeType.ColorSchemeType = eStyle.Windows7Blue
        DotNetBarColorSchemeType.SetDotNetBarColorSchemeStyle(manager)
        ' Once ColorSchemeType is set, applying it gives the StyleManager that same style.
        Assert.Equal(eStyle.Windows7Blue, manager.ManagerStyle)

        Registry.CurrentUser.CreateSubKey(ProductKey).SetValue("ColorScheme", "NoSuchStyle")
        ' An unrecognised style name stored under ColorScheme makes the getter return
        ' DefaultColorSchemeType.
        Assert.Equal(DotNetBarColorSchemeType.DefaultColorSchemeType, DotNetBarColorSchemeType.ColorSchemeType)
    End Sub
End Class

Public Class WindowsVersionTests
    Private Const BiosKey As String = "HARDWARE\DESCRIPTION\System\BIOS"

    <Fact>
    Public Sub TheBiosValueDecidesWindows81()
        ' The BIOS key is removed first, so the first check runs with no value present and
        ' IsWindows8Point1 gives False.
        Registry.LocalMachine.DeleteSubKeyTree(BiosKey, False)
        Try
            Assert.False(DetectWindowsVersion.IsWindows8Point1())
            Registry.LocalMachine.CreateSubKey(BiosKey).SetValue("BIOSVersion", "INTEL - 6222004")
            ' The first text makes the check True and the second gives False, so the result is
            ' decided by the BIOSVersion value.
            Assert.True(DetectWindowsVersion.IsWindows8Point1())
            Registry.LocalMachine.CreateSubKey(BiosKey).SetValue("BIOSVersion", "OTHER")
            Assert.False(DetectWindowsVersion.IsWindows8Point1())
        Finally
            ' The Finally removes the key even when an assert fails, so no test value is left in
            ' HKEY_LOCAL_MACHINE.
            Registry.LocalMachine.DeleteSubKeyTree(BiosKey, False)
        End Try
        Assert.Equal(Environment.Is64BitOperatingSystem, DetectWindowsVersion.OSIs64bit())
    End Sub
End Class

Public Class ShowHelpTipTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The colours are shared static state, so each test ends by restoring them.
        ShowHelpTip.RestoreBalloonTipColor()
    End Sub

    <Fact>
    Public Sub ColoursAreStoredAndRestored()
        ShowHelpTip.BalloonTipBackColor1 = Color.Red
        ShowHelpTip.BalloonTipForeColor = Color.Blue
        Assert.Equal(Color.Red.ToArgb, ShowHelpTip.BalloonTipBackColor1.ToArgb)
        Assert.Equal(Color.Blue.ToArgb, ShowHelpTip.BalloonTipForeColor.ToArgb)

        ShowHelpTip.RestoreBalloonTipColor()
        ' After RestoreBalloonTipColor the background is white and the text black.
        Assert.Equal(Color.White, ShowHelpTip.BalloonTipBackColor1)
        Assert.Equal(Color.Black, ShowHelpTip.BalloonTipForeColor)
    End Sub

    <Fact>
    Public Sub ABalloonIsStyledWhenItIsShown()
        ShowHelpTip.BalloonTipBorderColor = Color.Green
        Dim tip As New BalloonTip
        ' With the library's handler attached to BalloonDisplaying, each balloon is styled from
        ' the stored colours as it is shown.
        AddHandler tip.BalloonDisplaying, AddressOf ShowHelpTip.BalloonTip_BalloonDisplaying
        Using owner As New Form, plain As New Button, titled As New Button
            owner.Controls.AddRange({plain, titled})
            tip.SetBalloonText(plain, "Plain help")
            tip.SetBalloonText(titled, "Titled help")
            tip.SetBalloonCaption(titled, "Title")

            tip.ShowBalloon(plain)
            ' A balloon without a caption gets the border colour set above, but no caption image
            ' and no close button.
            Assert.Equal(Color.Green.ToArgb, tip.BalloonControl.BorderColor.ToArgb)
            Assert.Null(tip.BalloonControl.CaptionImage)
            Assert.False(tip.BalloonControl.ShowCloseButton)
            Dim plainHeight As Integer = tip.BalloonControl.Height

            tip.ShowBalloon(titled)
            ' With a caption, the handler switches to the Office2007Alert style and adds a 16×16
            ' caption image, which makes the balloon taller than the plain one.
            Assert.Equal(eBallonStyle.Office2007Alert, tip.BalloonControl.Style)
            Assert.Equal(New Size(16, 16), tip.BalloonControl.CaptionImage.Size)
            Assert.True(tip.BalloonControl.Height > plainHeight)
            ' The balloon is closed explicitly; the Using block disposes only the form and its
            ' buttons.
            tip.BalloonControl.Close()
        End Using
    End Sub
End Class

Public Class FormTests
    <Fact>
    Public Sub TheSplashAndLoginFormsOpenWithTheirImages()
        Using splash As New frmInitializing, login As New frmLogin
            splash.Show()
            login.Show()
            Assert.NotNull(splash.PictureBox1.Image)
            Assert.NotNull(login.TitleLabel.Image)
            Assert.NotNull(login.LogoImage.Image)
            Assert.Equal("Login", login.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShowMdiFormOpensAChildOfTheParent()
        Using parent As New Form With {.IsMdiContainer = True}, child As New Form
            parent.Show()
            ' The parent is an MDI container and is already shown; ShowMDIForm has to both attach
            ' the child and make it visible.
            ShowForm.ShowMDIForm(child, parent)
            Assert.Same(parent, child.MdiParent)
            Assert.True(child.Visible)
            Assert.Contains(child, parent.MdiChildren)
        End Using
    End Sub
End Class

Public Class SystemClassIdTests
    ''' <summary>
    ''' A CLSID that only these tests create; the constructor deletes it from both the main and the
    ''' Wow6432Node views before each test.
    ''' </summary>
    Private Const Id As String = "{00000000-0000-0000-0000-0000000000A1}"

    Public Sub New()
        Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & Id, False)
        Registry.ClassesRoot.DeleteSubKeyTree("Wow6432Node\CLSID\" & Id, False)
    End Sub

    <Fact>
    Public Sub ClassDataIsReadFromTheClassKey()
        ' The class key holds the default name, an InfoTip, an application name, a DefaultIcon and
        ' an InProcServer32 path, one for each getter checked below.
        Using key = Registry.ClassesRoot.CreateSubKey("CLSID\" & Id)
            key.SetValue("", "Test Folder")
            key.SetValue("InfoTip", "plain tip")
            key.SetValue("System.ApplicationName", "W8MPCL.TestApp")
            key.CreateSubKey("DefaultIcon").SetValue("", "@imageres.dll,-109")
            key.CreateSubKey("InProcServer32").SetValue("", "C:\Windows\test.dll")
        End Using

        Assert.Equal("Test Folder", GetClassInfoFromClassID.GetClassName(Id))
        ' GetClassIconIndex returns the text after the comma in DefaultIcon, sign included.
        Assert.Equal("-109", GetClassInfoFromClassID.GetClassIconIndex(Id))
        Assert.Equal("C:\Windows\test.dll", GetClassInfoFromClassID.GetFilePath(Id))
        ' Only an indirect ("@...") tip is resolved; plain text gives nothing.
        Assert.Equal("", GetClassInfoFromClassID.GetClassInfoTip(Id))
        Assert.Equal("W8MPCL.TestApp", GetClassInfoFromClassID.GetClassApplicationName(Id))
        ' The reverse lookup matches the application name without regard to case, and both ids are
        ' lowered because the returned id's case may differ.
        Assert.Equal(Id.ToLower, GetClassInfoFromClassID.GetClassIDByApplicationName("w8mpcl.testapp").ToLower)
        ' An id with no key gives an empty string rather than Nothing.
        Assert.Equal("", GetClassInfoFromClassID.GetClassName("{00000000-0000-0000-0000-0000000000A2}"))
    End Sub

    <Fact>
    Public Sub The32BitViewIsTriedOnA64BitSystem()
        Registry.ClassesRoot.CreateSubKey("Wow6432Node\CLSID\" & Id).SetValue("", "Wow Folder")
        ' Only the Wow6432Node copy exists here, so GetClassName finds it only on a 64-bit OS and
        ' otherwise returns an empty string.
        Assert.Equal(If(Environment.Is64BitOperatingSystem, "Wow Folder", ""), GetClassInfoFromClassID.GetClassName(Id))
        ' The application name is read from the main view only.
        Assert.Equal("", GetClassInfoFromClassID.GetClassApplicationName(Id))
    End Sub

    <Fact>
    Public Sub ConstantsAreFoundByValueInAnyCase()
        ' Both IsConstantValue and GetConstantName match SystemClassID's values without regard to
        ' case; an unknown value gives False and an empty name.
        Assert.True(ConstantInClass.IsConstantValue(GetType(SystemClassID), SystemClassID.ActionCenter.ToLower))
        Assert.False(ConstantInClass.IsConstantValue(GetType(SystemClassID), Id))
        Assert.Equal("Computer", ConstantInClass.GetConstantName(GetType(SystemClassID), SystemClassID.Computer.ToUpper))
        Assert.Equal("", ConstantInClass.GetConstantName(GetType(SystemClassID), Id))
        ' A key under HKEY_CLASSES_ROOT\CLSID is named by a well-formed CLSID.
        For Each constant In GetType(SystemClassID).GetFields().Where(Function(f) f.IsLiteral)
            ' Each literal field must parse in the braced "B" Guid format, and the field's name is
            ' passed as the failure message.
            Assert.True(Guid.TryParseExact(CStr(constant.GetValue(Nothing)), "B", Nothing), constant.Name)
        Next
    End Sub
End Class
