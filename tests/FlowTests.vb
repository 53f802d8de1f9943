' The request flow around the modes: invalid interfaces, the three deployment modes, the error
' documents and what is recorded in the database.
Imports System.Xml
Imports Xunit

Public Class FlowTests
    Inherits TestBase

    <Theory>
    <InlineData(2, "INT_Response_GetCurrencyRate")>
    <InlineData(34, "INT_Response_SecurityHoldingsUpdateRevalReverse")>
    <InlineData(99, "INT_Response_")>
    Public Sub InvalidInterfaceIsAnsweredWithoutSendingAnything(ByVal iMode As Integer, ByVal strRoot As String)
        Dim iRequest_Id As Integer
        ' The third argument returns the request id, so the database rows for this request can be
        ' checked below.
        Dim xmlDoc As XmlDocument = Run(iMode, "<Reference>Q-1</Reference>", iRequest_Id)

        ' Mode 99 yields the bare prefix INT_Response_, with no interface name after it.
        Assert.Equal(strRoot, xmlDoc.DocumentElement.Name)
        Assert.Equal("F", Text(xmlDoc, "/*/Data/Status"))
        Assert.Equal("You are calling invalid Interface.", Text(xmlDoc, "/*/Data/ErrorDesc"))
        ' No XML of type 2, the request sent to the core system, and none of type 3, the reply,
        ' shows that nothing was sent.
        Assert.Null(Stored(iRequest_Id, 2))
        Assert.Null(Stored(iRequest_Id, 3))
        ' Even a rejected interface ends with status 3, while the primary identifier is never
        ' saved and stays NULL.
        Assert.Equal(3, CInt(Scalar("SELECT Request_Status FROM T24Request WHERE Request_Id = @Id", "Id", iRequest_Id)))
        Assert.Null(Scalar("SELECT Request_PrimaryIdentifier FROM T24Request WHERE Request_Id = @Id", "Id", iRequest_Id))
    End Sub

    <Fact>
    Public Sub GetT24ResponseTakesItsReplyFromTheDeploymentMode()
        Dim xmlDocRequest As New XmlDocument
        xmlDocRequest.LoadXml("<Globus xmlns=""" & OfsmlNamespace & """><serviceRequest><ofsTransactionAuthorise version=""MWI.AUTH.SNG"" operation=""PROCESS"" " &
                              "application=""ALLETO.H.MULTI.ACCOUNTING""><transactionId>TX2630100077</transactionId></ofsTransactionAuthorise></serviceRequest></Globus>")
        Dim xmlDocIncoming As XmlDocument = IncomingRequest("<TransactionId>TX2630100077</TransactionId>")

        ' WriteReply makes the prepared reply file, and NewRequest records its name so Stub mode
        ' can read it.
        Dim strFile As String = WriteReply("<ofsTransactionProcessed><transactionId>TX-STUB-1</transactionId></ofsTransactionProcessed>")
        Dim iRequest_Id As Integer = NewRequest(24, strFile)
        SetSettings("DeploymentMode", "0")
        Dim xmlDoc As XmlDocument = New clsT24Connector().GetT24Response(xmlDocRequest, xmlDocIncoming, 24, iRequest_Id)
        Assert.Equal("TX-STUB-1", xmlDoc.DocumentElement.InnerText)
        ' In Stub mode the reply that was read is stored as type 3, exactly as returned.
        Assert.Equal(xmlDoc.InnerXml, Stored(iRequest_Id, 3))

        iRequest_Id = NewRequest(24, strFile)
        SetSettings("DeploymentMode", "1")
        xmlDoc = New clsT24Connector().GetT24Response(xmlDocRequest, xmlDocIncoming, 24, iRequest_Id)
        ' Testing mode yields an empty document and stores no reply.
        Assert.Null(xmlDoc.DocumentElement)
        Assert.Null(Stored(iRequest_Id, 3))

        iRequest_Id = NewRequest(24)
        SetSettings("DeploymentMode", "2")
        xmlDoc = New clsT24Connector().GetT24Response(xmlDocRequest, xmlDocIncoming, 24, iRequest_Id)
        Assert.IsType(Of XmlElement)(xmlDoc.FirstChild)
        Assert.Equal("ofsTransactionProcessed", xmlDoc.GetElementsByTagName("transactionId")(0).ParentNode.Name)
        Assert.Equal("TX2630100077", xmlDoc.GetElementsByTagName("transactionId")(0).InnerText)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""UTF-8""?>", Stored(iRequest_Id, 3))
    End Sub

    ' The first fault message wins; without one, the error elements are joined.
    <Theory>
    <InlineData("<ofsTransactionFailed><ofsFaultCode>E-113</ofsFaultCode><ofsFaultMessage>ACCOUNT 1000234001 IS INACTIVE</ofsFaultMessage><error>IGNORED</error></ofsTransactionFailed>", "ACCOUNT 1000234001 IS INACTIVE")>
    <InlineData("<ofsTransactionFailed><transactionId /><error>LOCKED.AMOUNT:1:1=NOT NUMERIC</error><error>ACCOUNT.NUMBER:1:1=MISSING</error></ofsTransactionFailed>", "LOCKED.AMOUNT:1:1=NOT NUMERIC, ACCOUNT.NUMBER:1:1=MISSING")>
    Public Sub FailureReplyGivesStatusFWithTheCoreSystemsText(ByVal strReply As String, ByVal strExpected As String)
        SetSettings("DeploymentMode", "0")
        ' The 0 fills the id argument so that the reply file name can follow it.
        Dim xmlDoc As XmlDocument = Run(4, "<RefNo>HLD-1</RefNo><CustID>100234</CustID><AccountNo>1000234001</AccountNo><Amount>X</Amount>", 0, WriteReply(strReply))

        Assert.Equal("F", Text(xmlDoc, "/INT_Response_SetAccountHold/Data/Status"))
        Assert.Equal(strExpected, Text(xmlDoc, "/*/Data/ErrorDesc"))
    End Sub

    <Fact>
    Public Sub EnquiryWithoutRecordsIsNoRecordFound()
        Dim xmlDoc As XmlDocument = Run(0, "<CustID>999999</CustID>")

        Assert.Equal("F", Text(xmlDoc, "/*/Data/Status"))
        Assert.Equal("No Record Found", Text(xmlDoc, "/*/Data/ErrorDesc"))
    End Sub

    <Fact>
    Public Sub ReplyMissingALabelGivesTheTransformationErrorFromTheDatabase()
        SetSettings("DeploymentMode", "0")
        ' The reply has only two labels, and mode 13 needs more of them. The error text then comes
        ' from the ErrorCode row for XMLTRANSFORMATION, not from a literal.
        Dim strReply As String = "<ofsStandardEnquiry status=""OK""><enquiryColumn label=""T24 loan Ref"" /><enquiryColumn label=""MWI REF NO"" />" &
            "<enquiryRecord><column>MG2630100042</column><column>MWL-2026-0042</column></enquiryRecord></ofsStandardEnquiry>"
        Dim xmlDoc As XmlDocument = Run(13, "<T24LoanNo>MG2630100042</T24LoanNo>", 0, WriteReply(strReply))

        Assert.Equal("INT_Response_LoanEnquiry", xmlDoc.DocumentElement.Name)
        Assert.Equal("F", Text(xmlDoc, "/*/Data/Status"))
        Assert.Equal(CStr(Scalar("SELECT ErrorDesc FROM ErrorCode WHERE RespCode = 'XMLTRANSFORMATION'")), Text(xmlDoc, "/*/Data/ErrorDesc"))
    End Sub

    ' A connector exception carries its cause's message; any other failure to get the reply
    ' gives the communication-failed text from the database, prefixed with "T24 ".
    <Fact>
    Public Sub ConnectorFailuresGiveTheCommunicationFailedDocument()
        Dim strCommunicationFailed As String = CStr(Scalar("SELECT ErrorDesc FROM ErrorCode WHERE RespCode = 'COMMUNICATIONFAILED'"))
        SetSettings("T24ServiceURL", "localhost-without-scheme")
        Dim iRequest_Id As Integer
        Dim xmlDoc As XmlDocument = Run(3, "<CustId>100234</CustId><AccountNo>1000234001</AccountNo>", iRequest_Id)
        Assert.Equal("F", Text(xmlDoc, "/*/Data/Status"))
        Assert.Contains("URI", Text(xmlDoc, "/*/Data/ErrorDesc"))
        ' The sent request is already stored even though sending failed, so storing comes before
        ' the connector call.
        Assert.NotNull(Stored(iRequest_Id, 2))

        SetSettings("DeploymentMode", "0")
        ' This file doesn't exist in the stub folder. Failing to read it is not a connector
        ' exception, so the database text is used with the "T24 " prefix.
        xmlDoc = Run(3, "<CustId>100234</CustId><AccountNo>1000234001</AccountNo>", 0, "missing-reply.xml")
        Assert.Equal("F", Text(xmlDoc, "/*/Data/Status"))
        Assert.Equal("T24 " & strCommunicationFailed, Text(xmlDoc, "/*/Data/ErrorDesc"))
    End Sub

    <Fact>
    Public Sub RequestMissingARequiredFieldThrowsAndStaysInProcess()
        Dim iRequest_Id As Integer
        ' Mode 4 without an Amount element throws out of Run instead of returning an error
        ' document.
        Assert.ThrowsAny(Of Exception)(Sub() Run(4, "<RefNo>HLD-1</RefNo><CustID>100234</CustID><AccountNo>1000234001</AccountNo>", iRequest_Id))

        ' The status stays 2 and no request of type 2 is stored, so the failure happens after the
        ' status update but before the request is recorded.
        Assert.Equal(2, CInt(Scalar("SELECT Request_Status FROM T24Request WHERE Request_Id = @Id", "Id", iRequest_Id)))
        Assert.Null(Stored(iRequest_Id, 2))
    End Sub

    <Fact>
    Public Sub CompletedRequestIsRecordedWithMaskedSecretsReplyAndResponse()
        Dim iRequest_Id As Integer
        Dim xmlDoc As XmlDocument = Run(0, "<CustID>100234</CustID>", iRequest_Id)

        Assert.Equal(3, CInt(Scalar("SELECT Request_Status FROM T24Request WHERE Request_Id = @Id", "Id", iRequest_Id)))
        ' The process time must be stamped before, or at the same moment as, the complete time.
        Assert.True(CBool(Scalar("SELECT Request_ProcessTime <= Request_CompleteTime FROM T24Request WHERE Request_Id = @Id", "Id", iRequest_Id)))
        Assert.Equal("100234", CStr(Scalar("SELECT Request_PrimaryIdentifier FROM T24Request WHERE Request_Id = @Id", "Id", iRequest_Id)))
        Dim strSent As String = Stored(iRequest_Id, 2)
        ' The password element is masked to ****, while other header fields such as userName are
        ' kept as they are.
        Assert.Contains("<password>****</password>", strSent)
        Assert.Contains("<userName>VELDETRA</userName>", strSent)
        Assert.DoesNotContain("Secret#1", strSent)
        ' The request id is padded to ten digits after T24001: id 57 gives T240010000000057.
        Assert.Contains("<requestId>T24001" & iRequest_Id.ToString.PadLeft(10, "0"c) & "</requestId>", strSent)
        Assert.Contains("GRACE WANJIRU BANDA", Stored(iRequest_Id, 3))
        ' The document returned to the caller is stored as type 1, character for character.
        Assert.Equal(xmlDoc.InnerXml, Stored(iRequest_Id, 1))
    End Sub

    ' Each link setting comes from its own key.
    <Fact>
    Public Sub SecureKeyIsReadFromItsOwnSetting()
        Assert.Equal("VELDETRA-TEST-KEY", clsStaticParameterT24FENRERIX.SecureKey)
    End Sub

End Class
