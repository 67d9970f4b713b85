''' <summary>
''' One meeting in the side panel. jsonProp is the entry's value, and jProp is the property holding
''' it inside zoomlistJson.
''' </summary>
Public Class zoomlist
    Public link, pwd, code As String
    Public jProp As Newtonsoft.Json.Linq.JProperty
    Public ParentWindow As MainWindow
    Public jsonProp As Newtonsoft.Json.Linq.JToken

    Private Sub UserControl_MouseEnter(sender As Object, e As MouseEventArgs)
        editlab.Visibility = Visibility.Visible
        deletelab.Visibility = Visibility.Visible
        baseborder.BorderThickness = New Thickness(2)
    End Sub

    Private Sub UserControl_MouseLeave(sender As Object, e As MouseEventArgs)
        editlab.Visibility = Visibility.Hidden
        deletelab.Visibility = Visibility.Hidden
        baseborder.BorderThickness = New Thickness(0)
    End Sub

    Private Sub title_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles title.MouseDown
        Process.Start("zoommtg://zoom.us/join?confno=" + Uri.EscapeDataString(code) + "&pwd=" + Uri.EscapeDataString(pwd) + "&uname=" + Uri.EscapeDataString(uname))
    End Sub

    Private Sub editlab_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles editlab.MouseDown
        Dim ez As New editZoom
        ez.titlelab.Content = "'" + jsonProp("title").ToString + "' 수정"
        ez.jsonProp = jsonProp
        ez.ParentWindow = ParentWindow
        ez.ShowDialog()
    End Sub

    ''' <summary>
    ''' Tasks linked to this meeting lose the link when loadtasklist no longer finds it.
    ''' </summary>
    Private Sub deletelab_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles deletelab.MouseDown
        jProp.Remove()
        saveZoomJson()
        Dim offset = ParentWindow.sv.VerticalOffset
        ParentWindow.loadzoomlist()
        ParentWindow.loadtasklist()
        ParentWindow.sv.ScrollToVerticalOffset(offset)
    End Sub
End Class
