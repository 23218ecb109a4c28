Public Class GetUserID
    Public Shared Function GetUserSID(ByVal UserName As String) As String
        ' Backslashes and single quotes are escaped for the WQL string literal; Nothing becomes an
        ' empty name.
        Dim SafeUserName As String = If(UserName, "").Replace("\", "\\").Replace("'", "\'")
        Dim ObjWMIService As Object = GetObject("winmgmts:\\.\root\cimv2")
        Dim Items = ObjWMIService.ExecQuery("SELECT * FROM Win32_Account " & _
                                            "Where Name = '" & SafeUserName & "'")
        ' Returns the first matching account with a non-empty SID, or an empty string when none
        ' matches.
        For Each Item In Items
            If Item.SID.ToString <> "" Then Return Item.SID.ToString
        Next
        Return ""
    End Function
End Class
