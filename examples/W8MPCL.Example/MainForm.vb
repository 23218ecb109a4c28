' Builds the example's window, a detail list with two columns above a Help button, and passes the
' style manager and list to the library's scheme and DPI helpers. The tip's display handler is
' attached before any balloon can be shown, so every balloon passes through it.
Imports DevComponents.DotNetBar

''' <summary>
''' The example's main window, styled and scaled by the library's helpers.
''' </summary>
Public Class MainForm
    Inherits Form
    Private ReadOnly Styles As New StyleManager
    Private ReadOnly Tips As New BalloonTip
    Private ReadOnly Files As New ListView With {.Dock = DockStyle.Fill, .View = View.Details}
    Private ReadOnly HintButton As New Button With {.Text = "Help", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "W8MPCL Example"
        ClientSize = New Size(400, 240)
        Files.Columns.Add("Name", 200)
        Files.Columns.Add("Size", 80)
        Controls.AddRange({Files, HintButton})

        DotNetBarColorSchemeType.SetDotNetBarColorSchemeStyle(Styles)
        DPI.SetListViewColumnWidth(Files)
        AddHandler Tips.BalloonDisplaying, AddressOf ShowHelpTip.BalloonTip_BalloonDisplaying
        Tips.SetBalloonCaption(HintButton, "Help")
        ' The text is built once here, so a later scheme or scale change is not reflected in it;
        ' setting it also makes hovering over the button show the balloon.
        Tips.SetBalloonText(HintButton, "Colour scheme: " & Styles.ManagerStyle.ToString & ", DPI scale " & DPI.GetDPIScale())
        AddHandler HintButton.Click, Sub() Tips.ShowBalloon(HintButton)
    End Sub
End Class
