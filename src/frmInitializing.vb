''' <summary>
''' Declares an empty public class named frmInitializing, with no fields, methods or events.
''' </summary>
Public Class frmInitializing


End Class
