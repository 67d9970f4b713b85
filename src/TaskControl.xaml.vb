' Shows one timetable entry and handles its edit, delete and Zoom actions. The owner sets jsonProp
' to the task object, jProp to the property that holds it inside timetableJson, and ParentWindow
' to the window that lists tasks. Edits and deletes go through these shared references and are
' then written to the timetable file.
Imports System
Imports System.Collections.Generic

Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Newtonsoft.Json.Linq
Public Class TaskControl
    Public jsonProp As JToken
    Public ParentWindow As MainWindow
    Public jProp As JProperty
    Private Sub titlelab_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles titlelab.MouseDown
    End Sub

    Private Sub TimeLab_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles TimeLab.MouseDown

    End Sub

    Private Sub UserControl_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        editlab.Visibility = Visibility.Visible
        deletelab.Visibility = Visibility.Visible
        TimeLab.Visibility = Visibility.Hidden
        baseborder.BorderThickness = New Thickness(2)
        ' Raises the hovered control above overlapping siblings so its thicker border and buttons
        ' stay visible; MouseLeave puts it back.
        Panel.SetZIndex(Me, 1)
    End Sub

    Private Sub UserControl_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        editlab.Visibility = Visibility.Hidden
        deletelab.Visibility = Visibility.Hidden
        TimeLab.Visibility = Visibility.Visible
        baseborder.BorderThickness = New Thickness(0)
        Panel.SetZIndex(Me, 0)
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        editlab.Visibility = Visibility.Hidden
        deletelab.Visibility = Visibility.Hidden
        ' The background follows the theme color that Setup loaded.
        baseborder.Background = New SolidColorBrush(Theme_Color)
    End Sub

    Private Sub editlab_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles editlab.MouseDown
        Dim ed As New editTask
        ed.titlelab.Content = "'" + jsonProp("title").ToString + "' 수정"
        ' The dialog receives the same references, so it edits the shared JSON in place.
        ed.jsonProp = jsonProp
        ed.ParentWindow = ParentWindow
        ed.jProp = jProp
        ed.ShowDialog()
    End Sub


    Private Sub deletelab_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles deletelab.MouseDown
        ' Removing jProp detaches the task from timetableJson; this has to happen before the save
        ' so the file drops it too.
        jProp.Remove()
        saveTaskJson()
        ' Reloading rebuilds the whole list, so the scroll offset is saved first and restored
        ' afterwards.
        Dim offset = ParentWindow.sv.VerticalOffset
        ParentWindow.loadtasklist()
        ParentWindow.sv.ScrollToVerticalOffset(offset)
    End Sub

    Private Sub zoomlab_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles zoomlab.MouseDown
        If jsonProp("zoomtitle") IsNot Nothing Then
            If jsonProp("zoomtitle").ToString <> "" Then
                Dim zp = ZoomReturn(jsonProp("zoomtitle").ToString)
                If zp IsNot Nothing Then
                    ' A missing code or password becomes an empty string, and each part is
                    ' URL-escaped before the zoommtg link is opened.
                    Process.Start("zoommtg://zoom.us/join?confno=" + Uri.EscapeDataString(If(zp.code, "")) + "&pwd=" + Uri.EscapeDataString(If(zp.pass, "")) + "&uname=" + Uri.EscapeDataString(uname))
                End If
            End If
        End If
    End Sub
End Class
