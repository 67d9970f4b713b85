' Drives a dialog that either edits one existing timetable task or adds new tasks for chosen
' weekdays, working on JSON held in AppState. In edit mode the text boxes are filled from
' jsonProp, and saving writes them back into that same token. In add mode one new JObject is built
' for each checked day and added to AppState.timetableJson. Every save or delete ends the same
' way: AppState.saveTaskJson persists the data, then ParentWindow's list is reloaded with its
' scroll position kept. Callers set jsonProp, jProp, ParentWindow and editMode before showing the
' window.
Imports Newtonsoft

Public Class editTask
    ''' <summary>
    ''' Task object being edited. It is read on load and changed in place on save, so edits reach
    ''' the shared timetable without re-adding it.
    ''' </summary>
    Public jsonProp As Newtonsoft.Json.Linq.JToken
    ''' <summary>
    ''' Property that holds the edited task inside its parent object. The delete handler removes it,
    ''' so it must wrap jsonProp.
    ''' </summary>
    Public jProp As Newtonsoft.Json.Linq.JProperty
    Public ParentWindow As MainWindow
    ''' <summary>
    ''' Defaults to edit mode, so a caller opening the dialog to add tasks must set this to False
    ''' first.
    ''' </summary>
    Public editMode As Boolean = True

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' Weekday selection is hidden when editing because the day of an existing task is never
        ' changed here. The delete control is hidden when adding because there is nothing to
        ' delete yet.
        If editMode Then
            titlebox.Text = jsonProp("title")
            startbox.Text = jsonProp("starttime")
            endbox.Text = jsonProp("endtime")
            zoombox.Text = jsonProp("zoomtitle")
            dayofweekselect.Visibility = Visibility.Hidden
            Title = Title & " 수정"
        Else
            delborder.Visibility = Visibility.Hidden
            Title = Title & " 추가"
        End If
    End Sub

    ''' <summary>
    ''' Save handler. Each check shows a message and exits before any JSON is touched, so a failed
    ''' check leaves the data unchanged.
    ''' </summary>
    Private Sub Label_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If titlebox.Text = "" Then
            AppState.Msgbox("제목이 비어있습니다.")
            Exit Sub
        End If
        Try
            ' Only checks that the text parses, since Date.Parse throws on bad input and the
            ' formatted result is discarded. The raw text is stored, not a normalized value, so
            ' "9:05" is saved as "9:05".
            Date.Parse(startbox.Text).ToString("HH:mm")
        Catch ex As Exception
            AppState.Msgbox("시작 시간이 올바르지 않습니다.")
            Exit Sub
        End Try '시작시간
        Try '종료시간
            Date.Parse(endbox.Text).ToString("HH:mm")
        Catch ex As Exception
            AppState.Msgbox("끝나는 시간이 올바르지 않습니다.")
            Exit Sub
        End Try

        ' The weekday check runs only in add mode, because the day boxes are hidden while editing.
        If editMode = False And Not mon.IsChecked And Not tue.IsChecked And Not wed.IsChecked And Not thr.IsChecked And Not fri.IsChecked And Not sat.IsChecked And Not sun.IsChecked Then
            AppState.Msgbox("요일이 비어있습니다.")
            Exit Sub
        End If

        If (editMode = True) Then
            ' In VB comparing a String with Nothing treats Nothing as "", so an empty zoom box
            ' skips this check. An empty string is then still written to zoomtitle.
            If zoombox.Text <> Nothing Then
                ' Edit mode rejects an unknown zoom name. Add mode, further down, silently leaves
                ' zoomtitle out instead.
                If AppState.ZoomContain(zoombox.Text) = False Then
                    AppState.Msgbox("입력된 이름의 줌이 존재하지 않습니다.")
                    Exit Sub
                End If
            End If

            jsonProp.Item("title") = titlebox.Text
            jsonProp.Item("starttime") = startbox.Text
            jsonProp.Item("endtime") = endbox.Text
            jsonProp.Item("zoomtitle") = zoombox.Text
            AppState.saveTaskJson()
            ' The offset is read before loadtasklist rebuilds the list and is then restored, so
            ' the view does not jump after saving.
            Dim offset As Double = ParentWindow.sv.VerticalOffset
            ParentWindow.loadtasklist()
            ParentWindow.sv.ScrollToVerticalOffset(offset)
            Me.Close()
            Exit Sub
        Else
            If titlebox.Text = "" Then Exit Sub
            Dim rand As New Random()
            Randomize()
            ' Each checked day gets its own independent copy of the task. Checking Mon and Wed,
            ' for example, adds two entries that differ only in dayofweek.
            If (mon.IsChecked) Then
                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "mon"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If

                ' Key is the MD5 of title, start, end, day and a random number, with a second
                ' random number appended. For "Math", "09:00", "10:00", "mon" and a draw of 123,
                ' the hash input is "Math09:0010:00mon123". The random parts keep repeated adds of
                ' the same task from colliding, since JObject.Add throws if the key already
                ' exists.
                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)
            End If
            If (tue.IsChecked) Then
                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "tue"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If

                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)
            End If
            If (wed.IsChecked) Then
                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "wed"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If
                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)
            End If
            If (thr.IsChecked) Then
                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "thr"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If
                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)
            End If
            If (fri.IsChecked) Then

                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "fri"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If
                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)

            End If
            If (sat.IsChecked) Then

                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "sat"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If
                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)
            End If
            If (sun.IsChecked) Then

                Dim jsondatum As New Newtonsoft.Json.Linq.JObject From
              {
                  {"starttime", startbox.Text},
                  {"endtime", endbox.Text},
                  {"title", titlebox.Text},
                  {"dayofweek", "sun"}
              }
                If zoombox.Text <> Nothing Then
                    If AppState.ZoomContain(zoombox.Text) = True Then
                        jsondatum.Add("zoomtitle", zoombox.Text)
                    End If
                End If

                AppState.timetableJson.Add(AppState.MD5Hash(jsondatum("title").ToString + jsondatum("starttime").ToString + jsondatum("endtime").ToString + jsondatum("dayofweek").ToString & rand.Next) & rand.Next, jsondatum)
            End If

            ' Saved once, after all checked days have been added.
            AppState.saveTaskJson()
            Dim offset As Double = ParentWindow.sv.VerticalOffset
            ParentWindow.loadtasklist()
            ParentWindow.sv.ScrollToVerticalOffset(offset)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Closes without saving. The boxes are copied into jsonProp only by the save handler, so typed
    ''' changes are discarded.
    ''' </summary>
    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me.Close()
    End Sub

    Private Sub Label_MouseDown_1(sender As Object, e As MouseButtonEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Delete handler. It detaches the task's property from its parent object, then saves and
    ''' reloads the list, keeping the scroll offset.
    ''' </summary>
    Private Sub Label_MouseDown_2(sender As Object, e As MouseButtonEventArgs)
        jProp.Remove()
        AppState.saveTaskJson()
        Dim offset As Double = ParentWindow.sv.VerticalOffset
        ParentWindow.loadtasklist()
        ParentWindow.sv.ScrollToVerticalOffset(offset)

        Me.Close()
    End Sub
End Class
