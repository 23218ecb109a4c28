Namespace My.Resources
    ''' <summary>
    ''' The library's strings, read from Resources.resx.
    ''' </summary>
    Friend Module Resources
        Private ReadOnly Manager As New Global.System.Resources.ResourceManager("W8MPCL.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property msgPasswordIsWrong As String
            Get
                Return Manager.GetString("msgPasswordIsWrong")
            End Get
        End Property
    End Module
End Namespace
