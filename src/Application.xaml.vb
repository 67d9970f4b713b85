''' <summary>
''' Adds no members of its own to the WPF application class.
''' </summary>
Class Application

End Class
