' Control that hosts elements passed to add in BasePanel and, when loaded, sets its height to 1440
' times Viewscale.
Imports Newtonsoft.Json.Linq
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class ScheduleControl

    Public Sub add(l As Object)
        BasePanel.Children.Add(l)
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        Height = 1440 * Viewscale
    End Sub

End Class
