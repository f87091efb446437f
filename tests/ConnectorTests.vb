' Tests of each job of clsConnectorMilesPOC, through the real CommonLib, a SQLite file made from
' schema.sql and the T24 connector stand-in. The settings are written to the running program's
' configuration file, which ConfigurationManager reads, so the tests of this one class run in turn.
Public Class ConnectorTests
    Private Const ConnectionString As String = "Data Source=tests.db"

    Public Sub New()
        ' Pooled connections can keep tests.db open, so the pools are cleared before the file is
        ' deleted; File.Delete does nothing when the file is missing. Each test therefore starts
        ' from a database newly built from schema.sql.
        SqliteConnection.ClearAllPools()
        File.Delete("tests.db")
        Execute(File.ReadAllText("schema.sql"))
        Directory.CreateDirectory("d:/Miles")
        ' The baseline is production mode (2) with a non-empty service URL, so SendAndReceive
        ' answers rather than throws; channelName has seven characters so the settings test can
        ' check truncation.
        SetSettings("DeploymentMode", "2", "PathReqRespFolder_Stub", "stub/", "T24ServiceURL", "http://localhost/T24",
                    "channelName", "ABCDEFG", "ConnectionString", ConnectionString)
    End Sub

    ''' <summary>
    ''' The third case checks that the entity &amp;amp; in the request reaches the service as a
    ''' plain "&amp;".
    ''' </summary>
    <Theory>
    <InlineData("AccountBalance", "<AccountNo>1001</AccountNo>", "1001", "")>
    <InlineData("CheckNameIndividual", "<FirstName>Ann</FirstName><LastName>Lee</LastName>", "Ann", "Lee")>
    <InlineData("CheckNameCorporate", "<FirstName>Smith &amp; Sons</FirstName>", "Smith & Sons", "")>
    Public Sub Production_sends_the_request_fields_and_saves_the_answer(interfaceName As String, data As String, value1 As String, value2 As String)
        Dim response As XmlDocument = Send(interfaceName, data, 1)

        Assert.Equal(interfaceName, response.SelectSingleNode("clsServiceResponse/InterfaceName").InnerText)
        Assert.Equal(value1, response.SelectSingleNode("clsServiceResponse/Value1").InnerText)
        Assert.Equal(value2, response.SelectSingleNode("clsServiceResponse/Value2").InnerText)
        ' The answer is saved under XmlType 3.
        Dim saved As String = Execute("SELECT XmlText FROM RequestResponseXML WHERE RequestID = 1 AND XmlType = 3")
        ' The saved text is the serialized answer, opening with a UTF-8 XML declaration.
        Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", saved)
        Assert.Contains(response.SelectSingleNode("clsServiceResponse/Value1").OuterXml, saved)
    End Sub

    <Fact>
    Public Sub Stub_mode_returns_and_saves_the_file_named_for_the_request()
        ' Only the mode changes; the other settings keep the constructor's values.
        SetSettings("DeploymentMode", "0")
        ' Request 7's banking file name, resp7.xml, is joined to the stub folder "stub/" to find
        ' the answer file.
        Execute("INSERT INTO BankingResponseFile VALUES (7, 'resp7.xml')")
        Directory.CreateDirectory("stub")
        File.WriteAllText("stub/resp7.xml", "<Answer>saved</Answer>")

        ' In stub mode the file's content is returned unchanged and saved as type 3.
        Assert.Equal("<Answer>saved</Answer>", Send("AccountBalance", "", 7).OuterXml)
        Assert.Equal("<Answer>saved</Answer>", Execute("SELECT XmlText FROM RequestResponseXML WHERE RequestID = 7 AND XmlType = 3"))
    End Sub

    <Fact>
    Public Sub Failures_are_logged_and_rethrown()
        ' An unknown interface name gives an XmlException, and AccountBalance without AccountNo
        ' gives a NullReferenceException.
        AssertLoggedAndRethrown(Of XmlException)("NoSuchInterface", "<AccountNo>1001</AccountNo>")
        AssertLoggedAndRethrown(Of NullReferenceException)("AccountBalance", "<FirstName>Ann</FirstName>")
        ' An empty service URL makes SendAndReceive throw T24ConnectorException.
        SetSettings("T24ServiceURL", "")
        AssertLoggedAndRethrown(Of T24ConnectorException)("AccountBalance", "<AccountNo>1001</AccountNo>")
    End Sub

    <Fact>
    Public Sub Settings_are_read_under_their_own_keys()
        SetSettings("SecureKey", "KEY1")
        Assert.Equal("KEY1", clsStaticParameterMilesPOC.SecureKey)
        ' A length of 3 keeps "ABC" from "ABCDEFG"; -1 returns the whole value.
        Assert.Equal("ABC", clsStaticParameterMilesPOC.GetConfigValue("channelName", 3))
        Assert.Equal("ABCDEFG", clsStaticParameterMilesPOC.GetConfigValue("channelName", -1))
    End Sub

    Private Shared Function Send(interfaceName As String, data As String, requestId As Integer) As XmlDocument
        Dim request As New XmlDocument
        request.LoadXml("<Request><Data>" & data & "</Data></Request>")
        Return New clsConnectorMilesPOC().GetT24Response(request, request, 0, requestId, interfaceName)
    End Function

    Private Shared Sub AssertLoggedAndRethrown(Of T As Exception)(interfaceName As String, data As String)
        ' Deleting the log first means only this call's lines are checked.
        File.Delete(clsWriteErrorLog.LogFileName)
        Dim ex As T = Assert.Throws(Of T)(Function() Send(interfaceName, data, 1))
        Dim log As String = File.ReadAllText(clsWriteErrorLog.LogFileName)
        Assert.Contains("Error - GetT24Response : ", log)
        Assert.Contains(ex.Message & " Source : " & ex.Source, log)
    End Sub

    Private Shared Function Execute(sql As String) As String
        Using con As New SqliteConnection(ConnectionString)
            con.Open()
            Dim cmd As SqliteCommand = con.CreateCommand()
            cmd.CommandText = sql
            ' No row gives Nothing, which becomes "".
            Return If(cmd.ExecuteScalar(), "").ToString()
        End Using
    End Function

    ''' <summary>
    ''' Arguments come in key, value pairs; an odd count indexes past the end. Remove before Add
    ''' replaces a key already present.
    ''' </summary>
    Private Shared Sub SetSettings(ParamArray keysAndValues As String())
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        For i As Integer = 0 To keysAndValues.Length - 1 Step 2
            config.AppSettings.Settings.Remove(keysAndValues(i))
            config.AppSettings.Settings.Add(keysAndValues(i), keysAndValues(i + 1))
        Next
        config.Save()
        ' Without the refresh, later AppSettings reads would keep returning the cached values.
        ConfigurationManager.RefreshSection("appSettings")
    End Sub
End Class
