''' <summary>
''' The application class, which declares no members or handlers of its own.
''' </summary>
Class Application

End Class
