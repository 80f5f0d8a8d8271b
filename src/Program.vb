''' <summary>
''' Carries an executable path and lets same-assembly code raise Associated.
''' </summary>
Public Class Program
    Public Property Path As String

    Public Event Associated()

    Friend Sub RaiseAssociated()
        RaiseEvent Associated()
    End Sub
End Class
