' Ground shared by the tests: the settings each test starts from, the request row that the
' caller creates, the call of the library as the caller makes it, and what the library stored.
Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports Npgsql
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class TestBase

    Protected Const OfsmlNamespace As String = "http://www.temenos.com/GLOBUS/OFSML/120"
    Protected ReadOnly strStubFolder As String = Path.Combine(Path.GetTempPath(), "veldetra-stub", Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    Protected Sub New()
        Directory.CreateDirectory(strStubFolder)
        SetSettings("DeploymentMode", "2", "PathReqRespFolder_Stub", strStubFolder, "T24ServiceURL", "http://localhost:9089/T24Service",
                    "UseSignatureFileAsIs", "0", "SignatureSourcePath", "/srv/signatures/", "SignatureImageExtn", "jpg")
        clsStaticParameterT24FENRERIX.userNameT24 = "VELDETRA"
        clsStaticParameterT24FENRERIX.passwordT24 = "Secret#1"
    End Sub

    Protected Shared Sub SetSettings(ByVal ParamArray arrPairs() As String)
        Dim objConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        For iIndex As Integer = 0 To arrPairs.Length - 1 Step 2
            objConfig.AppSettings.Settings(arrPairs(iIndex)).Value = arrPairs(iIndex + 1)
        Next
        objConfig.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
    End Sub

    Protected Shared Function Scalar(ByVal sql As String, ByVal ParamArray arrParameters() As Object) As Object
        Using objConnection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("VeldeTraDB").ConnectionString)
            objConnection.Open()
            Using objCommand As New NpgsqlCommand(sql, objConnection)
                For iIndex As Integer = 0 To arrParameters.Length - 1 Step 2
                    objCommand.Parameters.AddWithValue(CStr(arrParameters(iIndex)), arrParameters(iIndex + 1))
                Next
                Dim objResult As Object = objCommand.ExecuteScalar()
                Return If(objResult Is DBNull.Value, Nothing, objResult)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Creates the request row as the caller does, naming the prepared reply for Stub mode.
    ''' </summary>
    Protected Shared Function NewRequest(ByVal iMode As Integer, Optional ByVal strReplyFile As String = "") As Integer
        Return CInt(Scalar("INSERT INTO T24Request (Request_Id, Interface_Mode, BankingResponseFileName) " &
                           "SELECT COALESCE(MAX(Request_Id), 0) + 1, @Mode, @File FROM T24Request RETURNING Request_Id", "Mode", iMode, "File", strReplyFile))
    End Function

    Protected Shared Function IncomingRequest(ByVal strData As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml("<INT_Request><Header><CompanyCode>MW0010001</CompanyCode></Header><Data>" & strData & "</Data></INT_Request>")
        Return xmlDoc
    End Function

    ''' <summary>
    ''' Runs one request through the library as the caller does; iRequest_Id returns its id.
    ''' </summary>
    Protected Shared Function Run(ByVal iMode As Integer, ByVal strData As String, Optional ByRef iRequest_Id As Integer = 0, Optional ByVal strReplyFile As String = "") As XmlDocument
        iRequest_Id = NewRequest(iMode, strReplyFile)
        Return New clsT24XMLtransformationFENRERIX().RequesXmlTransformation(IncomingRequest(strData), iMode, iRequest_Id, "password", "CustID,AccountNo")
    End Function

    ''' <summary>
    ''' Writes a prepared core-banking reply into the stub folder and returns its file name.
    ''' </summary>
    Protected Function WriteReply(ByVal strServiceResponse As String) As String
        Dim strFileName As String = Guid.NewGuid().ToString("N") & ".xml"
        File.WriteAllText(strStubFolder & strFileName, "<?xml version=""1.0"" encoding=""UTF-8""?><Globus xmlns=""" & OfsmlNamespace & """><serviceResponse>" & strServiceResponse & "</serviceResponse></Globus>")
        Return strFileName
    End Function

    Protected Shared Function Stored(ByVal iRequest_Id As Integer, ByVal iXmlType As Integer) As String
        Return CStr(Scalar("SELECT Xml_Text FROM T24RequestXML WHERE Request_Id = @Id AND Xml_Type = @Type ORDER BY Xml_Id DESC LIMIT 1", "Id", iRequest_Id, "Type", iXmlType))
    End Function

    ''' <summary>
    ''' The operation element of the request stored as sent to the core system.
    ''' </summary>
    Protected Shared Function SentOperation(ByVal iRequest_Id As Integer, ByRef objNamespaces As XmlNamespaceManager) As XmlElement
        Dim xmlDocSent As New XmlDocument
        xmlDocSent.LoadXml(Stored(iRequest_Id, 2))
        objNamespaces = New XmlNamespaceManager(xmlDocSent.NameTable)
        objNamespaces.AddNamespace("o", OfsmlNamespace)
        Return xmlDocSent.SelectSingleNode("/o:Globus/o:serviceRequest/*[not(self::o:securityContext)]", objNamespaces)
    End Function

    Protected Shared Function Text(ByVal xmlNode As XmlNode, ByVal strXPath As String) As String
        Return xmlNode.SelectSingleNode(strXPath).InnerText
    End Function

End Class
