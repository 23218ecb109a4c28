' Stand-in for the DevComponents DotNetBar suite (a commercial WinForms control library that is
' not on NuGet). It holds only the types and members that W8MPCL and its example call, built on
' plain WinForms controls; it is not the vendor's code.

Namespace DevComponents.DotNetBar

    ''' <summary>
    ''' Colour themes a StyleManager can apply; the names are what DotNetBarColorSchemeType stores.
    ''' </summary>
    Public Enum eStyle
        Office2007Blue
        Office2007Silver
        Office2007Black
        Office2010Silver
        Office2010Blue
        Office2010Black
        Windows7Blue
        Metro
    End Enum

    ''' <summary>
    ''' Only the value the forms set: their designers write Metro as the number 8.
    ''' </summary>
    Public Enum eDotNetBarStyle
        Metro = 8
    End Enum

    Public Enum eColorSchemePart
        None
        PanelBackground
        PanelBackground2
        PanelBorder
        PanelText
    End Enum

    Public Enum eBorderType
        None
        SingleLine
    End Enum

    Public Enum eCornerType
        Square
        Rounded
    End Enum

    ''' <summary>
    ''' Keeps the theme chosen for the application's DotNetBar controls.
    ''' </summary>
    Public Class StyleManager
        Inherits System.ComponentModel.Component
        Public Property ManagerStyle As eStyle = eStyle.Office2010Silver
    End Class

    ''' <summary>
    ''' A colour given by a part of the colour scheme.
    ''' </summary>
    Public Class ItemStyleColor
        Public Property ColorSchemePart As eColorSchemePart
    End Class

    ''' <summary>
    ''' Look of a panel, a border or a background.
    ''' </summary>
    Public Class ElementStyle
        Public Property Alignment As StringAlignment = StringAlignment.Near
        Public ReadOnly Property BackColor1 As New ItemStyleColor
        Public ReadOnly Property BackColor2 As New ItemStyleColor
        Public ReadOnly Property BorderColor As New ItemStyleColor
        Public ReadOnly Property ForeColor As New ItemStyleColor
        Public Property Border As eBorderType
        Public Property GradientAngle As Integer
        Public Property [Class] As String = ""
        Public Property CornerType As eCornerType
    End Class

    Public Class BaseItem
        Public Property Name As String = ""
    End Class

    ''' <summary>
    ''' A button on a bar or panel; a non-empty FixedSize decides its size.
    ''' </summary>
    Public Class ButtonItem
        Inherits BaseItem
        Private _Size As Size
        Public Property FixedSize As Size
        Public Property ImageFixedSize As Size
        Public Property Size As Size
            Get
                Return If(FixedSize.IsEmpty, _Size, FixedSize)
            End Get
            Set(value As Size)
                _Size = value
            End Set
        End Property
    End Class

    Public Class ProgressBarItem
        Inherits BaseItem
        Public Property Maximum As Integer = 100
        Public Property Value As Integer
        Public Property Visible As Boolean = True
    End Class

    Public Class ComboBoxItem
        Inherits BaseItem
        Public Property ItemHeight As Integer = 14
        Public Property ComboWidth As Integer = 64
        Public Property DropDownWidth As Integer
    End Class

    ''' <summary>
    ''' A tool bar that holds items.
    ''' </summary>
    Public Class Bar
        Inherits Control
        Public ReadOnly Property Items As New Collection(Of BaseItem)
    End Class

    ''' <summary>
    ''' A panel of items laid out with ItemSpacing pixels between them.
    ''' </summary>
    Public Class ItemPanel
        Inherits Control
        Public ReadOnly Property Items As New Collection(Of BaseItem)
        Public Property ItemSpacing As Integer
    End Class

    Public Class Wizard
        Inherits Control
        Public Property ButtonHeight As Integer = 22
    End Class

End Namespace

Namespace DevComponents.AdvTree

    Public Class ColumnWidth
        Public Property Absolute As Integer
    End Class

    Public Class ColumnHeader
        Public Property Visible As Boolean = True
        Public ReadOnly Property Width As New ColumnWidth
    End Class

    ''' <summary>
    ''' A tree with columns.
    ''' </summary>
    Public Class AdvTree
        Inherits Control
        Public ReadOnly Property Columns As New Collection(Of ColumnHeader)
    End Class

End Namespace
