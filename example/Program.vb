' Example caller of the back end: does the middleware's part and no more. It creates the
' request row, hands the incoming request to RequesXmlTransformation and prints the reply.
' Usage: VeldeTraExample <request.xml> <interface mode> <request id>
' In Stub mode the prepared reply is the file of the same name in the stub folder.
Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports Npgsql

Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length <> 3 Then
            Console.Error.WriteLine("Usage: VeldeTraExample <request.xml> <interface mode> <request id>")
            Return 2
        End If
        Dim iInterface_Mode As Integer = CInt(args(1))
        Dim iRequest_Id As Integer = CInt(args(2))
        Dim xmlDocRequest As New XmlDocument
        xmlDocRequest.Load(args(0))

        Using objConnection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("VeldeTraDB").ConnectionString)
            objConnection.Open()
            Using objCommand As New NpgsqlCommand("INSERT INTO T24Request (Request_Id, Interface_Mode, Request_Status, BankingResponseFileName) VALUES (@Request_Id, @Interface_Mode, 1, @FileName) " &
                    "ON CONFLICT (Request_Id) DO UPDATE SET Interface_Mode = @Interface_Mode, BankingResponseFileName = @FileName", objConnection)
                objCommand.Parameters.AddWithValue("Request_Id", iRequest_Id)
                objCommand.Parameters.AddWithValue("Interface_Mode", iInterface_Mode)
                objCommand.Parameters.AddWithValue("FileName", Path.GetFileName(args(0)))
                objCommand.ExecuteNonQuery()
            End Using
        End Using

        Dim xmlDocResponse As XmlDocument = New VeldeTra.clsT24XMLtransformationFENRERIX().RequesXmlTransformation(xmlDocRequest, iInterface_Mode, iRequest_Id, "password", "CustID,CustId,AccountNo,T24LoanNo")
        Console.WriteLine(xmlDocResponse.OuterXml)
        Return 0
    End Function

End Module
