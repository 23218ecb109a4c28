''' <summary>
''' The library's hidden strings, looked up by index. Their encoded table is not part of this
''' repository and is not decoded here: every index gives a placeholder that names it.
''' </summary>
Public Class StringTable
    Public Shared Function GetString(ByVal Index As Integer) As String
        Return "StringTable#" & Index
    End Function
End Class
