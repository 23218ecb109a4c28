' Declares a public class with no members; the Microsoft.Win32 import goes unused here.
Imports Microsoft.Win32

Public Class MultiLanguage

End Class
