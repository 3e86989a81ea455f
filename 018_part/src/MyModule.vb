''' <summary>
''' Application is the running SingleInstanceApp.
''' </summary>
Friend NotInheritable Class MyModule

    Private Shared _application As SingleInstanceApp

    Friend Shared ReadOnly Property Application As SingleInstanceApp
        Get
            If _application Is Nothing Then _application = New SingleInstanceApp()
            Return _application
        End Get
    End Property

End Class
