' Reads and writes the database of requests and their saved XML (tables in schema.sql), a SQLite
' file opened with the connection string in the appSettings key ConnectionString.
Imports System.Configuration
Imports Microsoft.Data.Sqlite
Public Class clsDBUpdate
    ''' <summary>
    ''' Returns the banking response file name saved for the request ID, or "" when it has none.
    ''' </summary>
    Public Function getBankingResponseFileNameByRequestID(ByVal iRequest_Id As Integer) As String
        Using con As SqliteConnection = OpenConnection()
            Dim cmd As SqliteCommand = con.CreateCommand()
            cmd.CommandText = "SELECT FileName FROM BankingResponseFile WHERE RequestID = @RequestID"
            cmd.Parameters.AddWithValue("@RequestID", iRequest_Id)
            Return If(cmd.ExecuteScalar(), "").ToString()
        End Using
    End Function
    ''' <summary>
    ''' Saves the XML text for the request ID under the given type.
    ''' </summary>
    Public Sub SaveRequestResponseXML(ByVal iRequest_Id As Integer, ByVal iType As Integer, ByVal strXML As String)
        Using con As SqliteConnection = OpenConnection()
            Dim cmd As SqliteCommand = con.CreateCommand()
            cmd.CommandText = "INSERT INTO RequestResponseXML (RequestID, XmlType, XmlText) VALUES (@RequestID, @XmlType, @XmlText)"
            cmd.Parameters.AddWithValue("@RequestID", iRequest_Id)
            cmd.Parameters.AddWithValue("@XmlType", iType)
            cmd.Parameters.AddWithValue("@XmlText", strXML)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    Private Function OpenConnection() As SqliteConnection
        Dim con As New SqliteConnection(ConfigurationManager.AppSettings("ConnectionString"))
        con.Open()
        Return con
    End Function
End Class
