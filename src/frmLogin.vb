' Login dialog that checks the typed password and records the result in
' RegistryKeys.RegistryChecked: True only after a correct password, False on exit, close, or the
' third wrong attempt, with each outcome hiding the form.
Imports App.Support

Public Class frmLogin
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = "Login"
    End Sub

    Private Sub frmLogin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RegistryKeys.RegistryChecked = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Counts failed attempts for this form instance and is never reset.
    ''' </summary>
    Dim PwdErrorCount As Integer

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles OkButton.Click

        If DeterminePassword.PwdIsRight(PasswordBox.Text) Then
            RegistryKeys.RegistryChecked = True
            Me.Hide()
        Else
            MessageBox.Show(My.Resources.msgPasswordIsWrong, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            PwdErrorCount += 1
            ' Only a count of exactly 3 forces RegistryChecked False and hides the form.
            If PwdErrorCount = 3 Then
                RegistryKeys.RegistryChecked = False
                Me.Hide()
            End If
            ' Clears the box after each failure.
            PasswordBox.Text = ""

        End If
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles ExitButton.Click
        RegistryKeys.RegistryChecked = False
        Me.Hide()
    End Sub
End Class
