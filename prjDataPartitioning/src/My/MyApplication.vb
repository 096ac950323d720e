' Provides the parameterless constructor for the application's My.MyApplication class.
Namespace My
    Partial Friend Class MyApplication

        Public Sub New()
        End Sub
    End Class
End Namespace
