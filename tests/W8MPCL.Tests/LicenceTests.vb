' Drives the trial countdown, the registration code and the password gate against the current
' user's registry. The constructor clears the trial values and the registration key before each
' test, so every test starts as a fresh, unstarted trial. Dialogs that the checks open are
' answered or closed through AnswerModals, so the calls return.
Imports App.Support
Imports W8MPCL

''' <summary>
''' The trial, registration and password gate, on the current user's registry.
''' </summary>
Public Class LicenceTests
    Private Const TrialKeyPath As String = RegistryKeys.WindowsVersionKeyPath
    Private Shared ReadOnly RegistrationKeyPath As String = "Software\" & SoftwareInfo.CompanyName & "\W8MPCL"

    ''' <summary>
    ''' xUnit runs this before every test, so values written by one test never reach the next.
    ''' </summary>
    Public Sub New()
        Using trial = Registry.CurrentUser.CreateSubKey(TrialKeyPath)
            For Each name As String In {"StartDay", "Isexpired", RegistryKeys.PasswordValueName}
                trial.DeleteValue(name, False)
            Next
        End Using
        Registry.CurrentUser.DeleteSubKeyTree(RegistrationKeyPath, False)
    End Sub

    ''' <summary>
    ''' The start day as the trial check stores it: each character moved up by 5.
    ''' </summary>
    Private Shared Sub SetStartDay(ByVal day As Date)
        ' Each character is shifted up by 5: "0" becomes "5" and "-" becomes "2".
        Dim stored As String = New String(day.ToString("yyyy-MM-dd").Select(Function(c) ChrW(AscW(c) + 5)).ToArray())
        Registry.CurrentUser.CreateSubKey(TrialKeyPath).SetValue("StartDay", stored)
    End Sub

    Private Shared Function DetermineClosingMessages() As String
        Dim status As String = Nothing
        ' Closing each form handed over lets the expiry path finish and return its status.
        AnswerModals(Sub(f) f.Close(), Sub() status = MyClsDetermineRegister.DetermineRegistered())
        Return status
    End Function

    <Fact>
    Public Sub AFreshTrialGivesTheDaysLeftAndStartsCounting()
        ' With no start day stored, the full 20 days remain; a start five days back leaves 15.
        Assert.Equal("20", MyClsDetermineRegister.DetermineRegistered())
        SetStartDay(Today.AddDays(-5))
        Assert.Equal("15", MyClsDetermineRegister.DetermineRegistered())
    End Sub

    <Fact>
    Public Sub AnOldStartDayOrATurnedBackClockExpiresTheTrialForGood()
        SetStartDay(Today.AddDays(-20))
        Assert.Equal("Expired", DetermineClosingMessages())
        ' Even a start day of today stays expired, because the earlier check stored Isexpired; it
        ' is removed below.
        SetStartDay(Today)
        Assert.Equal("Expired", DetermineClosingMessages())

        Registry.CurrentUser.CreateSubKey(TrialKeyPath).DeleteValue("Isexpired")
        ' A start day three days ahead reads as a clock turned back and expires the trial.
        SetStartDay(Today.AddDays(3))
        Assert.Equal("Expired", DetermineClosingMessages())
    End Sub

    <Fact>
    Public Sub ACodeThatDoesNotVerifyLeavesTheUserUnregistered()
        ' Writing the code and name succeeds even though the code does not verify.
        Assert.True(MyClsDetermineRegister.WriteRegisterCode("ABCDE-FGHIJ-KLMNO-PQRST", "Alice"))
        Assert.Equal("20", MyClsDetermineRegister.DetermineRegistered())
        Assert.Equal("Alice", MyClsDetermineRegister.GetRegName())
        ' Unregistered, there is nothing to ask the server about.
        Assert.True(MyClsDetermineRegister.VerifyCodeFromSever())
    End Sub

    <Fact>
    Public Sub TheGateOpensATrialFormAndShowsTheDaysLeft()
        Dim main As New Form With {.Text = "Main"}
        Assert.True(RegisterPWDOK.RegisteredAndPasswordOK(main))
        ' The gate adds the days left in brackets to the main form's title.
        Assert.Equal("Main [20]", main.Text)

        SetStartDay(Today.AddDays(-30))
        AnswerModals(Sub(f) f.Close(), Sub() Assert.False(RegisterPWDOK.RegisteredAndPasswordOK(New Form)))
    End Sub

    Private Shared Function GateWithPassword(ByVal answer As Action(Of frmLogin)) As Boolean
        ' The password is stored as a plain value for the login dialog to compare against.
        Registry.CurrentUser.CreateSubKey(TrialKeyPath).SetValue(RegistryKeys.PasswordValueName, "secret")
        Dim result As Boolean
        AnswerModals(Sub(f)
                         ' Only the login dialog gets the test's answer; any other form, such as
                         ' the trial form, is closed.
                         If TypeOf f Is frmLogin Then answer(DirectCast(f, frmLogin)) Else f.Close()
                     End Sub,
                     Sub() result = RegisterPWDOK.RegisteredAndPasswordOK(New Form))
        Return result
    End Function

    <Fact>
    Public Sub AStoredPasswordMustBeGivenInTheLoginDialog()
        Assert.True(GateWithPassword(Sub(login)
                                         login.PasswordBox.Text = "secret"
                                         login.OkButton.PerformClick()
                                     End Sub))
        Assert.False(GateWithPassword(Sub(login) login.ExitButton.PerformClick()))
    End Sub

    <Fact>
    Public Sub ThreeWrongPasswordsRefuse()
        Dim tries As Integer = 0
        Assert.False(GateWithPassword(Sub(login)
                                          tries += 1
                                          login.PasswordBox.Text = "wrong"
                                          login.OkButton.PerformClick()
                                      End Sub))
        ' The dialog asks three times before the gate refuses.
        Assert.Equal(3, tries)
    End Sub
End Class
