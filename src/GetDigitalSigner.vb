Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Public Class GetDigitalSigner
    Public Shared Function GetSigner(ByVal FileName As String) As String
        ' Any path containing "microsoft" anywhere, in any case (a folder name, for instance),
        ' returns "" without reading a signature.
        If FileName.ToLower.Contains("microsoft") Then Return ""
        Dim signer As String = ""
        ' Exceptions from the lookup are swallowed, so failures also return "".
        Try
            signer = GetSignerName.GetCompanyName(FileName)
        Catch ex As Exception

        End Try
        Return signer
    End Function
End Class
