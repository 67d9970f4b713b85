''' <summary>
''' Declares TopCal, which has no code of its own here.
''' </summary>
Public Class TopCal

End Class
