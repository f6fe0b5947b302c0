Imports System.Windows

''' <summary>
''' The window has no code; its content is defined in NotesWindow.xaml.
''' </summary>
Public Class NotesWindow

End Class
