''' <summary>
''' The current-time marker of the time column. loadtasklist sets the Text label and moves it.
''' </summary>
Public Class BorderedLabel

End Class
