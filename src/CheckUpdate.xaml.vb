''' <summary>
''' Compares the running version with the one served as text at the "updateurl" setting.
''' </summary>
Public Class CheckUpdate
    ''' <summary>
    ''' Shows the running version first, then fetches the remote version only when an update address
    ''' is set.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        versionlab.Text = "현재 버전 : " & My.Application.Info.Version.ToString
        Dim url As String = GetJsonValue(configureJson, "updateurl", "")
        ' A missing or empty setting stops here, so no request is made.
        If url = "" Then
            msg.Text = "업데이트 주소가 설정되지 않았습니다."
            Exit Sub
        End If
        Try
            ' Trimming keeps a trailing newline from breaking Version parsing; network errors and
            ' malformed text fall to the Catch.
            Dim latest As New Version(New System.Net.WebClient().DownloadString(url).Trim)
            ' Fields are compared numerically, so 1.10 is newer than 1.9; an equal or older
            ' version counts as current.
            If latest > My.Application.Info.Version Then
                msg.Text = "새 버전이 있습니다 : " & latest.ToString
            Else
                msg.Text = "최신 버전입니다."
            End If
        Catch ex As Exception
            msg.Text = ex.Message
        End Try
    End Sub

    Private Sub Label_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Gives a 2-unit hover border, which MouseLeave resets to 0.
    ''' </summary>
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        CType(sender, Controls.Border).BorderThickness = New Thickness(2)
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        CType(sender, Controls.Border).BorderThickness = New Thickness(0)
    End Sub
End Class
