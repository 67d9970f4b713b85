' Message window closed by clicking its label. Hovered borders get a 2-unit outline, and it is
' removed again when the pointer leaves.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class mbox
    Private Sub Label_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Close()
    End Sub

    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        CType(sender, Border).BorderThickness = New Thickness(2)
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        CType(sender, Border).BorderThickness = New Thickness(0)
    End Sub
End Class
