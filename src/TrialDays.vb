Public Class TrialDays

    Public Shared Function GetTrialDays() As Byte
        ' Returns the fixed trial length, RegistryKeys.TrialDayCount, which is 20.
        Return App.Support.RegistryKeys.TrialDayCount
    End Function
End Class
