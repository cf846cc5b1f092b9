' Stand-in for Microsoft.WindowsMobile.Status.SystemState of the device: only the owner name,
' which here is the name of the user who runs the program on this machine.
Public Class SystemState

    Public Shared ReadOnly Property OwnerName() As String
        Get
            Return Environment.UserName
        End Get
    End Property

End Class
