''' <summary>
''' The My namespace under another name: Forms and AppWindows are My.Forms, Application is the
''' running SingleInstanceApp.
''' </summary>
Friend NotInheritable Class MyModule

    Private Shared _application As SingleInstanceApp

    Friend Shared ReadOnly Property Forms As My.MyProject.MyForms
        Get
            Return My.MyProject.Forms
        End Get
    End Property

    Friend Shared ReadOnly Property AppWindows As My.MyProject.MyForms
        Get
            Return My.MyProject.Forms
        End Get
    End Property

    Friend Shared ReadOnly Property Application As SingleInstanceApp
        Get
            If _application Is Nothing Then _application = New SingleInstanceApp()
            Return _application
        End Get
    End Property

End Class
