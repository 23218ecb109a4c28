' Tests for and extracts GUID-shaped text with regular expressions, and both methods fail quietly:
' MatchGUID returns False and ExtractGUID returns an empty string when the regex call throws.
Imports System.Text.RegularExpressions
Public Class MatchExtractGUID
    ''' <summary>
    ''' 匹配GUID
    ''' </summary>
    ''' <param name="InputString">输入字符串</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MatchGUID(ByVal InputString As String) As Boolean
        Try
            ' No anchors and no IgnoreCase, so uppercase hex anywhere in the input matches and a
            ' lowercase GUID returns False.
            Dim Pattern As String = "[A-F0-9]{8}-([A-F0-9]{4}-){3}[A-F0-9]{12}"
            Return Regex.IsMatch(InputString, Pattern)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 提取GUID
    ''' </summary>
    ''' <param name="InputString">输入字符串</param>
    ''' <param name="Brance">带括号?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExtractGUID(ByVal InputString As String, ByVal Brance As Boolean) As String
        Dim c As String = ""
        Try
            Dim Pattern As String
            If Not Brance Then
                Pattern = "[A-F0-9]{8}-([A-F0-9]{4}-){3}[A-F0-9]{12}"
            Else
                Pattern = "{[A-F0-9]{8}-([A-F0-9]{4}-){3}[A-F0-9]{12}}"
            End If
            ' Only the first match is returned, and a failed match's ToString is an empty string.
            ' When Brance is set, the braces are literal and are part of the result.
            c = Regex.Match(InputString, Pattern, RegexOptions.IgnoreCase).ToString
        Catch ex As Exception

        End Try
        Return c
    End Function
End Class
