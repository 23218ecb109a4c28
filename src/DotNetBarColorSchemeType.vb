' Stores the DotNetBar color scheme per user under HKCU\Software\<company>\<product> as the eStyle
' name, and applies it to a StyleManager.
Imports DevComponents.DotNetBar
Public Class DotNetBarColorSchemeType
    Public Shared DefaultColorSchemeType As eStyle = eStyle.Office2010Silver
    Public Shared Property ColorSchemeType() As eStyle
        Get
            Try
                Dim vStyleOpt As String = Microsoft.Win32.Registry.CurrentUser _
             .OpenSubKey("Software\" & SoftwareInfo.CompanyName & "\" & SoftwareInfo.ProductName) _
             .GetValue("ColorScheme", "").ToString
                ' Only an exact, case-sensitive eStyle name is parsed; a missing key or value, an
                ' unknown name or any error yields DefaultColorSchemeType.
                If System.Array.IndexOf(System.Enum.GetNames(GetType(eStyle)), vStyleOpt) >= 0 Then
                    Return CType(System.Enum.Parse(GetType(eStyle), vStyleOpt), eStyle)
                End If
            Catch ex As Exception
            End Try
            Return DefaultColorSchemeType
        End Get
        Set(ByVal Value As eStyle)
            Try
                ' CreateSubKey makes the key when absent; write failures are silently ignored.
                Microsoft.Win32.Registry.CurrentUser _
            .CreateSubKey("Software\" & SoftwareInfo.CompanyName & "\" & SoftwareInfo.ProductName) _
            .SetValue("ColorScheme", Value.ToString)
            Catch ex As Exception

            End Try
        End Set
    End Property
    Public Shared Sub SetDotNetBarColorSchemeStyle(ByVal StyleManagerName As StyleManager)
        StyleManagerName.ManagerStyle = ColorSchemeType
    End Sub
End Class
