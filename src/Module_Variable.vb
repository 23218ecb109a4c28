Imports App.Support
Imports Microsoft.Win32

''' <summary>
''' Shared registry locations of the trial check.
''' </summary>
Public Module Module_Variable
    ''' <summary>
    ''' Where the trial's start day and expired flag are kept: the Windows version key under the
    ''' current user's root, opened for writing and created when missing.
    ''' </summary>
    Public ReadOnly Property SoftPrivacyMainKey As RegistryKey
        Get
            Return RegistryKeys.UserRegistryRoot.CreateSubKey(RegistryKeys.WindowsVersionKeyPath)
        End Get
    End Property
End Module
