' Supplies the shared settings, read from appSettings keys of the same names on every access.
Imports System.Configuration
Public Class clsStaticParameter
    ''' <summary>
    ''' 0 Stub, 1 Testing, 2 Production; a missing key gives 0.
    ''' </summary>
    Public Shared ReadOnly Property DeploymentMode() As Integer
        Get
            Return CInt(ConfigurationManager.AppSettings("DeploymentMode"))
        End Get
    End Property
    ''' <summary>
    ''' The folder of saved stub responses, ending in a path separator.
    ''' </summary>
    Public Shared ReadOnly Property PathReqRespFolder_Stub() As String
        Get
            Return ConfigurationManager.AppSettings("PathReqRespFolder_Stub")
        End Get
    End Property
End Class
