''' <summary>
''' Decides whether the program may run, checking registration status first and then the password.
''' </summary>
Public Class RegisterPWDOK
    Shared Function RegisteredAndPasswordOK(ByVal FormName As Form) As Boolean
        Return CheckRegisteredAndPassword(FormName)
    End Function

    Private Shared Function CheckRegisteredAndPassword(ByVal FormName As Form) As Boolean
        Try

            Dim c As String = MyClsDetermineRegister.DetermineRegistered


            ' Registered passes silently and Expired fails; any other status, say "X", turns a
            ' caption "Main" into "Main [X]" and still goes on to the password check.
            If c <> MyClsDetermineRegister.EnumRegisterStatus.Registered.ToString Then
                If c <> MyClsDetermineRegister.EnumRegisterStatus.Expired.ToString Then
                    FormName.Text &= " " & "[" & c & "]"
                Else
                    Return False
                End If
            End If

            If Not DeterminePassword.DeterminePWD Then Return False
        Catch ee As Exception
            MessageBox.Show(ee.Message)
            Return False
        End Try
        Return True
    End Function

End Class
