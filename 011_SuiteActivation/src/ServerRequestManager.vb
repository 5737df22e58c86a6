''' <summary>
''' Declares operations that check a server address, check availability, deactivate packs described
''' by a string, and close a running instance.
''' </summary>
Public Class ServerRequestManager

    Public Function IsServerRunning(ByVal prmsServerIPAddress As String) As Boolean

    End Function

    Public Function IsBelrivoEssentialAvailable() As Boolean

    End Function

    Public Function DeactivateRequestedPacks(ByVal prmsPackInfo As String) As String

    End Function

    Public Function CloseBelrivoInstance() As Boolean

    End Function
End Class
