Namespace Global.App.Support
''' <summary>
''' Images the helpers draw. The artwork is not part of this repository, so each one is a blank
''' placeholder of the right size.
''' </summary>
Friend Module ImageResources
    ''' <summary>
    ''' A new 24-pixel image on each call, since MyClsIcon.ResizeImage disposes what it is given.
    ''' </summary>
    Public ReadOnly Property BalloonTip24 As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property
End Module
End Namespace
