Imports System.Security.Cryptography.X509Certificates

Public Class GetSignerName
    ''' <summary>
    ''' The company (O=) of the certificate that signed the file, or its common name when the
    ''' subject names no organisation. An unsigned file throws.
    ''' </summary>
    Public Shared Function GetCompanyName(ByVal FileName As String) As String
        Dim cert As New X509Certificate2(X509Certificate.CreateFromSignedFile(FileName))
        For Each part As String In cert.SubjectName.Decode(X500DistinguishedNameFlags.UseNewLines).Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            If part.StartsWith("O=") Then Return part.Substring(2).Trim(""""c)
        Next
        Return cert.GetNameInfo(X509NameType.SimpleName, False)
    End Function
End Class
