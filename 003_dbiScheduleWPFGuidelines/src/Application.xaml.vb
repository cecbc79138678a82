''' <summary>
''' Empty class; the startup window comes from the StartupUri set in the markup.
''' </summary>
Public Class Application

End Class
