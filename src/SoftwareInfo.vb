Imports System.Configuration

''' <summary>
''' The running product's company, name and version, from its assembly. CompanyURL, where the
''' registration check sends an expired user and asks whether a code still holds, is the
''' application setting "CompanyURL"; without one it is empty and nothing is opened.
''' </summary>
Public Class SoftwareInfo
    Public Shared CompanyURL As String = If(ConfigurationManager.AppSettings("CompanyURL"), "")

    Public Shared ReadOnly Property CompanyName As String
        Get
            Return My.Application.Info.CompanyName
        End Get
    End Property

    Public Shared ReadOnly Property ProductName As String
        Get
            Return My.Application.Info.ProductName
        End Get
    End Property

    Public Shared ReadOnly Property ProductVersion As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property
End Class
