' Holds the program's shared state and JSON storage. Setup must run first: it creates or reads
' three JSON files under the roaming app-data folder and fills the public settings fields from the
' configuration object. The three JObjects are the working copies in memory. Callers edit them and
' then call the matching save routine, which rewrites the whole file. Zoom entries live in
' zoom_list and are looked up by title, and timetable entries point to them through a zoomtitle
' field.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Module AppState
    ''' <summary>
    ''' Working copies of the three files; they stay null until Setup runs.
    ''' </summary>
    Public timetableJson, zoomlistJson, configureJson As JObject
    Public uname As String
    Public Viewscale As Double
    Public Theme_Color As Color
    Public Theme_ForeColor As Color
    Public autoZoomStart As Boolean
    Public UseShadowsOnTask As Boolean
    Public zoom_list As New List(Of ZoomProp)
    ''' <summary>
    ''' Eight entries with Sunday at both ends, so every index from 0 through 7 maps to a day.
    ''' </summary>
    Public dow() As String = {"sun", "mon", "tue", "wed", "thr", "fri", "sat", "sun"}
    Public startedzoomList_onTime As New List(Of ZoomProp)
    ''' <summary>
    ''' Both folders are built from the APPDATA environment variable; Setup creates only root, not
    ''' core.
    ''' </summary>
    Public core As String = Environ("appdata") + "\Schedule\core"
    Public root As String = Environ("appdata") + "\Schedule\Json"
    Public timetablejsonPath As String = root + "\ScheduleJson.json"
    Public zoomlistjsonPath As String = root + "\ZoomJson.json"
    Public configurejsonPath As String = root + "\ConfigureJson.json"
    Public jsonlist() As String = {timetablejsonPath, zoomlistjsonPath, configurejsonPath}
    Public Now_Date_Color As Color = Color.FromArgb(55, 172, 188, 255)
    Sub Setup()
        ' A missing root folder means first run: the user is asked for a name, defaults are
        ' written, and then every value is read back from disk just as in the normal branch.
        If My.Computer.FileSystem.DirectoryExists(root) = False Then
            configureJson = New JObject
            Dim text As String
            Do
                text = InputBox("줌 입장시 사용할 이름을 입력해 주세요.")
                ' Keeps asking until a non-empty name is entered; there is no way out of the loop
                ' without one.
                If text = "" Then
                    Msgbox("사용할 이름을 입력해 주세요.")
                Else
                    configureJson.Add("uname", text)
                    Exit Do
                End If
            Loop
            ' Settings are stored as strings such as "5" and "True", and the typed fields below
            ' get them converted when they are assigned.
            configureJson.Add("useZoom", "True")
            configureJson.Add("viewscale", "5")
            configureJson.Add("taskcolor", "#B5B8B5FF")
            configureJson.Add("taskforecolor", "#FFFFFFFF")
            configureJson.Add("useshadow", "True")
            'first processing.
            My.Computer.FileSystem.CreateDirectory(root)
            My.Computer.FileSystem.WriteAllText(timetablejsonPath, "{" + vbCrLf + "}", False)
            My.Computer.FileSystem.WriteAllText(zoomlistjsonPath, "{" + vbCrLf + "}", False)
            My.Computer.FileSystem.WriteAllText(configurejsonPath, configureJson.ToString, False)
            timetableJson = JObject.Parse(My.Computer.FileSystem.ReadAllText(timetablejsonPath, System.Text.Encoding.UTF8))
            zoomlistJson = JObject.Parse(My.Computer.FileSystem.ReadAllText(zoomlistjsonPath, System.Text.Encoding.UTF8))
            configureJson = JObject.Parse(My.Computer.FileSystem.ReadAllText(configurejsonPath, System.Text.Encoding.UTF8))
            uname = GetJsonValue(configureJson, "uname", "<!>설정 손상")
            Theme_Color = ColorConverter.ConvertFromString(GetJsonValue(configureJson, "taskcolor", "#B5B8B5FF"))
            Theme_ForeColor = ColorConverter.ConvertFromString(GetJsonValue(configureJson, "taskforecolor", "#FFFFFFFF"))
            Viewscale = GetJsonValue(configureJson, "viewscale", 5)
            autoZoomStart = GetJsonValue(configureJson, "useZoom", True)
            UseShadowsOnTask = GetJsonValue(configureJson, "useshadow", True)
        Else
            ' checkJson recreates any missing file as an empty object so the parses below succeed;
            ' if the config file was missing, every setting falls back to the defaults given to
            ' GetJsonValue.
            If checkJson() = False Then
                Msgbox("구성요소가 손상되었습니다.")
            End If
            timetableJson = JObject.Parse(My.Computer.FileSystem.ReadAllText(timetablejsonPath, System.Text.Encoding.UTF8))
            zoomlistJson = JObject.Parse(My.Computer.FileSystem.ReadAllText(zoomlistjsonPath, System.Text.Encoding.UTF8))
            configureJson = JObject.Parse(My.Computer.FileSystem.ReadAllText(configurejsonPath, System.Text.Encoding.UTF8))
            uname = GetJsonValue(configureJson, "uname", "<!>설정 손상")
            Theme_Color = ColorConverter.ConvertFromString(GetJsonValue(configureJson, "taskcolor", "#B5B8B5FF"))
            Theme_ForeColor = ColorConverter.ConvertFromString(GetJsonValue(configureJson, "taskforecolor", "#FFFFFFFF"))
            Viewscale = GetJsonValue(configureJson, "viewscale", 5)
            autoZoomStart = GetJsonValue(configureJson, "useZoom", True)
            UseShadowsOnTask = GetJsonValue(configureJson, "useshadow", True)
        End If
    End Sub
    ''' <summary>
    ''' Returns False when at least one file had to be recreated, and True when all were present.
    ''' </summary>
    Function checkJson()
        Dim missingCount As Integer = 0
        For Each js As String In jsonlist
            If My.Computer.FileSystem.FileExists(js) = False Then
                My.Computer.FileSystem.WriteAllText(js, "{" + vbCrLf + "}", False)
                missingCount += 1
            End If
        Next
        If missingCount > 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns the raw JToken when the key exists and def otherwise; the caller's assignment does
    ''' the conversion, so a stored "5" becomes a Viewscale of 5.
    ''' </summary>
    Function GetJsonValue(jo As JObject, propname As String, Optional def As Object = Nothing)
        If jo.ContainsKey(propname) Then
            Return jo.Item(propname)
        Else
            Return def
        End If
    End Function
    Sub Msgbox(message As String)
        Dim msgb As New mbox
        msgb.msg.Text = message
        msgb.ShowDialog()
    End Sub
    Function InputBox(title As String, Optional inptext As String = "") As String
        Dim inpb As New InpBox
        inpb.titlelab.Text = title
        inpb.inpboxtext.Text = inptext
        inpb.ShowDialog()
        Return inpb.inpboxtext.Text
    End Function
    ''' <summary>
    ''' Produces 32 lowercase hex digits, two per byte of the digest, from the string's bytes in the
    ''' system default encoding.
    ''' </summary>
    Public Function MD5Hash(str As String) As String
        Dim md5 As System.Security.Cryptography.MD5
        md5 = System.Security.Cryptography.MD5.Create()

        Dim byteHash() As Byte
        byteHash = md5.ComputeHash(System.Text.Encoding.Default.GetBytes(str))

        Dim hash As New System.Text.StringBuilder()

        For i As Integer = 0 To byteHash.Length - 1
            hash.AppendFormat("{0:x2}", byteHash(i))
        Next
        Return hash.ToString()
    End Function

    ''' <summary>
    ''' ZoomContain and ZoomReturn scan the whole list for an exact title match; if titles repeat,
    ''' the first entry wins.
    ''' </summary>
    Function ZoomContain(title As String) As Boolean
        For Each zp As ZoomProp In zoom_list
            If zp.title = title Then Return True
        Next
        Return False
    End Function
    Function ZoomReturn(title As String) As ZoomProp
        For Each zp As ZoomProp In zoom_list
            If zp.title = title Then Return zp
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Each timetable property holds a task object; the first task whose title matches decides the
    ''' result. An empty zoomtitle counts as none, because in VB a string compared with Nothing
    ''' equals the empty string.
    ''' </summary>
    Function GetZoombyTask(title As String) As ZoomProp
        For Each tx In timetableJson.Properties
            Dim jx = tx.First
            If jx("title").ToString = title Then
                If jx("zoomtitle") IsNot Nothing Then
                    If jx("zoomtitle").ToString <> Nothing Then
                        Return ZoomReturn(jx("zoomtitle").ToString)
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the text between the first str1 and the next str2, so Between("a[b]c", "[", "]")
    ''' gives "b"; if str1 is absent, the index fails and Nothing is returned.
    ''' </summary>
    Function Between(ByVal str As String, ByVal str1 As String, ByVal str2 As String) As String
        Try
            Return Split(Split(str, str1)(1), str2)(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Assigning TotalMinutes to an Integer rounds it first, so 9:00 gives 540 minutes and, at
    ''' Viewscale 5, a top of 2700.
    ''' </summary>
    Function GetTop(t As TimeSpan) As Integer
        Dim ts As Integer
        ts = t.TotalMinutes
        Return Math.Round(ts * Viewscale)
    End Function
    ''' <summary>
    ''' Uses the same scale as GetTop, applied to a duration: 90 minutes at scale 5 gives 450.
    ''' </summary>
    Function GetHeight(t As TimeSpan) As Integer
        Dim ts As Integer
        ts = t.TotalMinutes
        Return Math.Round(ts * Viewscale)
    End Function
    ''' <summary>
    ''' Each save overwrites the whole file with the current in-memory object.
    ''' </summary>
    Sub saveTaskJson()
        My.Computer.FileSystem.WriteAllText(timetablejsonPath, timetableJson.ToString, False)
    End Sub
    Sub saveZoomJson()
        My.Computer.FileSystem.WriteAllText(zoomlistjsonPath, zoomlistJson.ToString, False)
    End Sub
    Sub saveConfigJson()
        My.Computer.FileSystem.WriteAllText(configurejsonPath, configureJson.ToString, False)
    End Sub
End Module
''' <summary>
''' Held in zoom_list and matched by title.
''' </summary>
Public Class ZoomProp
    Public title, code, pass, link As String
End Class
