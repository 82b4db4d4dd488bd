''' <summary>
''' Creating one has no side effects, because the constructor and both private methods have empty
''' bodies.
''' </summary>
Public Class clsUDF

    Sub New()

    End Sub

    Private Sub Class_Initialize()

    End Sub

    Private Sub Class_Terminate()

    End Sub

End Class
