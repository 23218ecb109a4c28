''' <summary>
''' Registry locations and value names of a class under HKEY_CLASSES_ROOT.
''' </summary>
Partial Public Class GetClassInfoFromClassID
    ' Class keys: HKEY_CLASSES_ROOT\CLSID\{clsid}, and the 32-bit view on 64-bit Windows.
    Private Const HKEY As String = "CLSID\"
    Private Const HKEY6432Node As String = "Wow6432Node\CLSID\"
    ' Values of a class key; a name or tip that starts with "@" is an indirect string.
    Private Const SystemDisplayName As String = "System.DisplayName"
    Private Const LocalizedString As String = "LocalizedString"
    Private Const IndirectString As String = "@"
    Private Const InfoTipString As String = "InfoTip"
    Private Const ApplicationNameString As String = "System.ApplicationName"
    ' The key whose sub-keys are the classes searched by application name.
    Private Const IconView As String = "CLSID"
End Class
