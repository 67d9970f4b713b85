' Dialog that closes from either of two labels: one empties inpboxtext first, the other keeps its
' text. Hovered borders get a 2-unit outline that goes away on leave.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class InpBox
    Private Sub Label_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' Clears the box before closing, so no text is left in it, unlike Label_MouseDown_1.
        inpboxtext.Text = ""
        Close()
    End Sub

    Private Sub Label_MouseDown_1(sender As Object, e As MouseButtonEventArgs)
        Close()
    End Sub

    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        CType(sender, Border).BorderThickness = New Thickness(2)
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        CType(sender, Border).BorderThickness = New Thickness(0)
    End Sub
End Class
