''' <summary>
''' Declares the application class, which has no members of its own.
''' </summary>
Class Application

End Class
