' Stand-in for the T24 service connector: no T24 service can be reached here, so SendAndReceive
' answers with what it was sent, and fails as a client with nowhere to connect when the service
' URL is empty.
Public Class clsSelveVioServiceConnector
    Private ReadOnly _serviceUrl As String
    Public Sub New(ByVal serviceUrl As String)
        _serviceUrl = serviceUrl
    End Sub
    Public Function SendAndReceive(ByVal interfaceName As String, ByVal value1 As String, ByVal value2 As String) As clsServiceResponse
        If String.IsNullOrEmpty(_serviceUrl) Then Throw New T24ConnectorException("No T24 service URL to connect to.")
        Return New clsServiceResponse With {.InterfaceName = interfaceName, .Value1 = value1, .Value2 = value2}
    End Function
End Class
''' <summary>
''' Stand-in for the T24 service's answer: the interface name and the values sent.
''' </summary>
Public Class clsServiceResponse
    Public InterfaceName As String
    Public Value1 As String
    Public Value2 As String
End Class
