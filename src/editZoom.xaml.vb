' Window that edits an existing zoom entry in place or builds a new one, chosen by editMode, which
' defaults to true. In edit mode jsonProp must be set before loading. Saving checks the required
' fields and duplicate titles, writes the entry into zoomlistJson and persists it. It then reloads
' ParentWindow's lists while keeping its scroll position.
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class editZoom
    Public jsonProp As JToken
    Public ParentWindow As MainWindow
    Public editMode As Boolean = True

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        If editMode Then
            titlebox.Text = jsonProp("title")
            codebox.Text = jsonProp("code")
            pwdbox.Text = jsonProp("pwd")
            If jsonProp("link") IsNot Nothing Then
                linkbox.Text = jsonProp("link")
            End If
            ' The title suffix shows the mode: " 수정" when editing, " 추가" when adding.
            Title &= " 수정"
        Else
            Title &= " 추가"
        End If
    End Sub

    Private Sub Label_MouseDown(sender As Object, e As MouseButtonEventArgs)

    End Sub

    Private Sub Label_MouseDown_1(sender As Object, e As MouseButtonEventArgs)
        Close()
    End Sub

    Private Sub linkbox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles linkbox.TextChanged
        ' Matches text that ends in "pwd=" followed only by letters and digits, such as
        ' "…/j/123?pwd=Ab1".
        Dim linkRegex As Regex = New Regex("[0-9]*?pwd=[A-Za-z0-9]*$")
        If linkRegex.Match(linkbox.Text).Success Then
            Try
                ' For "…/j/123?pwd=Ab1" this gives code "123" and pwd "Ab1", and both boxes are
                ' locked to the link. A link with "&pwd=" still matches the pattern, but the split
                ' yields one piece, so index 1 throws and the Catch unlocks the boxes.
                codebox.Text = Between(linkbox.Text, "/j/", "?pwd=").ToString.Trim
                pwdbox.Text = Split(linkbox.Text, "?pwd=", 2)(1).ToString.Trim
                codebox.IsEnabled = False
                pwdbox.IsEnabled = False
            Catch ex As Exception
                codebox.IsEnabled = True
                pwdbox.IsEnabled = True
            End Try
        Else
            codebox.IsEnabled = True
            pwdbox.IsEnabled = True
        End If
    End Sub

    Private Sub Label_MouseDown_2(sender As Object, e As MouseButtonEventArgs)
        ' The link is optional, but title, code and pwd must all be non-empty.
        If titlebox.Text = "" Or codebox.Text = "" Or pwdbox.Text = "" Then
            Msgbox("필수 양식이 비어있습니다.")
        Else
            If editMode Then 'JSON 변경
                ' An unchanged title skips the duplicate check, so an entry saved under its own
                ' name does not collide with itself.
                If titlebox.Text <> jsonProp("title").ToString And ZoomContain(titlebox.Text) Then
                    Msgbox("같은 이름의 줌이 이미 있습니다.")
                    Exit Sub
                End If
                jsonProp("title") = titlebox.Text
                jsonProp("code") = codebox.Text
                jsonProp("pwd") = pwdbox.Text
                Dim editLinkRegex As Regex = New Regex("[0-9]*?pwd=[A-Za-z0-9]*$")
                If editLinkRegex.Match(linkbox.Text).Success Then
                    jsonProp("link") = linkbox.Text
                Else
                    ' A link that no longer matches the pattern is dropped, so the entry keeps
                    ' only a matching link.
                    CType(jsonProp, JObject).Remove("link")
                End If
            Else 'JSON 추가
                If ZoomContain(titlebox.Text) Then
                    Msgbox("같은 이름의 줌이 이미 있습니다.")
                    Exit Sub
                End If
                Dim jobj As New JObject
                With jobj
                    .Add("title", titlebox.Text)
                    .Add("code", codebox.Text)
                    .Add("pwd", pwdbox.Text)
                    Dim linkRegex As Regex = New Regex("[0-9]*?pwd=[A-Za-z0-9]*$")
                    If linkRegex.Match(linkbox.Text).Success Then
                        .Add("link", linkbox.Text)
                    End If
                End With

                Dim rand As Random = New Random
                Randomize()
                ' The key is the MD5Hash of title, code, pwd and one random number, with a second
                ' random number appended, so identical entries rarely share a key.
                zoomlistJson.Add(MD5Hash(jobj("title").ToString & jobj("code").ToString & jobj("pwd").ToString & rand.Next) & rand.Next, jobj)
            End If

            saveZoomJson()

            ' The scroll offset is read before the lists reload and restored afterwards, so the
            ' parent view stays where it was.
            Dim offset = ParentWindow.sv.VerticalOffset
            ParentWindow.loadzoomlist()
            ParentWindow.loadtasklist()
            ParentWindow.sv.ScrollToVerticalOffset(offset)
            Close()
        End If
    End Sub
End Class
