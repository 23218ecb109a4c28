Partial Class frmLogin
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.ContentPanel = New DevComponents.DotNetBar.PanelEx()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.LogoImage = New DevComponents.DotNetBar.Controls.ReflectionImage()
        Me.PasswordBox = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me.TitleLabel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TitleLabel.Image = CType(resources.GetObject("lblProduct.Image"), System.Drawing.Image)
        Me.TitleLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TitleLabel.Location = New System.Drawing.Point(0, 0)
        Me.TitleLabel.Name = "lblProduct"
        Me.TitleLabel.Size = New System.Drawing.Size(216, 39)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.Text = "Login"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ContentPanel
        '
        Me.ContentPanel.CanvasColor = System.Drawing.SystemColors.Control
        Me.ContentPanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        Me.ContentPanel.Controls.Add(Me.ExitButton)
        Me.ContentPanel.Controls.Add(Me.OkButton)
        Me.ContentPanel.Controls.Add(Me.LogoImage)
        Me.ContentPanel.Controls.Add(Me.PasswordBox)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "PanelEx2"
        Me.ContentPanel.Size = New System.Drawing.Size(307, 182)
        Me.ContentPanel.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.ContentPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.ContentPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.ContentPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.ContentPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ContentPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.ContentPanel.Style.GradientAngle = 90
        Me.ContentPanel.TabIndex = 15
        '
        'ExitButton
        '
        Me.ExitButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ExitButton.Location = New System.Drawing.Point(133, 145)
        Me.ExitButton.Name = "btnExit"
        Me.ExitButton.Size = New System.Drawing.Size(81, 29)
        Me.ExitButton.TabIndex = 13
        Me.ExitButton.Text = "Exit"
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButton.Location = New System.Drawing.Point(217, 145)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(81, 29)
        Me.OkButton.TabIndex = 12
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'LogoImage
        '
        '
        '
        '
        Me.LogoImage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LogoImage.Image = CType(resources.GetObject("ReflectionImage1.Image"), System.Drawing.Image)
        Me.LogoImage.Location = New System.Drawing.Point(14, 11)
        Me.LogoImage.Name = "ReflectionImage1"
        Me.LogoImage.Size = New System.Drawing.Size(46, 119)
        Me.LogoImage.TabIndex = 11
        '
        'PasswordBox
        '
        '
        '
        '
        Me.PasswordBox.Border.Class = "TextBoxBorder"
        Me.PasswordBox.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PasswordBox.Location = New System.Drawing.Point(75, 43)
        Me.PasswordBox.Name = "txtXPassword"
        Me.PasswordBox.Size = New System.Drawing.Size(206, 24)
        Me.PasswordBox.TabIndex = 10
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'frmLogin
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CancelButton = Me.ExitButton
        Me.ClientSize = New System.Drawing.Size(307, 182)
        Me.Controls.Add(Me.ContentPanel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ContentPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents ContentPanel As DevComponents.DotNetBar.PanelEx
    Friend WithEvents PasswordBox As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LogoImage As DevComponents.DotNetBar.Controls.ReflectionImage
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button

End Class
