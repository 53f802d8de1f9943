' Records the progress of one request in the program's database: its status and times, its
' primary identifier and the XML documents exchanged for it.
Imports Npgsql

Public Class clsDBUpdate

    ''' <summary>
    ''' Types of stored XML: the request sent to the core system is stored as 2, the response
    ''' returned to the caller as 1.
    ''' </summary>
    Public Enum xmlType
        LoadBankingResponse = 3
    End Enum

    ''' <summary>
    ''' Sets the request's status and stamps the named time column, which must be
    ''' Request_ProcessTime or Request_CompleteTime.
    ''' </summary>
    Public Sub UpdateRequestStatusByReqId(ByVal iRequest_Id As Integer, ByVal iStatus As Integer, ByVal strTimeColumn As String)
        If strTimeColumn <> "Request_ProcessTime" And strTimeColumn <> "Request_CompleteTime" Then
            Throw New ArgumentException("Unknown time column : " & strTimeColumn)
        End If
        ExecNonQuery("UPDATE T24Request SET Request_Status = @Status, " & strTimeColumn & " = now() WHERE Request_Id = @Request_Id",
                     "Status", iStatus, "Request_Id", iRequest_Id)
    End Sub

    Public Sub SaveRequestPrimaryIdentifier(ByVal iRequest_Id As Integer, ByVal strPrimaryIdentifier As String)
        ExecNonQuery("UPDATE T24Request SET Request_PrimaryIdentifier = @Identifier WHERE Request_Id = @Request_Id",
                     "Identifier", strPrimaryIdentifier, "Request_Id", iRequest_Id)
    End Sub

    Public Sub SaveRequestResponseXML(ByVal iRequest_Id As Integer, ByVal iXmlType As Integer, ByVal strXml As String)
        ExecNonQuery("INSERT INTO T24RequestXML (Request_Id, Xml_Type, Xml_Text) VALUES (@Request_Id, @Xml_Type, @Xml_Text)",
                     "Request_Id", iRequest_Id, "Xml_Type", iXmlType, "Xml_Text", strXml)
    End Sub

    ''' <summary>
    ''' Returns the file name of the prepared reply for the request, used in Stub mode; "" when
    ''' the request names none.
    ''' </summary>
    Public Function getBankingResponseFileNameByRequestID(ByVal iRequest_Id As Integer) As String
        Using objConnection As New NpgsqlConnection(NewDal.ConnectionString)
            objConnection.Open()
            Using objCommand As New NpgsqlCommand("SELECT BankingResponseFileName FROM T24Request WHERE Request_Id = @Request_Id", objConnection)
                objCommand.Parameters.AddWithValue("Request_Id", iRequest_Id)
                Return If(TryCast(objCommand.ExecuteScalar(), String), "")
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs a command with its parameters given as name, value pairs.
    ''' </summary>
    Private Sub ExecNonQuery(ByVal sql As String, ByVal ParamArray arrParameters() As Object)
        Using objConnection As New NpgsqlConnection(NewDal.ConnectionString)
            objConnection.Open()
            Using objCommand As New NpgsqlCommand(sql, objConnection)
                For iIndex As Integer = 0 To arrParameters.Length - 1 Step 2
                    objCommand.Parameters.AddWithValue(CStr(arrParameters(iIndex)), arrParameters(iIndex + 1))
                Next
                objCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
