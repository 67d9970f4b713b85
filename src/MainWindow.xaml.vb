' Shows a weekly timetable and a list of Zoom meetings, both built from JSON data held in
' AppState, and opens a Zoom meeting automatically shortly before a scheduled task begins.
' Window_Loaded calls AppState.Setup first, then fills the Zoom list before the timetable.
' loadtasklist checks each task's Zoom title through AppState.ZoomContain. Every settings handler
' follows the same order: write the value into AppState.configureJson, save the config, then
' rebuild the timetable with loadtasklist. A rebuild scrolls to the current time, so some handlers
' save the scroll offset first and restore it afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports Newtonsoft.Json.Linq

Class MainWindow
    ''' <summary>
    ''' Stays False until Window_Loaded has copied the saved settings into the checkboxes; the two
    ''' checkbox Click handlers write config only once it is True.
    ''' </summary>
    Dim saveCheck As Boolean = False
    ''' <summary>
    ''' The Zoom list is loaded before the task list, and the Zoom timer starts only after both, so
    ''' its first immediate check sees the loaded data.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        menupanel.Visibility = Visibility.Hidden
        AppState.Setup()
        loadzoomlist()
        loadtasklist()
        startCheckingZoom()
        useautostart.IsChecked = AppState.autoZoomStart
        useshadowcheck.IsChecked = AppState.UseShadowsOnTask
        namebox.Text = AppState.uname
        saveCheck = True
    End Sub



    ''' <summary>
    ''' Runs checkforZoom once right away, then every 5 seconds. That interval is short enough to
    ''' land at least once inside the one-minute launch window that checkforZoom tests for.
    ''' </summary>
    Sub startCheckingZoom()
        Dim timer As New DispatcherTimer()
        With timer
            .Interval = TimeSpan.FromSeconds(5)
            AddHandler .Tick, AddressOf checkforZoom
        End With

        checkforZoom()

        timer.Start()
    End Sub

    ''' <summary>
    ''' The timer that moves the current-time marker of the latest build; loadtasklist stops the
    ''' previous one before it starts a new one.
    ''' </summary>
    Dim markerTimer As DispatcherTimer

    ''' <summary>
    ''' Rebuilds the whole timetable from scratch: the hour-label column, seven day columns with
    ''' hour grid lines, one TaskControl per task, the day headers, and a current-time marker. It is
    ''' called again after every change, so it must clear old children and replace the marker timer.
    ''' </summary>
    Public Sub loadtasklist()

        Grd.Children.Clear()
        Topgrd.Children.Clear()

        Dim timeColumn As New ScheduleControl

        '여기 쌓인걸 밑에 gridline추가할때 끌고가자
        Dim hourOffsets As New List(Of Integer)

        For k As Integer = 0 To 23
            Dim tLab As New Label


            ' The hour is shown in 24-hour form with an AM/PM suffix added below, so k = 13 gives
            ' "13:00 PM".
            tLab.Content = Convert.ToDateTime(k & ":00").ToString("HH:mm ")

            If (k < 12) Then

                tLab.Content &= "AM"

            Else
                tLab.Content &= "PM"
            End If

            tLab.Width = 100
            ' Each label is one hour tall and sits 10 pixels above its hour's offset.
            tLab.Height = AppState.GetHeight(TimeSpan.FromHours(1))


            tLab.FontFamily = New FontFamily("나눔스퀘어_ac")


            tLab.FontSize = 16
            tLab.VerticalAlignment = Windows.VerticalAlignment.Top
            tLab.HorizontalContentAlignment = Windows.HorizontalAlignment.Center
            tLab.Margin = New Thickness(0, AppState.GetTop(TimeSpan.FromHours(k)) - 10, 0, 0)
            ' Collects each distinct hour offset once; these offsets are reused further down to
            ' draw the horizontal grid lines in every day column.
            If hourOffsets.Contains(AppState.GetTop(TimeSpan.FromHours(k))) = False Then hourOffsets.Add(AppState.GetTop(TimeSpan.FromHours(k)))
            tLab.Padding = New Thickness(0)
            timeColumn.Add(tLab)
        Next


        Grd.Children.Add(timeColumn)

        ' Scrolls so the current time sits about 90 pixels below the top of the view.
        sv.ScrollToVerticalOffset((AppState.GetTop(Now.TimeOfDay) - 90))

        '////////////add task
        Dim Grddmon As New ScheduleControl
        Dim Grddtue As New ScheduleControl
        Dim Grddwed As New ScheduleControl
        Dim Grddthr As New ScheduleControl
        Dim Grddfri As New ScheduleControl
        Dim Grddsat As New ScheduleControl
        Dim Grddsun As New ScheduleControl

        ' Ordered Sunday first so that an index equal to Now.DayOfWeek (Sunday = 0) picks the
        ' matching column when today is highlighted.
        Dim dayColumns() As ScheduleControl = {Grddsun, Grddmon, Grddtue, Grddwed, Grddthr, Grddfri, Grddsat}


        ' Draws one light-gray 100-pixel line per distinct hour offset in each of the seven day
        ' columns.
        For Each hourOffset In hourOffsets
            For Each column As ScheduleControl In dayColumns
                Dim nLine As New Line
                nLine.X1 = 0
                nLine.X2 = 100
                nLine.Y1 = hourOffset
                nLine.Y2 = hourOffset
                nLine.VerticalAlignment = VerticalAlignment.Top
                nLine.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
                column.add(nLine)
            Next
        Next

        ' Each property of timetableJson is one task. Its value object supplies starttime,
        ' endtime, title, zoomtitle and dayofweek.
        For Each i As JProperty In AppState.timetableJson.Properties
            Dim JVal As JToken = i.First

            Dim intime As DateTime = Convert.ToDateTime(JVal("starttime"))
            Dim outtime As DateTime = Convert.ToDateTime(JVal("endtime"))

            Dim tc As New TaskControl


            tc.titlelab.Text = CType(JVal("title"), String)
            tc.zoomlab.Text = CType(JVal("zoomtitle"), String)


            ' The click hint is appended before the Zoom title is validated, so a title that fails
            ' the check below loses both the title and the hint.
            If tc.zoomlab.Text.Trim <> "" Then
                tc.zoomlab.Text &= vbCrLf & "(이곳을 눌러 줌 실행)"

            End If

            If JVal("zoomtitle") IsNot Nothing Then
                ' In Visual Basic, comparing a string with Nothing treats Nothing as an empty
                ' string, so this test means "zoomtitle is not empty".
                If JVal("zoomtitle").ToString <> Nothing Then
                    ' A task linked to a Zoom name that is no longer in the list has its link
                    ' cleared in the in-memory JSON. The change is written to disk only when some
                    ' later action saves the task JSON.
                    If AppState.ZoomContain(JVal("zoomtitle").ToString) = False Then
                        JVal("zoomtitle") = Nothing
                        tc.zoomlab.Text = ""
                    End If
                End If
            End If

            If AppState.UseShadowsOnTask = False Then tc.Effect = Nothing

            ' Times use the 12-hour "hh" form without an AM/PM marker, so 13:30 shows as 01:30.
            tc.TimeLab.Content = intime.ToString("hh:mm") & "~" & outtime.ToString("hh:mm")
            ' Math.Abs keeps the height positive even when the end time is earlier than the start;
            ' a task from 10:00 to 09:00 is drawn one hour tall.
            tc.Height = Math.Abs(AppState.GetHeight(outtime.Subtract(intime)))
            tc.Width = 95
            tc.VerticalAlignment = Windows.VerticalAlignment.Top
            tc.Padding = New Thickness(0)

            ' The task's top edge comes from its start time, so it lines up with the hour labels
            ' that use the same AppState.GetTop scale.
            tc.Margin = New Thickness(0, AppState.GetTop(intime.TimeOfDay), 0, 0)
            tc.jsonProp = JVal

            tc.titlelab.Foreground = New SolidColorBrush(AppState.Theme_ForeColor)
            ' The Zoom and time labels reuse the theme text color with alpha 200 and 130, making
            ' each one fainter than the title.
            tc.zoomlab.Foreground = New SolidColorBrush(Color.FromArgb(200, AppState.Theme_ForeColor.R, AppState.Theme_ForeColor.G, AppState.Theme_ForeColor.B))
            tc.TimeLab.Foreground = New SolidColorBrush(Color.FromArgb(130, AppState.Theme_ForeColor.R, AppState.Theme_ForeColor.G, AppState.Theme_ForeColor.B))

            tc.ParentWindow = Me
            tc.jProp = i

            ' Day codes are "mon" through "sun", with "thr" for Thursday. Any other value leaves
            ' dayColumn as a fresh ScheduleControl that is never added to Grd, so that task is not
            ' displayed.
            Dim daywk As String = CType(JVal("dayofweek"), String)
            Dim dayColumn As New ScheduleControl
            If daywk = "mon" Then
                dayColumn = Grddmon
            ElseIf daywk = "tue" Then
                dayColumn = Grddtue
            ElseIf daywk = "wed" Then
                dayColumn = Grddwed
            ElseIf daywk = "thr" Then
                dayColumn = Grddthr
            ElseIf daywk = "fri" Then
                dayColumn = Grddfri
            ElseIf daywk = "sat" Then
                dayColumn = Grddsat
            ElseIf daywk = "sun" Then
                dayColumn = Grddsun
            End If

            dayColumn.add(tc)
        Next

        ' Tints today's column; this relies on the Sunday-first order of dayColumns.
        dayColumns(Now.DayOfWeek).Background = New SolidColorBrush(AppState.Now_Date_Color)

        Grd.Children.Add(Grddsun)
        Grd.Children.Add(Grddmon)
        Grd.Children.Add(Grddtue)
        Grd.Children.Add(Grddwed)
        Grd.Children.Add(Grddthr)
        Grd.Children.Add(Grddfri)
        Grd.Children.Add(Grddsat)


        ' Finds the Sunday of the current week. For example, on a Wednesday DayOfWeek is 3, so
        ' three days are subtracted.
        Dim sundayDate As DateTime = Now.Date.AddDays(-Now.DayOfWeek)


        ' dayIndex = -1 adds an empty header above the time-label column so the day headers line up
        ' with the day columns.
        For dayIndex As Integer = -1 To 6
            If dayIndex <> -1 Then
                Dim dayHeader As New TopCal


                dayHeader.DATELAB.Content = sundayDate.AddDays(dayIndex).Day
                ' AppState.dow is indexed Sunday-first here. checkforZoom compares the same array
                ' with each task's dayofweek, so its entries must match those codes.
                dayHeader.DOW.Content = AppState.dow(dayIndex).ToUpper

                ' Sunday and Saturday dates are drawn in translucent black.
                If dayIndex = 0 Or dayIndex = 6 Then
                    dayHeader.DATELAB.Foreground = New SolidColorBrush(Color.FromArgb(180, 0, 0, 0))
                End If


                ' Only the header whose date equals today gets the highlight color used for
                ' today's column.
                If sundayDate.AddDays(dayIndex) = Now.Date Then
                    dayHeader.Background = New SolidColorBrush(AppState.Now_Date_Color)

                End If

                Topgrd.Children.Add(dayHeader)
            Else
                Dim cornerHeader As New TopCal
                Topgrd.Children.Add(cornerHeader)
            End If

        Next

        ' The current-time label lives in the hour-label column. The markerTimer set up below
        ' updates its position and text.
        Dim TimeLabel As New BorderedLabel

        With TimeLabel
            .Margin = New Thickness(0, AppState.GetTop(Now.TimeOfDay) - 10, 0, 0)

            .Text.Content = Now.ToString("HH:mm ")
            If Now.Hour >= 12 Then

                .Text.Content &= "PM"

            Else
                .Text.Content &= "AM"

            End If

            .Width = 80
            .Height = Double.NaN
            .Text.FontFamily = New FontFamily("나눔스퀘어_ac")

            .Text.FontSize = 16
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .Text.HorizontalContentAlignment = HorizontalAlignment.Center
            .Text.Padding = New Thickness(0)
        End With

        timeColumn.add(TimeLabel)

        ' Keeps this build's marker lines so the timer can move them without searching the
        ' columns.
        Dim markerLines As New List(Of Line)

        For Each column As ScheduleControl In dayColumns
            Dim nLine As New Line
            nLine.X1 = 0
            nLine.X2 = 100
            nLine.Y1 = AppState.GetTop(Now.TimeOfDay)
            nLine.Y2 = AppState.GetTop(Now.TimeOfDay)
            nLine.VerticalAlignment = VerticalAlignment.Top
            nLine.Stroke = New SolidColorBrush(Color.FromArgb(255, 44, 44, 128))
            column.add(nLine)


            markerLines.Add(nLine)
        Next

        ' Stops the timer from the previous build before replacing it. Otherwise old timers would
        ' keep moving lines that have already been cleared from the grid.
        If markerTimer IsNot Nothing Then markerTimer.Stop()
        markerTimer = New DispatcherTimer

        With markerTimer
            .Interval = TimeSpan.FromSeconds(10)
            ' The handler captures this build's TimeLabel and markerLines. Every 10 seconds it
            ' recomputes the same margin, text and Y offsets used when they were first drawn.
            AddHandler .Tick, Sub()
                                  TimeLabel.Margin = New Thickness(0, AppState.GetTop(Now.TimeOfDay) - 10, 0, 0)

                                  TimeLabel.Text.Content = Now.ToString("HH:mm ")
                                  If Now.Hour >= 12 Then

                                      TimeLabel.Text.Content &= "PM"

                                  Else
                                      TimeLabel.Text.Content &= "AM"

                                  End If

                                  For Each ll As Line In markerLines
                                      ll.Y1 = AppState.GetTop(Now.TimeOfDay)
                                      ll.Y2 = AppState.GetTop(Now.TimeOfDay)
                                  Next

                              End Sub
            .Start()
        End With

    End Sub


    ''' <summary>
    ''' Rebuilds both the on-screen Zoom list and AppState.zoom_list from zoomlistJson. Each entry
    ''' is read with title, code and pwd expected to be present; link is optional and is set only
    ''' when present.
    ''' </summary>
    Public Sub loadzoomlist()
        zoompanel.Children.Clear()
        AppState.zoom_list.Clear()

        For Each i As JProperty In AppState.zoomlistJson.Properties
            Dim JVal As JToken = i.First
            Dim zc As New zoomlist
            Dim zp As New ZoomProp
            With zc
                .title.Content = JVal("title")
                ' The display shows code and password untrimmed, separated by three spaces, while
                ' the stored values below are trimmed.
                .zoomcode.Content = JVal("code").ToString & "   " & JVal("pwd").ToString
                If JVal("link") IsNot Nothing Then .link = JVal("link").ToString
                .pwd = JVal("pwd").ToString.Trim
                .code = JVal("code").ToString.Trim
                .jProp = i
                .ParentWindow = Me
                .jsonProp = JVal


                zp.code = JVal("code").ToString.Trim
                zp.pass = JVal("pwd").ToString.Trim
                zp.title = JVal("title").ToString.Trim


                If JVal("link") IsNot Nothing Then zp.link = JVal("link").ToString.Trim
            End With
            zoompanel.Children.Add(zc)

            AppState.zoom_list.Add(zp)

        Next
    End Sub


    ''' <summary>
    ''' Does nothing unless auto-start is on. Otherwise it scans today's tasks and launches the Zoom
    ''' meeting linked to any task that starts within the next minute, at most once per ZoomProp
    ''' held in startedzoomList_onTime.
    ''' </summary>
    Public Sub checkforZoom()
        If AppState.autoZoomStart = False Then
            Return
        End If

        For Each i As JProperty In AppState.timetableJson.Properties
            Dim JVal As JToken = i.First

            If CType(JVal("dayofweek"), String) = AppState.dow(Now.DayOfWeek) Then


                ' Convert.ToDateTime on a time-only string takes today's date, which is why these
                ' values can be compared with Now.
                Dim intime As DateTime = Convert.ToDateTime(JVal("starttime"))
                Dim outtime As DateTime = Convert.ToDateTime(JVal("endtime"))


                '현재 시간이 설정된 시간보다 크면

                If intime.AddMinutes(-1) < Now And intime > Now AndAlso JVal("zoomtitle") IsNot Nothing Then
                    If JVal("zoomtitle").ToString <> "" Then
                        Dim zo As ZoomProp = AppState.ZoomReturn(JVal("zoomtitle").ToString)


                        ' Recording the meeting here stops the 5-second timer from launching it
                        ' again on later ticks inside the same window.
                        If AppState.startedzoomList_onTime.Contains(zo) = False Then

                            ' Meeting number, password and display name are URI-escaped so spaces
                            ' or symbols do not break the zoommtg query string.
                            Process.Start("zoommtg://zoom.us/join?confno=" & System.Uri.EscapeDataString(zo.code) & "&pwd=" & System.Uri.EscapeDataString(zo.pass) & "&uname=" & System.Uri.EscapeDataString(AppState.uname))

                            AppState.startedzoomList_onTime.Add(zo)
                        End If

                    End If
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Lets the borderless window be dragged by any left-button press that reaches it.
    ''' </summary>
    Private Sub Window_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.LeftButton Then Me.DragMove()

    End Sub

    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me.Close()

    End Sub

    Private Sub Border_MouseDown_1(sender As Object, e As MouseButtonEventArgs)
        Me.WindowState = WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Links tasks to Zoom entries. A task whose zoomtitle is missing or empty first tries a Zoom
    ''' entry with the same name as the task title, then AppState.GetZoombyTask. Tasks that already
    ''' have a link are left alone. The explanation box is shown before any change is made.
    ''' </summary>
    Private Sub Border_MouseDown_2(sender As Object, e As MouseButtonEventArgs)
        AppState.Msgbox("시간표와 같은 이름을 가진 줌을 연결하거나, 같은 이름의 시간표와 연결된 줌과 연결하는 기능입니다. 같은 이름의 줌이 없거나 줌과 연결된 적이 없는 이름의 시간표는 연결할 수 없습니다.")


        For Each i As JProperty In AppState.timetableJson.Properties
            Dim JVal As JToken = i.First
            If JVal("zoomtitle") Is Nothing Then

                Dim zp As ZoomProp = AppState.ZoomReturn(JVal("title"))
                If zp IsNot Nothing Then
                    JVal("zoomtitle") = zp.title
                Else
                    zp = AppState.GetZoombyTask(JVal("title").ToString)
                    If zp IsNot Nothing Then
                        JVal("zoomtitle") = zp.title
                    End If
                End If
            Else

                If JVal("zoomtitle").ToString = "" Then
                    Dim zp As ZoomProp = AppState.ZoomReturn(JVal("title"))
                    If zp IsNot Nothing Then
                        JVal("zoomtitle") = zp.title
                    Else
                        zp = AppState.GetZoombyTask(JVal("title").ToString)
                        If zp IsNot Nothing Then
                            JVal("zoomtitle") = zp.title
                        End If
                    End If
                End If
            End If
        Next

        ' Saves the task JSON, rebuilds the timetable, and restores the previous scroll offset,
        ' because loadtasklist scrolls to the current time.
        AppState.saveTaskJson()
        Dim offset As Double = sv.VerticalOffset
        loadtasklist()
        sv.ScrollToVerticalOffset(offset)
    End Sub

    ''' <summary>
    ''' Opens the task editor in add mode as a modal dialog and passes this window as its
    ''' ParentWindow.
    ''' </summary>
    Private Sub Border_MouseDown_3(sender As Object, e As MouseButtonEventArgs)
        '작업 추가
        Dim et As New editTask
        et.titlelab.Content = "추가"
        et.editMode = False
        et.ParentWindow = Me
        et.ShowDialog()
    End Sub

    ''' <summary>
    ''' Hover highlight for the toolbar borders; MouseLeave restores the resting gray.
    ''' </summary>
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        CType(sender, Border).Background = New SolidColorBrush(Color.FromRgb(200, 200, 200))

    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        CType(sender, Border).Background = New SolidColorBrush(Color.FromRgb(238, 238, 238))

    End Sub


    ''' <summary>
    ''' Opens the Zoom editor in add mode, the same way the task editor is opened.
    ''' </summary>
    Private Sub Border_MouseDown_4(sender As Object, e As MouseButtonEventArgs)

        Dim ee As New editZoom
        ee.titlelab.Content = "추가"
        ee.editMode = False
        ee.ParentWindow = Me
        ee.ShowDialog()

    End Sub

    ''' <summary>
    ''' Empty input leaves the current name unchanged; otherwise the name is stored in both AppState
    ''' and the config file.
    ''' </summary>
    Private Sub Label_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim inputname As String = AppState.InputBox("새로운 이름을 입력하세요.", AppState.uname)

        If inputname <> "" Then
            AppState.uname = inputname
            namebox.Text = AppState.uname
            AppState.configureJson("uname") = AppState.uname
            AppState.saveConfigJson()
        End If

    End Sub

    ''' <summary>
    ''' Stores the checkbox state as text in the config and as a Boolean in AppState.autoZoomStart,
    ''' which checkforZoom reads on every tick.
    ''' </summary>
    Private Sub useautostart_Click(sender As Object, e As RoutedEventArgs) Handles useautostart.Click
        If saveCheck Then
            AppState.configureJson("useZoom") = useautostart.IsChecked.ToString
            AppState.autoZoomStart = useautostart.IsChecked.Value
            AppState.saveConfigJson()
        End If

    End Sub

    Private Sub Border_MouseDown_5(sender As Object, e As MouseButtonEventArgs)
        If menupanel.Visibility = Visibility.Hidden Then
            menupanel.Visibility = Visibility.Visible
        Else
            menupanel.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub Border_MouseDown_6(sender As Object, e As MouseButtonEventArgs)
        If Me.WindowState = WindowState.Maximized Then Me.WindowState = WindowState.Normal Else Me.WindowState = WindowState.Maximized
    End Sub

    Private Sub Window_SizeChanged(sender As Object, e As SizeChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Asks for a new timetable scale. The input must be numeric and at least 0.3: "0.2" is refused
    ''' with a message, while "1" is stored as the text entered and the timetable is rebuilt.
    ''' </summary>
    Private Sub Border_MouseDown_7(sender As Object, e As MouseButtonEventArgs)
        '시간길이 조절
        Dim scaleText As String = AppState.InputBox("시간표 길이 조정 (기본값 : 5, 최솟값 : 0.3)", AppState.Viewscale)

        If scaleText <> "" Then

            If IsNumeric(scaleText) Then
                ' With implicit conversion, the text is compared as a number, so "0.30" passes.
                If scaleText >= 0.3 Then
                    AppState.Viewscale = scaleText
                    AppState.configureJson("viewscale") = scaleText
                    AppState.saveConfigJson()
                    loadtasklist()
                Else
                    AppState.Msgbox(scaleText & "은 최솟값 아랫값입니다.")
                End If
            Else
                AppState.Msgbox("숫자 값이 아닙니다.")
            End If

        End If

    End Sub

    ''' <summary>
    ''' The prompt is prefilled with the current color as #AARRGGBB. ColorConverter throws on text
    ''' it cannot parse; the Catch shows that message, and because the throw comes before the config
    ''' write, the config is left unchanged.
    ''' </summary>
    Private Sub Border_MouseDown_8(sender As Object, e As MouseButtonEventArgs)

        Try
            Dim colorText As String = AppState.InputBox("시간표 색상(hex)(# 포함해서 써주세요)", String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", AppState.Theme_Color.A, AppState.Theme_Color.R, AppState.Theme_Color.G, AppState.Theme_Color.B))

            If colorText <> "" Then
                AppState.Theme_Color = System.Windows.Media.ColorConverter.ConvertFromString(colorText)
                AppState.configureJson("taskcolor") = colorText

                AppState.saveConfigJson()
                loadtasklist()



            End If
        Catch ex As Exception
            AppState.Msgbox(ex.Message)
        End Try

    End Sub

    Private Sub Border_MouseDown_9(sender As Object, e As MouseButtonEventArgs)

        Try
            Dim colorText As String = AppState.InputBox("시간표 글자 색상(hex)(# 포함해서 써주세요)", String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", AppState.Theme_ForeColor.A, AppState.Theme_ForeColor.R, AppState.Theme_ForeColor.G, AppState.Theme_ForeColor.B))

            If colorText <> "" Then
                AppState.Theme_ForeColor = System.Windows.Media.ColorConverter.ConvertFromString(colorText)
                ' The text color is forced fully opaque in memory, while the config keeps the text
                ' exactly as typed, including any alpha.
                AppState.Theme_ForeColor.A = 255
                AppState.configureJson("taskforecolor") = colorText

                AppState.saveConfigJson()
                loadtasklist()



            End If
        Catch ex As Exception
            AppState.Msgbox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the shadow setting, then rebuilds with the scroll offset preserved, because
    ''' loadtasklist removes task shadows when the setting is off.
    ''' </summary>
    Private Sub useshadowcheck_Click(sender As Object, e As RoutedEventArgs) Handles useshadowcheck.Click
        If saveCheck Then
            AppState.configureJson("useshadow") = useshadowcheck.IsChecked.ToString
            AppState.UseShadowsOnTask = useshadowcheck.IsChecked.Value
            AppState.saveConfigJson()
            Dim offset As Double = sv.VerticalOffset
            loadtasklist()
            sv.ScrollToVerticalOffset(offset)
        End If


    End Sub

    ''' <summary>
    ''' Opens the update dialog modally.
    ''' </summary>
    Private Sub Border_MouseDown_10(sender As Object, e As MouseButtonEventArgs)
        Dim cu As New CheckUpdate
        cu.ShowDialog()
    End Sub
End Class
