''' <summary>
''' Arranque: abre WindowMenuCompleto (StartupUri).
''' </summary>
Class Application
End Class
