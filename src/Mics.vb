Imports System.IO
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports System.Drawing.Drawing2D

''' <summary>
''' Wraps the WinINet reachability check so callers get a single Boolean answer about whether the
''' fixed site below can be reached.
''' </summary>
Public Class InternetConnectionCheck
    Private Declare Ansi Function InternetCheckConnection Lib "wininet.dll" Alias "InternetCheckConnectionA" (ByVal lpSiteName As String, ByVal dwFlags As Integer, ByVal dwReserved As Integer) As Boolean

    Public Shared Function IsInternetConnected() As Boolean ' RETURN VALUE: Returns TRUE if successful, or FALSE otherwise.
        Return InternetCheckConnection("http://www.google.com", 1, 0) ' if your website does not allow google, you can put it here too.
    End Function

End Class
     
Public Class FindSearchEngine

    ''' <summary>
    ''' Opens a web search in the default browser. For example, the query "a &amp; b" under culture
    ''' "en-US" becomes hl=en-US&amp;q=a%20%26%20b.
    ''' </summary>
    Public Shared Sub FindByGoogle(ByVal QueryString As String)
        Try
            Dim cultureName As String = Threading.Thread.CurrentThread.CurrentCulture.Name
            ' The current culture name sets the page's language, and the query is escaped so that
            ' spaces and ampersands stay part of it. Any failure to start the browser is ignored.
            System.Diagnostics.Process.Start("http://www.google.com/search?hl=" + cultureName + "&q=" + Uri.EscapeDataString(QueryString) + "&ie=utf-8&oe=utf-8")
        Catch ex As Exception
        End Try
    End Sub

End Class

Public Class StringProcess

End Class

Public Class ShowHelpTip

    ''' <summary>
    ''' Every colour property reads and writes its value under this per-user key, built from the
    ''' application's company name.
    ''' </summary>
    Private Shared RegLocation As String = "Software\" & My.Application.Info.CompanyName & "\GUI"
    ''' <summary>
    ''' These four fields are never written; each getter falls back to its field when the registry
    ''' holds no usable colour.
    ''' </summary>
    Private Shared _BalloonTipBackColor1 As Color = Color.White
    Private Shared _BalloonTipBackColor2 As Color = Color.WhiteSmoke
    Private Shared _BalloonTipForeColor As Color = Color.Black
    Private Shared _BalloonTipBorderColor As Color = Color.Black
    ''' <summary>
    ''' This value is copied into each balloon when it is displayed, so a change affects only
    ''' balloons shown afterwards.
    ''' </summary>
    Public Shared AutoCloseTimeOut As Integer = 0

    Public Shared Property BalloonTipBackColor1() As System.Drawing.Color
        Get
            Dim ReturnColor As Color = _BalloonTipBackColor1
            ' &HFFFFFFFE is the Integer -2, passed as the default. The getter treats getting it
            ' back as meaning no stored colour.
            Dim result As Integer = MyClsREG_DWORD.GetRegValue(Registry.CurrentUser, RegLocation, "SetColor1", &HFFFFFFFE)

            If Not result = &HFFFFFFFE Then
                Try
                    ReturnColor = Color.FromArgb(result)
                Catch ex As Exception

                End Try
            Else
            End If

            Return ReturnColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The colour is stored as its signed 32-bit ARGB value, which is the same form the
            ' getter passes back to Color.FromArgb.
            MyClsREG_DWORD.SetRegValue(Registry.CurrentUser, RegLocation, "SetColor1", value.ToArgb(), &HFFFFFFFE)
        End Set
    End Property

    Public Shared Property BalloonTipBackColor2() As System.Drawing.Color
        Get
            Dim ReturnColor As Color = _BalloonTipBackColor2
            Dim result As Integer = MyClsREG_DWORD.GetRegValue(Registry.CurrentUser, RegLocation, "SetColor2", &HFFFFFFFE)

            If Not result = &HFFFFFFFE Then
                Try
                    ReturnColor = Color.FromArgb(result)
                Catch ex As Exception

                End Try
            Else
            End If

            Return ReturnColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyClsREG_DWORD.SetRegValue(Registry.CurrentUser, RegLocation, "SetColor2", value.ToArgb(), &HFFFFFFFE)
        End Set
    End Property

    Public Shared Property BalloonTipForeColor() As System.Drawing.Color
        Get
            Dim ReturnColor As Color = _BalloonTipForeColor
            Dim result As Integer = MyClsREG_DWORD.GetRegValue(Registry.CurrentUser, RegLocation, "SetForeColor", &HFFFFFFFE)
            If Not result = &HFFFFFFFE Then
                Try
                    ReturnColor = Color.FromArgb(result)
                Catch ex As Exception

                End Try
            Else
            End If

            Return ReturnColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyClsREG_DWORD.SetRegValue(Registry.CurrentUser, RegLocation, "SetForeColor", value.ToArgb(), &HFFFFFFFE)
        End Set
    End Property

    Public Shared Property BalloonTipBorderColor() As System.Drawing.Color
        Get
            Dim ReturnColor As Color = _BalloonTipBorderColor
            Dim result As Integer = MyClsREG_DWORD.GetRegValue(Registry.CurrentUser, RegLocation, "SetBorderColor", &HFFFFFFFE)
            If Not result = &HFFFFFFFE Then
                Try
                    ReturnColor = Color.FromArgb(result)
                Catch ex As Exception

                End Try
            Else
            End If

            Return ReturnColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyClsREG_DWORD.SetRegValue(Registry.CurrentUser, RegLocation, "SetBorderColor", value.ToArgb(), &HFFFFFFFE)
        End Set
    End Property

    ''' <summary>
    ''' Removing the four values makes each getter return its built-in default again. If the key
    ''' does not exist, OpenSubKey returns Nothing, and the resulting exception is swallowed, so the
    ''' call does nothing.
    ''' </summary>
    Public Shared Sub RestoreBalloonTipColor()
        Try
            Dim rk As RegistryKey
            rk = Registry.CurrentUser.OpenSubKey(RegLocation, True)
            ' Passing False means that a value which is already absent raises no error, so the
            ' other deletions still run.
            rk.DeleteValue("SetColor1", False)
            rk.DeleteValue("SetColor2", False)
            rk.DeleteValue("SetForeColor", False)
            rk.DeleteValue("SetBorderColor", False)
            rk.Close()
        Catch ex As Exception

        End Try

    End Sub

    'Custom balloon 

    Public Shared Sub BalloonTip_BalloonDisplaying(ByVal sender As Object, ByVal e As EventArgs)
        ' Caps the width at which the text wraps when it is measured. At a DPI scale of 1.5, the
        ' cap is 750 pixels.
        Dim msgWidth As Integer = CInt(500.0! * DPI.GetDPIScale())

        ' Meant to be attached as a display handler. The sender must be a BalloonTip, or
        ' DirectCast throws.
        Dim b As BalloonTip = DirectCast(sender, BalloonTip)
        Dim balloonControl As Balloon = b.BalloonControl

        With balloonControl
            .AutoScaleMode = AutoScaleMode.Dpi
            .AlertAnimation = eAlertAnimation.None
            .Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
            .AutoCloseTimeOut = AutoCloseTimeOut
            .ShowCloseButton = False

            Dim g As Graphics = b.BalloonControl.CreateGraphics()
            Dim MsgOffset As Integer
            Dim msgHeight As Integer
            ' A non-empty caption switches to the alert style with a title and icon, and it
            ' reserves more vertical room (32 rather than 20) but less horizontal padding (8
            ' rather than 12).
            If Not .CaptionText = "" Then
                MsgOffset = 8
                msgHeight = 32

                'With Title
                .Style = eBallonStyle.Office2007Alert
                .CaptionFont = New Font("Segoe UI", 11.0!, FontStyle.Bold, GraphicsUnit.Point)
                .CaptionColor = System.Drawing.Color.RoyalBlue
                Dim IconSize As Integer = 16
                ' Scales the 16-pixel icon to the display. At a scale of 1.25 it becomes 20 by 20
                ' pixels.
                Dim dpiIconSize As Integer = CInt(IconSize * DPI.GetDPIScale())
                .CaptionImage = MyClsIcon.ResizeImage(My.Resources.BalloonTip24, dpiIconSize, dpiIconSize)

            Else
                MsgOffset = 12
                msgHeight = 20
            End If

            ' Each of these reads goes to the registry, so colours saved through the setters apply
            ' to the next balloon shown.
            .BackColor = BalloonTipBackColor1
            .BackColor2 = BalloonTipBackColor2
            .ForeColor = BalloonTipForeColor
            .BorderColor = BalloonTipBorderColor

            Try
                Dim LenghtBox As SizeF = g.MeasureString(.Text, .Font, msgWidth)
                ' The size is derived from the measured text. For example, text measuring 300 by
                ' 40 with a caption gives a width of 308 and a height of 40 + TipLength + 32.
                .Size = New System.Drawing.Size(CInt(LenghtBox.Width + MsgOffset), CInt(LenghtBox.Height + .TipLength + msgHeight))
            Finally
                ' The Graphics created above is released even if measuring fails.
                g.Dispose()
            End Try
        End With
    End Sub

End Class

Public Class PublicEnum
    ''' <summary>
    ''' Each member carries an explicit number. Inserting or reordering members must keep these
    ''' numbers if code converts between actions and integers.
    ''' </summary>
    Public Enum EnumActionType
        PowerOff = 0
        TurnOff = 1
        Restart = 2
        Logoff = 3
        Hibernate = 4
        StandBy = 5
        LockWorkstation = 6
        DarkScreenLockDesktop = 7

        Reminder = 8
        RunFile = 9
        OpenURL = 10

        TurnOffMonitor = 11
        CreateSystemRestorePoint = 12
        KillProcess = 13

        OpenCDDoor = 14
        CloseCDDoor = 15
        StartScreenSaver = 16
        MuteVolume = 17

        SetGeoLocation = 18

        WindowsDefenderStatusManager = 19
        StartScreenWindowSize = 20

        RunAsAdministrator = 21
    End Enum
End Class

Public Class TaskScheduler

    ''' <summary>
    ''' Returns True as soon as one scheduled task runs FilePath and, when DetectArguments is set,
    ''' has matching arguments. Finishing the loop without a match, or any failure, gives False.
    ''' </summary>
    Public Shared Function TaskExist(ByVal FilePath As String,
                              Optional ByVal DetectArguments As Boolean = False,
                            Optional ByVal Arguments As String = "") As Boolean

        ' Global. is needed because this class's own name hides the library namespace of the same
        ' name.
        Dim task As Global.TaskScheduler.Task
        Dim scheduler As New Global.TaskScheduler.ScheduledTasks

        Try
            For Each taskName As String In scheduler.GetTaskNames()
                task = scheduler.OpenTask(taskName)

                ' Paths and arguments are compared without regard to case. A task with the right
                ' path but other arguments does not stop the search. Each task is closed once read.
                Try
                    If task.ApplicationName.ToLower = FilePath.ToLower Then
                        If DetectArguments Then
                            If task.Parameters.ToLower = Arguments.ToLower Then
                                Return True
                            Else
                                ' Continue For still runs the Finally below, so the task that did
                                ' not match is closed before the next one is opened.
                                Continue For
                            End If
                        Else
                            Return True
                        End If
                    End If
                Finally
                    task.Close()
                End Try
            Next
        Catch ex As Exception
            Return False
        Finally
            ' Disposal happens on every exit path, including the early Returns inside the loop.
            scheduler.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Replaces any task with this name with one that starts FilePath when the current user logs
    ''' on. Any failure gives False.
    ''' </summary>
    Public Shared Function CreateTaskOnLog(ByVal TaskName As String, ByVal FilePath As String,
                                       Optional ByVal Arguments As String = "") As Boolean
        Try
            Dim scheduler As Global.TaskScheduler.ScheduledTasks = New Global.TaskScheduler.ScheduledTasks
            ' Deleting first lets CreateTask reuse a name that already exists, which makes
            ' repeated calls replace the task rather than fail.
            scheduler.DeleteTask(TaskName)
            Dim task As Global.TaskScheduler.Task = scheduler.CreateTask(TaskName)

            task.ApplicationName = FilePath
            ' An empty Arguments string leaves the task's parameters unset.
            If Not Arguments = "" Then
                task.Parameters = Arguments
            End If
            task.Flags = Global.TaskScheduler.TaskFlags.RunOnlyIfLoggedOn
            task.SetAccountInformation(Environment.MachineName & "\" & Environment.UserName, Nothing)
            task.Triggers.Add(New Global.TaskScheduler.OnLogonTrigger())

            ' Save the task to the root directory.
            task.Save()
            task.Close()
            ' This cleanup runs only on success. If an earlier step throws, control goes straight
            ' to the Catch.
            scheduler.Dispose()

            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the call completes without an exception, and False otherwise.
    ''' </summary>
    Public Shared Function DeleteTask(ByVal TaskName As String) As Boolean
        Try
            Dim scheduler As New Global.TaskScheduler.ScheduledTasks
            scheduler.DeleteTask(TaskName)
            scheduler.Dispose()

            Return True
        Catch
            Return False
        End Try
    End Function

End Class
Public Class MathClass
    ''' <summary>
    ''' Mod keeps the sign of Number, so -3 Mod 2 is -1 and gives False, while -4 Mod 2 is 0 and
    ''' gives True.
    ''' </summary>
    Public Shared Function IsEven(ByVal Number As Integer) As Boolean
        Try
            If Number Mod 2 = 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
    End Function
End Class
