''' <summary>
''' Declares the initializing form class, adding no members or behavior of its own.
''' </summary>
Public Class frmInitializing

End Class
