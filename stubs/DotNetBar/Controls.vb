' Stand-in for the DevComponents DotNetBar suite: the panel, text box, image and balloon controls
' that W8MPCL's forms and helpers use, drawn with plain WinForms; not the vendor's code.

Namespace DevComponents.DotNetBar

    Public Enum eAlertAnimation
        None
        BottomToTop
    End Enum

    Public Enum eBallonStyle
        Balloon
        Office2007Alert
    End Enum

    ''' <summary>
    ''' A panel that draws its Text with Style.Alignment and, for SingleLine, a border.
    ''' </summary>
    Public Class PanelEx
        Inherits Panel
        Public Property CanvasColor As Color
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public ReadOnly Property Style As New ElementStyle

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using format As New StringFormat With {.Alignment = Style.Alignment, .LineAlignment = StringAlignment.Center}
                e.Graphics.DrawString(Text, Font, SystemBrushes.ControlText, ClientRectangle, format)
            End Using
            If Style.Border = eBorderType.SingleLine Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A pop-up message with an optional caption row; BalloonTip shows it.
    ''' </summary>
    Public Class Balloon
        Inherits Form
        Public Property AlertAnimation As eAlertAnimation
        Public Property AutoCloseTimeOut As Integer
        Public Property ShowCloseButton As Boolean = True
        Public Property CaptionText As String = ""
        Public Property Style As eBallonStyle
        Public Property CaptionFont As Font
        Public Property CaptionColor As Color = SystemColors.ControlText
        Public Property CaptionImage As Image
        Public Property BackColor2 As Color = SystemColors.Control
        Public Property BorderColor As Color = SystemColors.ControlDark
        Public Property TipLength As Integer = 10

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            ' AutoCloseTimeOut is in seconds; 0 keeps the balloon open.
            If AutoCloseTimeOut > 0 Then
                Dim closer As New Timer With {.Interval = AutoCloseTimeOut * 1000}
                AddHandler closer.Tick, Sub()
                                            closer.Dispose()
                                            Close()
                                        End Sub
                closer.Start()
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Using back As New Drawing2D.LinearGradientBrush(ClientRectangle, BackColor, BackColor2, 90.0!),
                  border As New Pen(BorderColor), text As New SolidBrush(ForeColor)
                e.Graphics.FillRectangle(back, ClientRectangle)
                e.Graphics.DrawRectangle(border, 0, 0, Width - 1, Height - 1)
                Dim top As Integer = TipLength
                If CaptionText <> "" Then
                    If CaptionImage IsNot Nothing Then e.Graphics.DrawImage(CaptionImage, 4, top)
                    Using caption As New SolidBrush(CaptionColor)
                        e.Graphics.DrawString(CaptionText, If(CaptionFont, Font), caption, 8 + If(CaptionImage Is Nothing, 0, CaptionImage.Width), top)
                    End Using
                    top += 24
                End If
                e.Graphics.DrawString(Me.Text, Font, text, New RectangleF(4, top, Width - 8, Height - top))
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Shows a Balloon with a control's text and caption when the mouse rests on the control, or
    ''' when ShowBalloon is called. BalloonDisplaying is raised with the new balloon in
    ''' BalloonControl before it appears, so a handler can restyle it.
    ''' </summary>
    Public Class BalloonTip
        Inherits System.ComponentModel.Component
        Private ReadOnly Texts As New Dictionary(Of Control, String)
        Private ReadOnly Captions As New Dictionary(Of Control, String)
        Public Event BalloonDisplaying As EventHandler
        Public Property BalloonControl As Balloon

        Public Sub SetBalloonText(control As Control, text As String)
            If Not Texts.ContainsKey(control) Then AddHandler control.MouseHover, Sub() ShowBalloon(control)
            Texts(control) = text
        End Sub

        Public Sub SetBalloonCaption(control As Control, caption As String)
            Captions(control) = caption
        End Sub

        Public Sub ShowBalloon(control As Control)
            If BalloonControl IsNot Nothing Then BalloonControl.Close()
            Dim caption As String = ""
            Captions.TryGetValue(control, caption)
            BalloonControl = New Balloon With {.Text = Texts(control), .CaptionText = caption, .TopMost = True,
                .Location = control.PointToScreen(New Point(0, control.Height))}
            RaiseEvent BalloonDisplaying(Me, EventArgs.Empty)
            BalloonControl.Show()
        End Sub
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls

    ''' <summary>
    ''' A text box whose border is described by an ElementStyle.
    ''' </summary>
    Public Class TextBoxX
        Inherits TextBox
        Public ReadOnly Property Border As New ElementStyle
    End Class

    ''' <summary>
    ''' Draws its Image, stretched to the control.
    ''' </summary>
    Public Class ReflectionImage
        Inherits Control
        Private _Image As Image
        Public ReadOnly Property BackgroundStyle As New ElementStyle

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _Image IsNot Nothing Then e.Graphics.DrawImage(_Image, ClientRectangle)
        End Sub
    End Class

End Namespace
