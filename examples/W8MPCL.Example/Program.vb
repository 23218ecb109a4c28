''' <summary>
''' A host program of W8MPCL: the splash while it starts, then its main window behind the
''' library's trial, registration and password gate.
''' </summary>
Module Program
    <STAThread()>
    Sub Main()
        Application.EnableVisualStyles()
        Dim splash As New frmInitializing
        splash.Show()
        Application.DoEvents()
        Dim main As New MainForm
        splash.Close()
        ' The gate appends the trial days left to the caption, or refuses.
        If RegisterPWDOK.RegisteredAndPasswordOK(main) Then Application.Run(main)
    End Sub
End Module
