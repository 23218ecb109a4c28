Namespace AppMetadata
    ''' <summary>
    ''' The running application's title, company and version, as its assembly declares them.
    ''' </summary>
    Friend Module AppInfo
        Public ReadOnly Property Info As ApplicationServices.AssemblyInfo
            Get
                Return My.Application.Info
            End Get
        End Property
    End Module
End Namespace
