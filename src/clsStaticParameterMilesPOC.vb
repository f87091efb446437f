' Supplies T24 connection settings as shared properties. The user name and password live in shared
' fields that start empty and keep whatever was last set. The channel name, service URL and secure
' key are read from appSettings through GetConfigValue on every access.
Imports System.Configuration
Imports CommonLib
Public Class clsStaticParameterMilesPOC
    Private Shared _userName As String = ""
    Private Shared _password As String = ""


    
    Public Shared Property userNameT24() As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property
    Public Shared Property passwordT24() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Public Shared ReadOnly Property ChannelNameT24() As String
        Get

            Return GetConfigValue("channelName")
        End Get
    End Property
    Public Shared ReadOnly Property ServiceURLT24() As String
        Get

            Return GetConfigValue("T24ServiceURL")
        End Get
    End Property
    Public Shared ReadOnly Property SecureKey() As String
        Get
            Return GetConfigValue("SecureKey")
        End Get
    End Property
    ''' <summary>
    ''' Returns the appSettings value for the key, cut to iValueLenth characters when a length is
    ''' given, so "ABCDEFG" with 3 gives "ABC", while -1 leaves it whole. A missing key yields
    ''' Nothing from AppSettings. Errors are logged and the value read so far is returned, which is
    ''' "" if AppSettings itself failed.
    ''' </summary>
    Public Shared Function GetConfigValue(ByVal strConfigKey As String, Optional ByVal iValueLenth As Integer = -1) As String
        Dim strConfigValue As String = ""
        Try
            strConfigValue = ConfigurationManager.AppSettings(strConfigKey)
            If iValueLenth <> -1 Then
                strConfigValue = Left(strConfigValue, iValueLenth)
            Else
                strConfigValue = ConfigurationManager.AppSettings(strConfigKey)
            End If
        Catch ex As System.Exception
            clsWriteErrorLog.WriteLogFilethrd("Error in Config File : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source, "", "", "")

        End Try
        Return strConfigValue
    End Function
End Class
