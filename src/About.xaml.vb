' Code-behind for a window that hides itself instead of closing, and opens a web page when its
' image is clicked.
Imports System.Windows

Public Class About

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim win As Window = CType(sender, Window)
        ' Cancelling the close keeps this window instance alive, so it can be shown again later.
        e.Cancel = True
        win.Visibility = Visibility.Hidden
    End Sub

    Private Sub Image_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Process.Start("http://www.pager-vendor.example")
    End Sub
End Class
