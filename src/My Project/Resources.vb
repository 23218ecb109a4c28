Namespace My.Resources
    ''' <summary>
    ''' The library's strings, read from Resources.resx, and its images. The artwork is not part of
    ''' this repository, so each image is a blank placeholder of the right size.
    ''' </summary>
    Friend Module Resources
        Private ReadOnly Manager As New Global.System.Resources.ResourceManager("W8MPCL.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property msgPasswordIsWrong As String
            Get
                Return Manager.GetString("msgPasswordIsWrong")
            End Get
        End Property

        ''' <summary>
        ''' A new 24-pixel image on each call, since MyClsIcon.ResizeImage disposes what it is given.
        ''' </summary>
        Friend ReadOnly Property BalloonTip24 As Bitmap
            Get
                Return New Bitmap(24, 24)
            End Get
        End Property
    End Module
End Namespace
