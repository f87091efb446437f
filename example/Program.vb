' Example start: sends a request XML file through clsConnectorMilesPOC with the settings in
' App.config and prints the answer. Arguments: request file, interface name, request ID.
Module Program
    Function Main(ByVal args As String()) As Integer
        Try
            Dim doc As New XmlDocument
            doc.Load(args(0))
            Console.WriteLine(New clsConnectorMilesPOC().GetT24Response(doc, doc, 0, CInt(args(2)), args(1)).OuterXml)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
