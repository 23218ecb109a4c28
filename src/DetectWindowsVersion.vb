''' <summary>
''' Identifies the running Windows release and gates the program on it. GetWindowsVersion turns
''' Environment.OSVersion into a release name, and WindowsVersionOK accepts only the name "Windows
''' 8"; for anything else it shows a message, opens a web page and returns False. OSIs64bit and
''' IsWindows8Point1 are separate checks that return False whenever their lookup throws.
''' </summary>
Public Class DetectWindowsVersion

    Shared Function WindowsVersionOK() As Boolean
        Try

            Dim sWindowVersion As String = GetWindowsVersion()

            ' Only an exact match passes, so "Windows 8.1" and "Windows unknown" both fail here.
            If sWindowVersion <> "Windows 8" Then
                MessageBox.Show("The Windows verion you are using is : " & sWindowVersion & ". you can only use this software in Windows8.1")
                System.Diagnostics.Process.Start("https://downloads.example/releases")
                Return False
            Else
                Return True
            End If

        Catch ee As Exception
            ' An exception in the lookup or the message display is shown to the user and counts as
            ' a failed check.
            MessageBox.Show(ee.Message)
            Return False
        End Try

    End Function

    Private Shared Function GetWindowsVersion() As String

        Dim OS As OperatingSystem = Environment.OSVersion
        Dim PlatformType As PlatformID = OS.Platform
        ' The platform is compared by its enum name, then the version numbers pick the release;
        ' for example Win32NT with 6.1 gives "Windows 7".
        Select Case PlatformType.ToString
            Case "Win32Windows"
                Select Case OS.Version.Minor
                    Case 0
                        Return "Windows 95"
                    Case 10
                        If OS.Version.Revision.ToString = "2222" Then
                            Return "Windows 98 Second Edition"
                        Else
                            Return "Windows 98"
                        End If
                    Case 90
                        Return "Windows Me"
                End Select
            Case "Win32NT"
                Select Case OS.Version.Major
                    Case 3
                        Return "Windows NT 3.51"
                    Case 4
                        Return "Windows NT 4.0"
                    Case 5
                        Select Case OS.Version.Minor
                            Case 0
                                Return "Windows 2000"
                            Case 1
                                Return "Windows XP"
                            Case 2
                                Return "Windows Server 2003"
                        End Select
                    Case 6
                        Select Case OS.Version.Minor
                            Case 0
                                Return "Windows Vista"
                            Case 1
                                Return "Windows 7"
                            Case 2
                                ' Major 6, minor 2 maps to two names, so the product name text
                                ' from My.Computer.Info decides between them.
                                If My.Computer.Info.OSFullName.Contains("Windows 8.1") Then
                                    Return "Windows 8.1"
                                Else
                                    Return "Windows 8"
                                End If
                        End Select
                End Select
        End Select
        ' Any combination not listed above, such as 6.3 or major 10, falls through to this name.
        Return "Windows unknown"
    End Function

    Public Shared Function OSIs64bit() As Boolean
        Try
            Return Environment.Is64BitOperatingSystem
        Catch ee As Exception

        End Try

        Return False
    End Function


    Public Shared Function IsWindows8Point1() As Boolean
        Try
            ' A missing key leaves rk Nothing, and the exception that follows, like any other,
            ' makes the result False.
            Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\BIOS")
                ' True only when the stored value equals this exact string.
                If rk.GetValue("BIOSVersion") = "INTEL - 6222004" Then Return True
            End Using
        Catch ee As Exception

        End Try

        Return False


    End Function
End Class
