' Shows a form as an MDI child that fills its parent, with its control box and minimize and
' maximize buttons hidden.
Imports System.Math

Public Class ShowForm

    Public Shared Sub ShowMDIForm(ByVal ObjForm As Form, ByVal MdiParent As Form)
        With ObjForm
            .StartPosition = FormStartPosition.CenterScreen
            .MinimizeBox = False
            .MaximizeBox = False
            ' The parent must have IsMdiContainer set, or this assignment throws.
            .MdiParent = MdiParent
            .ControlBox = False
            .Dock = DockStyle.Fill
            .Show()
        End With
    End Sub

End Class
