''' <summary>
''' Shown while DejDatovouSlozku copies a new version of the application from the server.
''' </summary>
Public Class aktualizace

End Class
