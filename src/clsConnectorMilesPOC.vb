' Routes a core-banking request according to the configured deployment mode. In production it
' pulls fields out of the request XML, calls the T24 service connector, serializes the returned
' object back to XML and parses it. In stub mode it loads a saved response file named for the
' request ID. GetT24Response is the public entry, T24Response picks the mode and T24SendReceive
' makes the live call, with GetSingleNodeTextbyNodePath and ObjectToXML as helpers. The production
' and stub paths both store the response text through clsDBUpdate under type 3 before returning
' it.
Imports CommonLib
Imports T24Connector
Imports System.Xml
Public Class clsConnectorMilesPOC
    ''' <summary>
    ''' Values are explicit, so the setting compared against in T24Response must hold 0, 1 or 2
    ''' to pick a mode.
    ''' </summary>
    Public Enum DeploymentMode
        Stub = 0
        Testing = 1
        Production = 2
    End Enum
    ''' <summary>
    ''' Codes are set explicitly and skip 7 through 10, so each name keeps its number regardless
    ''' of its position; the live call path in this class matches interface names as strings,
    ''' not through these values.
    ''' </summary>
    Public Enum Interface_Name
        L3Creatation = 0
        BankCreation = 1
        Currency = 2
        AccountBalance = 3
        AccountHold = 4
        AccountUnHold = 5
        AccountBalanceTransfer = 6
        SignatureDetails = 11
        LoanCreationInT24 = 12
        LoanEnquiry = 13
        LoanPrincipalIncrease = 14
        LoanPrepayment = 15
        LoanMaintenance = 16
        ParentODCreation = 17
        ChildODlimitCreation = 18
        LinkODtoAccount = 19
        LinkODLimittoBank = 20
        Routine = 21
        SecurityHoldingsUpdateOnline = 22
        SecurityHoldingsUpdateReval = 23
        AuthorizeTheDebitEntry = 24
        UnauthorizedDebitEntry = 25
        AccountHoldModify = 26
        LoanCreationInT24Reverse = 27
        AccountBalanceTransferReverse = 28
        AuthorizeTheDebitEntryReverse = 29
        LoanPrincipalIncreaseReverse = 30
        LoanPrepaymentReverse = 31
        LoanMaintenanceReverse = 32
        SecurityHoldingsUpdateOnlineReverse = 33
        SecurityHoldingsUpdateRevalReverse = 34
        ParentODCreationReverse = 35
        ChildODlimitCreationReverse = 36
        LinkODtoAccountReverse = 37
        LinkODLimittoBankReverse = 38
        UnauthorizedDebitEntryDelete = 39
        ClientTotalExposure = 40
    End Enum
    ''' <summary>
    ''' The stub response file name for the request ID is looked up before dispatching, so that
    ''' lookup runs in every mode. Any exception from the lookup or the dispatch is logged with
    ''' its stack trace and rethrown to the caller.
    ''' </summary>
    Public Function GetT24Response(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer, Optional ByVal strInterface_Name As String = "") As XmlDocument
        Try
            Dim obj As New clsDBUpdate
            clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", "TEST", Err.Number, " Step 11 ", "", "", "")
            Return T24Response(xmlDocT24Request, xmlComeFromIntegra, iRequest_Id, obj.getBankingResponseFileNameByRequestID(iRequest_Id), strInterface_Name)
        Catch ex As Exception
            clsWriteErrorLog.WriteLogFilethrd("Error - GetT24Response : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source, "", "", "")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' XmlName is used only by the stub branch, while strInterface_Name is passed through to
    ''' choose the live call.
    ''' </summary>
    Private Function T24Response(ByVal xmlDocNBORequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iRequest_Id As Integer, ByVal XmlName As String, ByVal strInterface_Name As String) As XmlDocument
        Dim xmlDocT24Response As New XmlDocument
        clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", "TEST", Err.Number, " Step 12 ", "", "", "")
        If clsStaticParameter.DeploymentMode = DeploymentMode.Production Then
            clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", "TEST", strInterface_Name, " Production ", "", "", "")
            xmlDocT24Response = T24SendReceive(xmlDocNBORequest, iRequest_Id, strInterface_Name)
        ElseIf clsStaticParameter.DeploymentMode = DeploymentMode.Testing Then
        ElseIf clsStaticParameter.DeploymentMode = DeploymentMode.Stub Then
            Dim obj As New clsDBUpdate
            ' The folder setting is joined to the file name by plain concatenation, so it must
            ' end with a path separator; the loaded file is then saved as the type 3 response,
            ' as the live path does.
            xmlDocT24Response.Load(clsStaticParameter.PathReqRespFolder_Stub & XmlName)
            obj.SaveRequestResponseXML(iRequest_Id, 3, xmlDocT24Response.InnerXml)
        End If
        Return xmlDocT24Response
    End Function
    ''' <summary>
    ''' Prefixes the root element's name to the path, so a root named Request and
    ''' "/Data/FirstName" give "Request/Data/FirstName", evaluated from the document node. The
    ''' root must be the first child, because a leading declaration or comment would change the
    ''' prefix. A node that is not found leaves element as Nothing, and reading InnerText then
    ''' throws. InnerText returns the unescaped value, such as &amp; for &amp;amp;.
    ''' </summary>
    Private Function GetSingleNodeTextbyNodePath(ByVal xmlDocfromIntegra As XmlDocument, ByVal strNodePath As String) As String
        strNodePath = xmlDocfromIntegra.FirstChild.LocalName & strNodePath
        Dim element As XmlNode = xmlDocfromIntegra.SelectSingleNode(strNodePath)
        Return element.InnerText
    End Function

    ''' <summary>
    ''' Only T24ConnectorException is caught here, logged and rethrown; other failures go up to
    ''' the handler in GetT24Response.
    ''' </summary>
    Private Function T24SendReceive(ByVal xmlDocT24Request As XmlDocument, ByVal iRequest_ID As Integer, ByVal strInterface_Name As String) As XmlDocument
        Dim xmlDocT24Response As New XmlDocument
        Dim sT24ServiceObj As New clsSelveVioServiceConnector(clsStaticParameterMilesPOC.ServiceURLT24)
        Dim obj As New clsDBUpdate
        Try
            clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", "TEST", strInterface_Name, " T24Response ", "", "", "")
            Dim strXML As String = ""
            'Following are only for implementation test purpose
            If strInterface_Name = "CheckNameIndividual" Then
                Dim strFirstName As String = GetSingleNodeTextbyNodePath(xmlDocT24Request, ("/Data/FirstName"))
                Dim strLastName As String = GetSingleNodeTextbyNodePath(xmlDocT24Request, ("/Data/LastName"))
                strXML = ObjectToXML(sT24ServiceObj.SendAndReceive(strInterface_Name, strFirstName, strLastName))
            ElseIf strInterface_Name = "CheckNameCorporate" Then
                Dim strFirstName As String = GetSingleNodeTextbyNodePath(xmlDocT24Request, ("/Data/FirstName"))
                strXML = ObjectToXML(sT24ServiceObj.SendAndReceive(strInterface_Name, strFirstName, ""))
            ElseIf strInterface_Name = "AccountBalance" Then

                clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", "TEST", Err.Number, " Step 13 ", "", "", "")
                ' The AccountNo value goes as the first argument and an empty string as the
                ' second.
                Dim strAccNum As String = GetSingleNodeTextbyNodePath(xmlDocT24Request, ("/Data/AccountNo"))
                strXML = ObjectToXML(sT24ServiceObj.SendAndReceive("AccountBalance", strAccNum, ""))
                clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", "TEST", Err.Number, " Step 14 ", "", "", "")
            End If
            ' An interface name matching no branch leaves strXML empty, so LoadXml below
            ' raises an XmlException, which this handler does not catch.
            Dim strReplace1 As String = "<?xml version=""1.0"" encoding=""UTF-8""?>"
            Dim strReplace2 As String = "<?xml version=""1.0"" encoding=""utf-8""?>"
            ' The raw serialized text is saved with its declaration, before the declaration is
            ' stripped.
            obj.SaveRequestResponseXML(iRequest_ID, 3, strXML)
            ' Removing either casing of the UTF-8 declaration leaves text that starts at the
            ' root element for LoadXml.
            strXML = strXML.Replace(strReplace1, "")
            strXML = strXML.Replace(strReplace2, "")
            xmlDocT24Response.LoadXml(strXML)
        Catch ex As T24ConnectorException
            clsWriteErrorLog.WriteLogFilethrd("Error - T24SendReceive : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source, "", "", "")
            Throw ex
        End Try
        Return xmlDocT24Response
    End Function
    ''' <summary>
    ''' Serializes the object by its runtime type to a fixed file and reads the whole file back,
    ''' so each call overwrites the previous contents. The writer is closed before reading so
    ''' the text is flushed to disk. A StreamWriter defaults to UTF-8, which gives the lowercase
    ''' utf-8 declaration removed later. A Nothing argument fails at GetType.
    ''' </summary>
    Private Function ObjectToXML(ByVal obj As Object) As String
        Dim FilePath As String = "d:/Miles/Object.xml"
        Dim objStreamWriter As New IO.StreamWriter(FilePath)
        Dim x As New System.Xml.Serialization.XmlSerializer(obj.GetType)
        x.Serialize(objStreamWriter, obj)
        objStreamWriter.Close()
        Dim reader As New System.IO.StreamReader(FilePath)
        Dim lines As String = reader.ReadToEnd()
        reader.Close()
        Return lines
    End Function
End Class
