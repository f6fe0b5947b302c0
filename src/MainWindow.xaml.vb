Imports System.Windows

Public Class MainWindow
Private Sub Exit_Click(sender As Object, e As RoutedEventArgs)
        ' Ends the application even when other windows are open.
        Application.Current.Shutdown()
    End Sub

    Private Sub About_Click(sender As Object, e As RoutedEventArgs)
        ' Owner is set before ShowDialog so the dialog is tied to this window; ShowDialog blocks
        ' until that window closes.
        Dim aboutWindow As New AboutWindow() With {.Owner = Me}
        aboutWindow.ShowDialog()
    End Sub

    Private Sub Notes_Click(sender As Object, e As RoutedEventArgs)
        Dim notesWindow As New NotesWindow() With {.Owner = Me}
        notesWindow.ShowDialog()
    End Sub

    Private Sub ModernToMaya_Click(sender As Object, e As RoutedEventArgs)
        Dim modernToMayaWindow As New Modern_to_Maya_Conversion() With {.Owner = Me}
        modernToMayaWindow.ShowDialog()
    End Sub

    Private Sub MayaToWestern_Click(sender As Object, e As RoutedEventArgs)
        Dim mayaToWesternWindow As New Maya_to_WesternDate() With {.Owner = Me}
        mayaToWesternWindow.ShowDialog()
    End Sub

    Private Sub Distance_Click(sender As Object, e As RoutedEventArgs)
        Dim distanceWindow As New Distance() With {.Owner = Me}
        distanceWindow.ShowDialog()
    End Sub
End Class
