Imports System.Text.RegularExpressions

Public Class MatchExtractGUID

    ''' <summary>
    ''' Anchored only at the start, so "01234567-89ab-cdef-0123-456789abcdef\x" returns True; each
    ''' brace is optional on its own side.
    ''' </summary>
    Public Shared Function MatchGUID(ByVal InputString As String) As Boolean

        Try

            Dim RegGuid As String = "^(\{{0,1}([0-9a-fA-F]){8}-([0-9a-fA-F]){4}-([0-9a-fA-F]){4}-([0-9a-fA-F]){4}-([0-9a-fA-F]){12}\}{0,1})"

            Return Regex.IsMatch(InputString, RegGuid)

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Anchored at the end and ignoring case; with Brance the tail must be
    ''' GUID\shellex\ContextMenuHandlers\GUID, and the whole tail is returned. A failed match gives
    ''' empty text.
    ''' </summary>
    Public Shared Function ExtractGUID(ByVal InputString As String, ByVal Brance As Boolean) As String

        Dim output As String = ""

        Try

            Dim Regeditexp As String

            If Brance = False Then
                Regeditexp = "([{]{0,2}[A-F0-9]{8}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{12}[}]{0,2})$"
            Else
                Regeditexp = "([{]{0,2}[A-F0-9]{8}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{12}[}]{0,2}\\shellex\\ContextMenuHandlers\\[{]{0,2}[A-F0-9]{8}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{12}[}]{0,2})$"
            End If

            output = Regex.Match(InputString, Regeditexp, RegexOptions.IgnoreCase).ToString

        Catch ex As Exception

        End Try

        Return output

    End Function

End Class
