' Stand-in for the T24 service connector's error, thrown when the service can't be reached.
Public Class T24ConnectorException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
