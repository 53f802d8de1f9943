' Enquiry modes in Production, through the T24Connector stand-in and its enquiry records.
Imports System.Xml
Imports Xunit

Public Class EnquiryTests
    Inherits TestBase

    <Fact>
    Public Sub CustomerEnquirySplitsTheFullNameAndReturnsExtendedData()
        Dim iRequest_Id As Integer
        ' Run leaves the new request's id in iRequest_Id, which starts at 0 and is read afterwards
        ' to find the operation that was sent for this request.
        Dim xmlDoc As XmlDocument = Run(0, "<CustID>100234</CustID>", iRequest_Id)
        Dim xmlNamespaces As XmlNamespaceManager = Nothing
        Dim xmlSent As XmlElement = SentOperation(iRequest_Id, xmlNamespaces)

        Assert.Equal("ALLETO.MWI.CUST.CREATION.SNG", xmlSent.GetAttribute("name"))
        Assert.Equal("100234", Text(xmlSent, "*[local-name()='selectionCriteria']/*[local-name()='value']"))
        Assert.Equal("INT_Response_GetCustomerDetails", xmlDoc.DocumentElement.Name)
        Assert.Equal("S", Text(xmlDoc, "/*/Data/Status"))
        ' The full name GRACE WANJIRU BANDA is split at its last word, giving CustName GRACE
        ' WANJIRU and SurName BANDA.
        Assert.Equal("GRACE WANJIRU", Text(xmlDoc, "/*/Data/CustName"))
        Assert.Equal("BANDA", Text(xmlDoc, "/*/Data/SurName"))
        Assert.Equal("265991234567", Text(xmlDoc, "/*/Data/ExtendedData/MobileNo"))
    End Sub

    <Fact>
    Public Sub AccountListWritesOneDataPerRecordWithTheTypeFromTheBankName()
        ' Run is called without the id argument because this test doesn't inspect what was stored.
        Dim xmlDoc As XmlDocument = Run(1, "<CustID>100234</CustID><MwiCustRef>MW-7781</MwiCustRef>")

        Dim xmlData As XmlNodeList = xmlDoc.SelectNodes("/INT_Response_GetBankDetails/Data")
        ' Two matching enquiry records give exactly two Data elements, in record order.
        Assert.Equal(2, xmlData.Count)
        Assert.Equal("1000234001", Text(xmlData(0), "AccountNo"))
        Assert.Equal("SAVINGS", Text(xmlData(0), "AcType"))
        Assert.Equal("100871", Text(xmlData(0), "ExtendedData/JointCustomer1"))
        Assert.Equal("CURRENT", Text(xmlData(1), "AcType"))
    End Sub

    <Fact>
    Public Sub AccountBalanceTakesTheCustomerFromTheRequestAndBalancesFromTheReply()
        Dim xmlDoc As XmlDocument = Run(3, "<CustId>100234</CustId><AccountNo>1000234001</AccountNo>")

        Assert.Equal("S", Text(xmlDoc, "/INT_Response_GetAccountBalance/Data/Status"))
        ' CustID is checked against the request's CustId, since the test expects the customer to
        ' come from the request and not from the reply.
        Assert.Equal("100234", Text(xmlDoc, "/*/Data/CustID"))
        Assert.Equal("452300.75", Text(xmlDoc, "/*/Data/FreeBalance"))
        Assert.Equal("OD-5512", Text(xmlDoc, "/*/Data/ExtendedData/MwiOdRef"))
    End Sub

    <Theory>
    <InlineData("0", "/srv/signatures/", "jpg", "/srv/signatures/SIG100234A.jpg")>
    <InlineData("0", "", "", "SIG100234A")>
    <InlineData("1", "/srv/signatures/", "jpg", "SIG100234A")>
    Public Sub SignatureFileIsRewrittenOnlyWhenUseSignatureFileAsIsIsZero(ByVal strAsIs As String, ByVal strPath As String, ByVal strExtn As String, ByVal strExpected As String)
        ' SetSettings takes key and value pairs, so three settings change here for each case.
        SetSettings("UseSignatureFileAsIs", strAsIs, "SignatureSourcePath", strPath, "SignatureImageExtn", strExtn)
        Dim xmlDoc As XmlDocument = Run(11, "<AccountNo>1000234001</AccountNo>")

        Dim xmlData As XmlNodeList = xmlDoc.SelectNodes("/INT_Response_SignatureDetails/Data")
        Assert.Equal(2, xmlData.Count)
        ' With UseSignatureFileAsIs 0 the name becomes path, name, a dot and the extension. With
        ' empty settings it stays SIG100234A, with no stray dot. With 1 the path and extension are
        ' ignored.
        Assert.Equal(strExpected, Text(xmlData(0), "SignatureFile"))
        Assert.Equal("CHIKONDI PHIRI", Text(xmlData(1), "SigneeName"))
    End Sub

    <Theory>
    <InlineData(13, "INT_Response_LoanEnquiry")>
    <InlineData(21, "INT_Response_Routine")>
    Public Sub LoanEnquiryAndRoutineReturnTheLoanBalances(ByVal iMode As Integer, ByVal strRoot As String)
        ' The same loan number answers both modes, so only the response root name should differ
        ' between the two cases.
        Dim xmlDoc As XmlDocument = Run(iMode, "<T24LoanNo>MG2630100042</T24LoanNo>")

        Assert.Equal(strRoot, xmlDoc.DocumentElement.Name)
        Assert.Equal("S", Text(xmlDoc, "/*/Data/Status"))
        Assert.Equal("MWL-2026-0042", Text(xmlDoc, "/*/Data/MwiLoanNo"))
        Assert.Equal("1850000.00", Text(xmlDoc, "/*/Data/PrincipalOutstanding"))
        Assert.Equal("20310315", Text(xmlDoc, "/*/Data/MaturityDate"))
    End Sub

    <Fact>
    Public Sub ClientTotalExposureListsEachRecordOnce()
        Dim xmlDoc As XmlDocument = Run(40, "<CustID>100234</CustID>")

        Assert.Equal("S", Text(xmlDoc, "/INT_Response_ClientTotalExposure/Data/Status"))
        ' The records come back as enquiryRecord elements under Data, not one Data per record.
        Dim xmlRecords As XmlNodeList = xmlDoc.SelectNodes("/*/Data/enquiryRecord")
        Assert.Equal(2, xmlRecords.Count)
        Assert.Equal("MG2630100042", Text(xmlRecords(0), "ExtLoanNo"))
        ' The count guards against MaturityDate being written twice into one record.
        Assert.Equal(1, xmlRecords(0).SelectNodes("MaturityDate").Count)
        Assert.Equal("20310315", Text(xmlRecords(0), "MaturityDate"))
        Assert.Equal("1080.12", Text(xmlRecords(0), "ExposureUsd"))
        Assert.Equal("LD2611500318", Text(xmlRecords(1), "ExtLoanNo"))
    End Sub

End Class
