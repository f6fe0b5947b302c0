' Declares the AboutWindow class without adding any members of its own.
Imports System.Windows

Public Class AboutWindow

End Class
