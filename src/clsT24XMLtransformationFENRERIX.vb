Imports System.Xml
Imports System.IO
Imports System.Timers

Imports CommonLib
Imports T24Connector

''' <summary>
''' Instance fields are overwritten by every call to RequesXmlTransformation and by the error-text
''' lookup, so calls that share one instance also share that state; all members except
''' RequesXmlTransformation are private helpers reached from it.
''' </summary>
Public Class clsT24XMLtransformationFENRERIX

#Region "Variable Declaration"

    ''' <summary>
    ''' Holds the text of the most recent stored-procedure call built by GetErrorDescByRespCode; it
    ''' is rebuilt before each lookup and nothing reads an earlier value.
    ''' </summary>
    Dim sql As String
    ''' <summary>
    ''' Replaced with a fresh NewDal before each database lookup, so no connection object is carried
    ''' from one lookup to the next through this field.
    ''' </summary>
    Dim objDal As NewDal
    ''' <summary>
    ''' Set to the request id by RequesXmlTransformation just before the data-block switch;
    ''' CreateRequestHeaderBockXml reads it to produce requestId and correlationId, so it must be
    ''' assigned before any header is created or the header would carry the previous call's id.
    ''' </summary>
    Dim iTxnRefNum As Int32

    ''' <summary>
    ''' Writes request status, primary identifier and the stored request and response XML;
    ''' RequesXmlTransformation replaces this instance at the start of every call.
    ''' </summary>
    Private objclsDBUpdate As New clsDBUpdate


#End Region
    Public Enum DeploymentMode
        Stub = 0
        Testing = 1
        Production = 2
    End Enum

    ''' <summary>
    ''' Values are the interface modes callers pass as iInterface_Mode. The numbers are not
    ''' contiguous (7 to 10 are absent), and callers and stored requests use them as they stand.
    ''' </summary>
    Public Enum Interface_Name
        ''' <summary>
        ''' Mode 0 is one of the four modes (0, 1, 11, 13) whose success is decided from the status
        ''' attribute of the enquiry reply rather than only from fault elements.
        ''' </summary>
        L3Creatation = 0
        BankCreation = 1
        ''' <summary>
        ''' Mode 2 has a response converter but no request builder, so RequesXmlTransformation
        ''' answers it with the invalid-interface error and never contacts the core system.
        ''' </summary>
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
        ''' <summary>
        ''' Mode 34 has neither a request builder nor a response case, so like mode 2 it ends as an
        ''' invalid interface.
        ''' </summary>
        SecurityHoldingsUpdateRevalReverse = 34
        ParentODCreationReverse = 35
        ChildODlimitCreationReverse = 36
        LinkODtoAccountReverse = 37
        LinkODLimittoBankReverse = 38
        UnauthorizedDebitEntryDelete = 39
        ClientTotalExposure = 40
    End Enum


#Region "T24RequestXML function"

    ''' <summary>
    ''' Drives one request end to end: status update, primary identifier, request construction,
    ''' storage, sending and response storage. It returns the converted response or an error
    ''' document; it throws only when building or storing fails, after logging. Parameter
    ''' strXmlSecureParam is used solely to produce the copy written to the database, and
    ''' strPrimaryIdentifierNodes is handed to the shared helper together with the raw incoming XML.
    ''' </summary>
    Public Function RequesXmlTransformation(ByVal xmlDocIntegraRequest As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer, ByVal strXmlSecureParam As String, ByVal strPrimaryIdentifierNodes As String) As XmlDocument
        Try
            ' A new clsDBUpdate is created on every call, replacing the one the field initialiser
            ' made, so status writes never use an object left from a previous request.
            objclsDBUpdate = New clsDBUpdate
            Dim objclsShared As New clsShared
            ' Status 2 with the Request_ProcessTime column is recorded before any parsing; if
            ' anything later throws, the Catch block does not update the status again, so a failed
            ' request stays at this value.
            objclsDBUpdate.UpdateRequestStatusByReqId(iRequest_Id, 2, "Request_ProcessTime")
            ' The identifier is extracted from the request's InnerXml using the configured node
            ' list; an empty result is not saved, so requests without those nodes leave no
            ' identifier row.
            Dim strPrimaryIdentifier As String = objclsShared.GetRequestPrimaryIdentifier(strPrimaryIdentifierNodes, xmlDocIntegraRequest.InnerXml)
            If strPrimaryIdentifier <> "" Then objclsDBUpdate.SaveRequestPrimaryIdentifier(iRequest_Id, strPrimaryIdentifier)

            '----- Creating XML
            Dim xmlDocT24Request As New XmlDocument
            Dim xmlDocT24Response As New XmlDocument
            Dim xmlNodeBlock As XmlElement
            Dim isValid As Boolean = True
            ' Must come before the first CreateRequestHeaderBockXml call, because the header
            ' builder reads this field rather than taking the id as a parameter.
            iTxnRefNum = iRequest_Id
            ' Every handled mode first builds the header, which appends the Globus root to
            ' xmlDocT24Request and returns its serviceRequest element; the mode's builder then
            ' appends exactly one OFS operation under that element. Builders read incoming values
            ' with GetSingleNodeTextbyNodePath, which throws when a path is missing, so an absent
            ' field aborts the request and lands in the Catch below.
            Select Case iInterface_Mode
                Case Interface_Name.L3Creatation '0
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockL3CreatationXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.BankCreation '1
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockBankCreationXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.AccountBalance '3
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockAccountBalanceXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.AccountHold '4
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockAccountHoldXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, iInterface_Mode)
                Case Interface_Name.AccountHoldModify '26
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockAccountHoldModifyXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, iInterface_Mode)
                Case Interface_Name.AccountUnHold '5
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockAccountUnHoldXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, iInterface_Mode)
                ' A balance transfer uses the multi-entry builder: every CrDr entry in the
                ' incoming document becomes one multi-value group of a single
                ' ALLETO.H.MULTI.ACCOUNTING transaction.
                Case Interface_Name.AccountBalanceTransfer '6
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockAutoAuthorizationEntriesXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, iInterface_Mode)
                Case Interface_Name.SignatureDetails '11
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockSignatureDetailsXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LoanCreationInT24 '12
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLoanCreationInT24Xml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LoanEnquiry '13
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLoanEnquiryXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LoanPrincipalIncrease '14
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLoanPrincipalIncreaseXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LoanPrepayment '15
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLoanPrepaymentXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LoanMaintenance '16
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLoanMaintenanceXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.ParentODCreation '17
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockParentODCreationXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.ChildODlimitCreation '18
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockChildODlimitCreationXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LinkODtoAccount '19
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLinkODtoAccountXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.LinkODLimittoBank '20
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockLinkODLimittoBankXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                ' Mode 21 builds the same ALLETO.MWI.MG.BAL.SNG enquiry on MG.ID as the loan
                ' enquiry, using the same /Data/T24LoanNo field.
                Case Interface_Name.Routine '21
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockRoutineXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.SecurityHoldingsUpdateOnline '22
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockSecurityHoldingsUpdateOnlineXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.SecurityHoldingsUpdateReval '23
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockSecurityHoldingsUpdateRevalXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.AuthorizeTheDebitEntry '24
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockAuthorizeTheDebitEntryXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                Case Interface_Name.UnauthorizedDebitEntry '25
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockUnauthorizedDebitEntryXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                ' Reverse modes share CreateReverseRequestDataBlockXml and differ only in the
                ' application and version literals passed here; most pairs repeat the application
                ' and version used by the matching forward builder, so renaming a version in a
                ' forward builder usually needs the same change in its reverse case.
                Case Interface_Name.LoanCreationInT24Reverse '27
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "MG.MORTGAGE", "ALLETO.MWI.NONREDEM.SNG")
                Case Interface_Name.AccountBalanceTransferReverse '28
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "ALLETO.H.MULTI.ACCOUNTING", "MWI.AUTH.SNG")
                Case Interface_Name.AuthorizeTheDebitEntryReverse '29
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "ALLETO.H.MULTI.ACCOUNTING", "MWI.AUTH.SNG")
                Case Interface_Name.LoanPrincipalIncreaseReverse '30
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "MG", "MWI.PRIN.INCREASE.SNG")
                Case Interface_Name.LoanPrepaymentReverse '31
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "MG.PAYMENT", "ALLETO.MWI.LOAN.PREPAY.SNG")
                Case Interface_Name.LoanMaintenanceReverse '32
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "MG.MORTGAGE", "MAINT.SNG")
                Case Interface_Name.SecurityHoldingsUpdateOnlineReverse '33
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "ALLETO.H.MULTI.ACCOUNTING", "MWI.SEC.ONLINE")
                Case Interface_Name.ParentODCreationReverse '35
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "LIMIT", "MWI.SNG")
                Case Interface_Name.ChildODlimitCreationReverse '36
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "LIMIT", "MWI.CHILD.SNG")
                Case Interface_Name.LinkODtoAccountReverse '37
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "ACCOUNT", "MWI.LIMIT.SNG.SNG")
                Case Interface_Name.LinkODLimittoBankReverse '38
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateReverseRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "ACCOUNT.DEBIT.INT", "ALLETO.MWI.SNG")
                ' Deletion uses ofsTransactionDelete rather than ofsTransactionReverse, with
                ' version MWI.SNG, the same version the unauthorised-entry builder uses for the
                ' record it would remove.
                Case Interface_Name.UnauthorizedDebitEntryDelete '39
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateDeleteRequestDataBlockXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock, "ALLETO.H.MULTI.ACCOUNTING", "MWI.SNG")
                Case Interface_Name.ClientTotalExposure '40
                    xmlNodeBlock = CreateRequestHeaderBockXml(xmlDocT24Request, xmlDocIntegraRequest, iInterface_Mode)
                    CreateRequestDataBlockClientTotalExposureXml(xmlDocT24Request, xmlDocIntegraRequest, xmlNodeBlock)
                ' Any mode without a builder, including 2, 34 and any integer outside the enum,
                ' falls here; no header is built, nothing is stored as the outgoing request and
                ' the core system is not called.
                Case Else
                    isValid = False
            End Select

            '--- Get Response from or send Request to T24
            Dim xmlDocumentT24Request As New XmlDocument
            ' Only valid modes reach the connector; the invalid path still records completion
            ' status and stores the error response below.
            If isValid = True Then
                Dim strReqReplaced As String
                strReqReplaced = xmlDocT24Request.InnerXml
                ' Plain text replace on the serialized request that puts the xsi prefix in front
                ' of schemaLocation; the document actually sent is reloaded from this string, not
                ' taken from xmlDocT24Request.
                strReqReplaced = strReqReplaced.Replace("schemaLocation=", "xsi:schemaLocation=")
                ' The secure-parameter update produces only the copy written to the database; the
                ' string loaded and sent below is strReqReplaced, without that update.
                Dim xmlOutRequest As String = objclsShared.UpdateSecureParamInCoreBankingReq(strReqReplaced, strXmlSecureParam)
                ' The outgoing request is stored with type 2 before sending, so it is on record
                ' even when the connector call fails afterwards.
                objclsDBUpdate.SaveRequestResponseXML(iRequest_Id, 2, xmlOutRequest)
                ' LoadXml re-parses the replaced text, so anything the replace turned into
                ' malformed XML throws here and is logged by the Catch.
                xmlDocumentT24Request.LoadXml(strReqReplaced)
                ' The dispatcher turns connector and conversion failures into error documents
                ' instead of throwing, so completion status is still written for those cases.
                xmlDocT24Response = GetResponseFromT24ByInterfaceName(xmlDocumentT24Request, xmlDocIntegraRequest, iInterface_Mode, iRequest_Id)
            Else
                ' An empty response code plus a custom message longer than two characters makes
                ' GenerateErrorXml use the message verbatim; the root name still comes from the
                ' mode, so an unknown mode such as 99 yields a root named just INT_Response_.
                xmlDocT24Response = GenerateErrorXml(iInterface_Mode, "", "You are calling invalid Interface.")
            End If

            ' Status 3 with Request_CompleteTime and the response stored with type 1 are written
            ' for success, T24 failure and error documents alike, because all of them arrive here
            ' as a document.
            objclsDBUpdate.UpdateRequestStatusByReqId(iRequest_Id, 3, "Request_CompleteTime")
            objclsDBUpdate.SaveRequestResponseXML(iRequest_Id, 1, xmlDocT24Response.InnerXml)
            Return xmlDocT24Response
        Catch ex As Exception
            ' Logs stack trace, VB error number, message and source before rethrowing, so the
            ' caller still sees the failure while the request's stored status remains 2.
            clsWriteErrorLog.WriteLogFilethrd("Error - RequesXmlTransformation: ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the fixed part of every outgoing request: the Globus root with its namespace
    ''' attributes, an ofsmlHeader with ids derived from iTxnRefNum, and a serviceRequest holding
    ''' the securityContext. Because it appends a root element, it must run on an empty document; a
    ''' second call on the same document would fail when a second root is appended. Returns
    ''' serviceRequest so the data-block builder can append its operation there.
    ''' </summary>
    Private Function CreateRequestHeaderBockXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlElement
        Try
            Dim strStaffId As String
            Dim strBranchCode As String
            Dim xmlNodeOFSMLRequest As XmlElement
            Dim xmlNodeServiceRequest As XmlElement
            Dim xmlNodeSecurityContext As XmlElement

            ' The root is appended to the document first, so later DocumentElement.AppendChild
            ' calls in this method attach to Globus.
            xmlNodeOFSMLRequest = xmlDocT24Request.CreateElement("Globus")
            xmlDocT24Request.AppendChild(xmlNodeOFSMLRequest)
            ' Set with the prefixed name; the text replace in RequesXmlTransformation relies on
            ' the serialized form of this attribute, so changing how it is written means
            ' revisiting that replace.
            xmlNodeOFSMLRequest.SetAttribute("xsi:schemaLocation", "http://www.temenos.com/GLOBUS/OFSML/120 ..\xsd\ofsml12.xsd")
            xmlNodeOFSMLRequest.SetAttribute("xmlns", "http://www.temenos.com/GLOBUS/OFSML/120")
            xmlNodeOFSMLRequest.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")


            Dim xmlNodeofsmlHeader As XmlElement = xmlDocT24Request.CreateElement("ofsmlHeader")
            xmlDocT24Request.DocumentElement.AppendChild(xmlNodeofsmlHeader)

            ' Uses the shared field, not a parameter; for a request id of 4521 the generated value
            ' is T240010000004521.
            Dim strGeneratedRequestId As String = GenerateT24RequestId(iTxnRefNum)
            AddXMLNode(xmlDocT24Request, xmlNodeofsmlHeader, "requestId", strGeneratedRequestId)
            ' requestId and correlationId carry the same generated value, so a reply can be tied
            ' back to the stored request by either element.
            AddXMLNode(xmlDocT24Request, xmlNodeofsmlHeader, "correlationId", strGeneratedRequestId)

            xmlNodeServiceRequest = xmlDocT24Request.CreateElement("serviceRequest")
            ' The securityContext element is created with encrypt set to false and receives the
            ' credential and company children below.
            xmlDocT24Request.DocumentElement.AppendChild(xmlNodeServiceRequest)
            xmlNodeSecurityContext = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeServiceRequest, "securityContext", "encrypt", "false")

            ' Reads the company from /Header/CompanyCode beneath the incoming root, so every
            ' incoming request needs a Header element with CompanyCode even for enquiries; a
            ' missing one throws and aborts the request.
            strBranchCode = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Header/CompanyCode")
            ' User name and password come from static parameters of clsStaticParameterT24FENRERIX
            ' and are written as plain element text inside the request document.
            AddXMLNode(xmlDocT24Request, xmlNodeSecurityContext, "userName", clsStaticParameterT24FENRERIX.userNameT24)
            AddXMLNode(xmlDocT24Request, xmlNodeSecurityContext, "password", clsStaticParameterT24FENRERIX.passwordT24)
            AddXMLNode(xmlDocT24Request, xmlNodeSecurityContext, "companycode", strBranchCode)

            Return xmlNodeServiceRequest
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function CreateRequestDataBlockL3CreatationXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strCustomerNo As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria As XmlElement

            strCustomerNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID")

            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.CUST.CREATION.SNG")
            ' The six-argument overload is used with empty text so the operand attribute can be
            ' set; selectionCriteria therefore holds an empty text node followed by the fieldName
            ' and value children.
            xmlNodeSelectionCriteria = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "fieldName", "@ID")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "value", strCustomerNo)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a ALLETO.MWI.ACCT.CREATION.SNG enquiry with two EQ criteria, CUSTOMER.NO from
    ''' /Data/CustID and MWI.CUST.REF from /Data/MwiCustRef; both incoming elements must exist even
    ''' if one is blank.
    ''' </summary>
    Private Function CreateRequestDataBlockBankCreationXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strCustomerNo As String
            Dim strCustomerRef As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria1 As XmlElement
            Dim xmlNodeSelectionCriteria2 As XmlElement

            strCustomerNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID")
            strCustomerRef = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MwiCustRef")

            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.ACCT.CREATION.SNG")
            xmlNodeSelectionCriteria1 = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria1, "fieldName", "CUSTOMER.NO")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria1, "value", strCustomerNo)
            ' The second criterion is a separate selectionCriteria sibling, not a second field
            ' inside the first one.
            xmlNodeSelectionCriteria2 = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria2, "fieldName", "MWI.CUST.REF")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria2, "value", strCustomerRef)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function CreateRequestDataBlockAccountBalanceXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strAccountNo As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria As XmlElement

            strAccountNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")

            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.ACCT.BAL.SNG")
            xmlNodeSelectionCriteria = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "fieldName", "@ID")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "value", strAccountNo)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds an AC.LOCKED.EVENTS input with version MWI.BLOCK.SNG and no transactionId element,
    ''' unlike the modify builder, which names an existing record. Fields sent are ACCOUNT.NUMBER,
    ''' LOCKED.AMOUNT and MWI.ORDER.NO; the reply's first transactionId is returned to the caller as
    ''' RefNo.
    ''' </summary>
    Private Function CreateRequestDataBlockAccountHoldXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement, ByVal iInterface_Mode As Integer) As Boolean
        Try
            Dim strAccountNo As String
            Dim strCustomerNo As String
            Dim strAmount As String
            Dim strRefNo As String
            Dim xmlNodeOFSTransactionInput As XmlElement

            strRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/RefNo")
            ' The customer number is read but never written to the request; the read still throws
            ' if /Data/CustID is absent, so the incoming element stays mandatory.
            strCustomerNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID")
            strAccountNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")
            strAmount = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Amount")

            xmlNodeOFSTransactionInput = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput")
            xmlNodeOFSTransactionInput.SetAttribute("version", "MWI.BLOCK.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "AC.LOCKED.EVENTS")

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strAccountNo, "name", "ACCOUNT.NUMBER")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strAmount, "name", "LOCKED.AMOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strRefNo, "name", "MWI.ORDER.NO")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same application and version as the hold builder, but adds a transactionId from
    ''' /Data/TransactionId that names the record to change, and sends only ACCOUNT.NUMBER and
    ''' LOCKED.AMOUNT without an order number.
    ''' </summary>
    Private Function CreateRequestDataBlockAccountHoldModifyXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement, ByVal iInterface_Mode As Integer) As Boolean
        Try
            Dim strAccountNo As String
            Dim strAmount As String
            Dim strTransactionId As String
            Dim xmlNodeOFSTransactionInput As XmlElement


            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionId")
            strAccountNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")
            strAmount = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Amount")

            xmlNodeOFSTransactionInput = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput")
            xmlNodeOFSTransactionInput.SetAttribute("version", "MWI.BLOCK.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "AC.LOCKED.EVENTS")

            ' transactionId is appended before the field elements, so it precedes them inside
            ' ofsTransactionInput.
            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strTransactionId)
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strAccountNo, "name", "ACCOUNT.NUMBER")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strAmount, "name", "LOCKED.AMOUNT")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds an ofsTransactionReverse on AC.LOCKED.EVENTS with version MWI.BLOCK.REVE.SNG and no
    ''' fields; the record is named by /Data/RefNo, the same element name under which the hold
    ''' converter returns T24's transactionId.
    ''' </summary>
    Private Function CreateRequestDataBlockAccountUnHoldXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement, ByVal iInterface_Mode As Integer) As Boolean
        Try
            Dim strRefNo As String
            Dim xmlNodeReversal As XmlElement
            strRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/RefNo")

            xmlNodeReversal = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionReverse")
            xmlNodeReversal.SetAttribute("application", "AC.LOCKED.EVENTS")
            xmlNodeReversal.SetAttribute("version", "MWI.BLOCK.REVE.SNG")
            xmlNodeReversal.SetAttribute("operation", "PROCESS")
            ' This is the only builder that also sets a function attribute, here equal to the
            ' application name.
            xmlNodeReversal.SetAttribute("function", "AC.LOCKED.EVENTS")

            AddXMLNode(xmlDocT24Request, xmlNodeReversal, "transactionId", strRefNo)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a ALLETO.MWI.SIGNATURE.DETS.SNG enquiry whose criterion is IMAGE.REFERENCE EQ the
    ''' account number, so signatures are looked up by account rather than by customer.
    ''' </summary>
    Private Function CreateRequestDataBlockSignatureDetailsXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strAccountNo As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria As XmlElement

            strAccountNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")
            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.SIGNATURE.DETS.SNG")
            xmlNodeSelectionCriteria = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "fieldName", "IMAGE.REFERENCE")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "value", strAccountNo)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a new MG.MORTGAGE record with version ALLETO.MWI.NONREDEM.SNG and no transactionId.
    ''' It maps 18 incoming elements one to one onto OFS field names, and each lookup throws when
    ''' its element is missing, so all 18 must be present even when empty. The new record's
    ''' transactionId comes back to the caller as ExtLoanNo.
    ''' </summary>
    Private Function CreateRequestDataBlockLoanCreationInT24Xml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim xmlNodeOFSTransactionInput As XmlElement = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput")
            xmlNodeOFSTransactionInput.SetAttribute("version", "ALLETO.MWI.NONREDEM.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "MG.MORTGAGE")

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID"), "name", "CUSTOMER")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Currency"), "name", "CURRENCY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MwiLoanNo"), "name", "MG.MWI.REF")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/PrincipalAmount"), "name", "PRINCIPAL.AMOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ValueDate"), "name", "VALUE.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MaturityDate"), "name", "ORIGINAL.MAT.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestBasis"), "name", "INTEREST.BASIS")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/FixedOrVariable"), "name", "FIXED.VAR.IND")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/DisbursmentAccuntNo"), "name", "DRAWDOWN.ACCOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/PrincipleRepayAccountNo"), "name", "MORTGAGE.ACCOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/IntrestServiceNo"), "name", "INT.LIQ.ACCOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/RepaymentDate"), "name", "REPAYMENT.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/IntRate"), "name", "INTEREST.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MaxIntRate"), "name", "MAX.INT.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestSpread"), "name", "INTEREST.SPREAD")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MinIntRate"), "name", "MIN.INT.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MisAcctOfficer"), "name", "MIS.ACCT.OFFICER")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestKey"), "name", "INTEREST.KEY")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a ALLETO.MWI.MG.BAL.SNG enquiry selecting MG.ID EQ /Data/T24LoanNo; the reply is
    ''' read by T24RespToIntegraResLoanEnquiry.
    ''' </summary>
    Private Function CreateRequestDataBlockLoanEnquiryXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strT24LoanNo As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria As XmlElement

            strT24LoanNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/T24LoanNo")
            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.MG.BAL.SNG")
            xmlNodeSelectionCriteria = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "fieldName", "MG.ID")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "value", strT24LoanNo)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Amends an existing MG record with version MWI.PRIN.INCREASE.SNG. The record is named by
    ''' /Data/ExtLoanNo, the element the creation response uses for T24's id, and /Data/LoanNo is
    ''' sent as MG.MWI.REF alongside PRIN.INCREASE and PRIN.EFF.DATE.
    ''' </summary>
    Private Function CreateRequestDataBlockLoanPrincipalIncreaseXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strTransactionId As String
            Dim strMwiRefNo As String
            Dim strPrinIncreaseAmt As String
            Dim strEffectiveDate As String

            Dim xmlNodeOFSTransactionInput As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ExtLoanNo")
            strMwiRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/LoanNo")
            strPrinIncreaseAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/PrincipleAmount")
            strEffectiveDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/WEFDate")

            ' The four-argument overload sets version at creation; operation and application are
            ' added afterwards, so attribute order in the output is version, operation,
            ' application.
            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MWI.PRIN.INCREASE.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "MG")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strTransactionId)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strMwiRefNo, "name", "MG.MWI.REF")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strPrinIncreaseAmt, "name", "PRIN.INCREASE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strEffectiveDate, "name", "PRIN.EFF.DATE")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Posts an MG.PAYMENT with version ALLETO.MWI.LOAN.PREPAY.SNG against the loan named by
    ''' /Data/ExtLoanNo. It sends six fields: payment amount, transaction type and the charge code,
    ''' currency, amount and account, all copied as given.
    ''' </summary>
    Private Function CreateRequestDataBlockLoanPrepaymentXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strTransactionId As String
            Dim strPaymentAmt As String
            Dim strTxnType As String
            Dim strChargeAcc As String
            Dim strChargeCcy As String
            Dim strChargeCode As String
            Dim strChargeAmt As String

            Dim xmlNodeOFSTransactionInput As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ExtLoanNo")
            strPaymentAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/PaymentAmount")
            strTxnType = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionType")
            strChargeCode = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ChargeCode")
            strChargeCcy = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ChargeCurr")
            strChargeAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ChargeAmount")
            strChargeAcc = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ChargeAccount")

            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "ALLETO.MWI.LOAN.PREPAY.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "MG.PAYMENT")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strTransactionId)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strPaymentAmt, "name", "PAYMENT.AMOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strTxnType, "name", "TRANSACTION.TYPE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strChargeCode, "name", "CHARGE.CODE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strChargeCcy, "name", "CHARGE.CCY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strChargeAmt, "name", "CHARGE.AMOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strChargeAcc, "name", "CHARGE.ACCOUNT")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Amends an MG.MORTGAGE record with version MAINT.SNG, named by /Data/ExtLoanNo, and maps
    ''' twelve incoming elements onto rate, date and account fields. Incoming names are matched
    ''' case-sensitively by XPath, so the request must use exactly /Data/Floorprice and
    ''' /Data/InterestserviceAccount as spelled here.
    ''' </summary>
    Private Function CreateRequestDataBlockLoanMaintenanceXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strTransactionId As String
            Dim strMwiRefNo As String
            Dim strEffectiveDate As String
            Dim strFixOrVariable As String
            Dim strInterestRate As String
            Dim strBenchMarkId As String
            Dim strSpread As String
            Dim strCeilingPrice As String
            Dim strFloorPrice As String
            Dim strResetFrequency As String
            Dim strPrincipleAccount As String
            Dim strInterestserviceAccount As String
            Dim strMaturityDate As String

            Dim xmlNodeOFSTransactionInput As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ExtLoanNo")
            strMwiRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/LoanNo")
            strEffectiveDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/WEFDate")
            strFixOrVariable = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/FixOrVariable")
            strInterestRate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestRate")
            strBenchMarkId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/BenchMarkID")
            strSpread = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Spread")
            strCeilingPrice = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CeilingPrice")
            strFloorPrice = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Floorprice")
            strResetFrequency = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ResetFrequency")
            strPrincipleAccount = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/PrincipleAccount")
            strInterestserviceAccount = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestserviceAccount")
            strMaturityDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MaturityDate")

            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MAINT.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "MG.MORTGAGE")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strTransactionId)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strMwiRefNo, "name", "MG.MWI.REF")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strEffectiveDate, "name", "NEW.INT.EFF.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strFixOrVariable, "name", "NEW.FIX.VAR.IND")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strInterestRate, "name", "NEW.INT.RATE")
            ' BenchMarkID goes to NEW.INT.KEY, while CeilingPrice and FloorPrice go to
            ' MAX.INT.RATE and MIN.INT.RATE, the same field names the creation builder fills from
            ' MaxIntRate and MinIntRate.
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strBenchMarkId, "name", "NEW.INT.KEY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strSpread, "name", "NEW.INT.SPREAD")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strCeilingPrice, "name", "MAX.INT.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strFloorPrice, "name", "MIN.INT.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strResetFrequency, "name", "RATE.FIX.FQY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strPrincipleAccount, "name", "MORTGAGE.ACCOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strInterestserviceAccount, "name", "INT.LIQ.ACCOUNT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strMaturityDate, "name", "ORIGINAL.MAT.DATE")


            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a LIMIT record with version MWI.SNG, named by /Data/TransactionId, with nine fields.
    ''' The review value is read from /Data/ReviewDate but sent as REVIEW.FREQUENCY, MaturityDate is
    ''' sent as EXPIRY.DATE, and LoanNo as MWI.OD.REF.
    ''' </summary>
    Private Function CreateRequestDataBlockParentODCreationXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strTransactionId As String
            Dim strCcy As String
            Dim strApprovalDate As String
            Dim strOfferUntil As String
            Dim strMaturityDate As String
            Dim strReviewDate As String
            Dim strProposalDate As String
            Dim strApprvdAmt As String
            Dim strReleasedAmt As String
            Dim strLoanNo As String


            Dim xmlNodeOFSTransactionInput As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionId")
            strCcy = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Currency")
            strApprovalDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ApprovalDate")
            strOfferUntil = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/OfferedUntil")
            strReviewDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ReviewDate")
            strMaturityDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MaturityDate")
            strProposalDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ProposalDate")
            strApprvdAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ApprovedODAmount")
            strReleasedAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ReleasedODAmount")
            strLoanNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/LoanNo")

            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MWI.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "LIMIT")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strTransactionId)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strCcy, "name", "LIMIT.CURRENCY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strApprovalDate, "name", "APPROVAL.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strOfferUntil, "name", "OFFERED.UNTIL")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strReviewDate, "name", "REVIEW.FREQUENCY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strMaturityDate, "name", "EXPIRY.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strProposalDate, "name", "PROPOSAL.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strApprvdAmt, "name", "ALLETO.APPRVD.AMT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strReleasedAmt, "name", "ALLETO.RELSD.AMT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strLoanNo, "name", "MWI.OD.REF")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Identical to the parent limit builder except for version MWI.CHILD.SNG, so field changes
    ''' made to one usually belong in both.
    ''' </summary>
    Private Function CreateRequestDataBlockChildODlimitCreationXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strTransactionId As String
            Dim strCcy As String
            Dim strApprovalDate As String
            Dim strOfferUntil As String
            Dim strMaturityDate As String
            Dim strReviewDate As String
            Dim strProposalDate As String
            Dim strApprvdAmt As String
            Dim strReleasedAmt As String
            Dim strLoanNo As String


            Dim xmlNodeOFSTransactionInput As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionId")
            strCcy = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Currency")
            strApprovalDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ApprovalDate")
            strOfferUntil = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/OfferedUntil")
            strReviewDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ReviewDate")
            strMaturityDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/MaturityDate")
            strProposalDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ProposalDate")
            strApprvdAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ApprovedODAmount")
            strReleasedAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ReleasedODAmount")
            strLoanNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/LoanNo")

            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MWI.CHILD.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "LIMIT")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strTransactionId)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strCcy, "name", "LIMIT.CURRENCY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strApprovalDate, "name", "APPROVAL.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strOfferUntil, "name", "OFFERED.UNTIL")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strReviewDate, "name", "REVIEW.FREQUENCY")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strMaturityDate, "name", "EXPIRY.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strProposalDate, "name", "PROPOSAL.DATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strApprvdAmt, "name", "ALLETO.APPRVD.AMT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strReleasedAmt, "name", "ALLETO.RELSD.AMT")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strLoanNo, "name", "MWI.OD.REF")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Amends the ACCOUNT record named by /Data/AccountNo with version MWI.LIMIT.SNG, setting only
    ''' LIMIT.REF from /Data/ODRefNo.
    ''' </summary>
    Private Function CreateRequestDataBlockLinkODtoAccountXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strAcctNo As String
            Dim strODRefNo As String

            Dim xmlNodeOFSTransactionInput As XmlElement
            strAcctNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")
            strODRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ODRefNo")

            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MWI.LIMIT.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "ACCOUNT")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strAcctNo)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strODRefNo, "name", "LIMIT.REF")

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Amends the ACCOUNT.DEBIT.INT record keyed by the account number with version
    ''' ALLETO.MWI.SNG and six debit-interest fields. BenchMarkRate goes to DR.BASIC.RATE, Spread
    ''' to DR.MARGIN.RATE, SpreadType to DR.MARGIN.OPER and ODLoanAmount to DR.LIMIT.AMT.
    ''' </summary>
    Private Function CreateRequestDataBlockLinkODLimittoBankXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strAcctNo As String
            Dim strInterestBasis As String
            Dim strInterestRate As String
            Dim strBaseRate As String
            Dim strSpread As String
            Dim strSpreadType As String
            Dim strODLoanAmt As String

            Dim xmlNodeOFSTransactionInput As XmlElement
            strAcctNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")
            strInterestBasis = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestBasis")
            strInterestRate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/InterestRate")
            strBaseRate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/BenchMarkRate")
            strSpread = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Spread")
            strSpreadType = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/SpreadType")
            strODLoanAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/ODLoanAmount")

            xmlNodeOFSTransactionInput = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "ALLETO.MWI.SNG")
            xmlNodeOFSTransactionInput.SetAttribute("operation", "PROCESS")
            xmlNodeOFSTransactionInput.SetAttribute("application", "ACCOUNT.DEBIT.INT")

            AddXMLNode(xmlDocT24Request, xmlNodeOFSTransactionInput, "transactionId", strAcctNo)

            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strInterestBasis, "name", "INTEREST.DAY.BASIS")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strInterestRate, "name", "DR.INT.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strBaseRate, "name", "DR.BASIC.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strSpread, "name", "DR.MARGIN.RATE")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strSpreadType, "name", "DR.MARGIN.OPER")
            AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSTransactionInput, "field", strODLoanAmt, "name", "DR.LIMIT.AMT")
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Produces the same enquiry as CreateRequestDataBlockLoanEnquiryXml: ALLETO.MWI.MG.BAL.SNG
    ''' with MG.ID EQ /Data/T24LoanNo.
    ''' </summary>
    Private Function CreateRequestDataBlockRoutineXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strT24LoanNo As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria As XmlElement

            strT24LoanNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/T24LoanNo")
            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.MG.BAL.SNG")
            xmlNodeSelectionCriteria = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "fieldName", "MG.ID")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "value", strT24LoanNo)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a ALLETO.H.MULTI.ACCOUNTING input with version MWI.SEC.ONLINE. Single-valued fields
    ''' all sit at mv 1, sv 1. A FIELD.NAME of CUSTOMER is then paired with one FIELD.VALUE per
    ''' account number, and those values are numbered by sub-value position.
    ''' </summary>
    Private Function CreateRequestDataBlockSecurityHoldingsUpdateOnlineXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try


            Dim strCurr As String
            Dim strAmt As String
            Dim strAmtFcy As String
            Dim strTxnCode As String
            Dim strOrderRefNo As String
            Dim strAcctNo As String

            strCurr = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Currency")
            strAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Amount")
            strAmtFcy = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AmountFCY")
            strTxnCode = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionCode")
            strOrderRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/RefNo")
            strAcctNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")

            Dim xmlnodeAcctionTag As XmlElement = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MWI.SEC.ONLINE")
            xmlnodeAcctionTag.SetAttribute("operation", "PROCESS")
            xmlnodeAcctionTag.SetAttribute("application", "ALLETO.H.MULTI.ACCOUNTING")

            ' In OFSML the mv and sv attributes give a field's multi-value and sub-value position;
            ' here every field stays in the first multi-value group.
            Dim xmlFieldTag As XmlElement = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strCurr)
            xmlFieldTag.SetAttribute("sv", "1")
            xmlFieldTag.SetAttribute("name", "CURRENCY")
            xmlFieldTag.SetAttribute("mv", "1")

            xmlFieldTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strAmt)
            xmlFieldTag.SetAttribute("sv", "1")
            xmlFieldTag.SetAttribute("name", "AMOUNT.LCY")
            xmlFieldTag.SetAttribute("mv", "1")

            xmlFieldTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strAmtFcy)
            xmlFieldTag.SetAttribute("sv", "1")
            xmlFieldTag.SetAttribute("name", "AMOUNT.FCY")
            xmlFieldTag.SetAttribute("mv", "1")

            xmlFieldTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strTxnCode)
            xmlFieldTag.SetAttribute("sv", "1")
            xmlFieldTag.SetAttribute("name", "TRANSACTION.CODE")
            xmlFieldTag.SetAttribute("mv", "1")

            xmlFieldTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strOrderRefNo)
            xmlFieldTag.SetAttribute("sv", "1")
            xmlFieldTag.SetAttribute("name", "OUR.REFERENCE")
            xmlFieldTag.SetAttribute("mv", "1")

            ' The value CUSTOMER is a literal, not read from the request, and is written as the
            ' text of the FIELD.NAME field.
            xmlFieldTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", "CUSTOMER")
            xmlFieldTag.SetAttribute("sv", "1")
            xmlFieldTag.SetAttribute("name", "FIELD.NAME")
            xmlFieldTag.SetAttribute("mv", "1")

            Dim myArrayList() As String
            ' AccountNo may carry several values separated by @#@: "A1@#@A2" gives two FIELD.VALUE
            ' fields with sv 1 and sv 2. With no separator, including an empty string, the split
            ' yields exactly one element, so one FIELD.VALUE is always written.
            myArrayList = strAcctNo.Split(New String() {"@#@"}, StringSplitOptions.None)

            Dim svCnt As Integer = 1

            ' svCnt counts sub-values from 1 and is converted implicitly to the attribute string.
            For Each key As String In myArrayList
                xmlFieldTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", key)
                xmlFieldTag.SetAttribute("sv", svCnt)
                xmlFieldTag.SetAttribute("name", "FIELD.VALUE")
                xmlFieldTag.SetAttribute("mv", "1")
                svCnt += 1
            Next

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same application as the online update but version MWI.SEC.REVAL, no AMOUNT.FCY, and a single
    ''' FIELD.VALUE holding the whole /Data/AccountNo text without splitting. Its position
    ''' attributes are written as MV and SV in upper case.
    ''' </summary>
    Private Function CreateRequestDataBlockSecurityHoldingsUpdateRevalXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strCurr As String
            Dim strAmt As String
            Dim strTxnCode As String
            Dim strOrderRefNo As String
            Dim strAcctNo As String
            Dim xmlNodeTag As XmlElement

            strCurr = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Currency")
            strAmt = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Amount")
            strTxnCode = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionCode")
            strOrderRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/RefNo")
            strAcctNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/AccountNo")

            Dim xmlnodeAcctionTag As XmlElement = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput", "version", "MWI.SEC.REVAL")
            xmlnodeAcctionTag.SetAttribute("operation", "PROCESS")
            xmlnodeAcctionTag.SetAttribute("application", "ALLETO.H.MULTI.ACCOUNTING")

            xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strCurr)
            xmlNodeTag.SetAttribute("MV", "1")
            xmlNodeTag.SetAttribute("name", "CURRENCY")
            xmlNodeTag.SetAttribute("SV", "1")

            xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strAmt)
            xmlNodeTag.SetAttribute("MV", "1")
            xmlNodeTag.SetAttribute("name", "AMOUNT.LCY")
            xmlNodeTag.SetAttribute("SV", "1")

            xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strTxnCode)
            xmlNodeTag.SetAttribute("MV", "1")
            xmlNodeTag.SetAttribute("name", "TRANSACTION.CODE")
            xmlNodeTag.SetAttribute("SV", "1")

            xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strOrderRefNo)
            xmlNodeTag.SetAttribute("MV", "1")
            xmlNodeTag.SetAttribute("name", "OUR.REFERENCE")
            xmlNodeTag.SetAttribute("SV", "1")

            xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", "CUSTOMER")
            xmlNodeTag.SetAttribute("MV", "1")
            xmlNodeTag.SetAttribute("name", "FIELD.NAME")
            xmlNodeTag.SetAttribute("SV", "1")

            xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "field", strAcctNo)
            xmlNodeTag.SetAttribute("MV", "1")
            xmlNodeTag.SetAttribute("name", "FIELD.VALUE")
            xmlNodeTag.SetAttribute("SV", "1")


            Return (True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds an ofsTransactionAuthorise on ALLETO.H.MULTI.ACCOUNTING with version MWI.AUTH.SNG
    ''' for the record named by /Data/TransactionId; no fields are sent.
    ''' </summary>
    Private Function CreateRequestDataBlockAuthorizeTheDebitEntryXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strOrderRefNo As String

            strOrderRefNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionId")

            Dim xmlnodeAcctionTag As XmlElement = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionAuthorise", "version", "MWI.AUTH.SNG")
            xmlnodeAcctionTag.SetAttribute("operation", "PROCESS")
            xmlnodeAcctionTag.SetAttribute("application", "ALLETO.H.MULTI.ACCOUNTING")

            AddXMLNode(xmlDocT24Request, xmlnodeAcctionTag, "transactionId", strOrderRefNo)

            Return (True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds one ALLETO.H.MULTI.ACCOUNTING input with version MWI.AUTH.SNG that carries every
    ''' CrDr entry of the incoming request as a multi-value group. Each entry writes 15 fields with
    ''' mv equal to the entry's 1-based position and sv 1, so two entries give 30 field elements.
    ''' With no CrDr entries the ofsTransactionInput is sent with no fields at all.
    ''' </summary>
    Private Function CreateRequestDataBlockAutoAuthorizationEntriesXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement, ByVal iInterface_Mode As Integer) As Boolean
        Try
            Dim strCustomerNo As String
            Dim strBookingDate As String
            Dim mvCnt As Integer
            Dim strRefId As String
            Dim strSettlementDate As String
            Dim strTxnCode As String
            Dim xmlDBTAutoAuth As XmlElement
            Dim nodeListDBT As XmlNodeList
            Dim strAmount As String
            Dim strAmountFCY As String
            Dim strVAT As String
            Dim strAcctNo As String
            Dim strTxncd As String

            Dim strCurrency As String
            Dim strProductCategory As String
            Dim strAcctOfficer As String
            Dim strNarration As String
            Dim pLCategory As String
            Dim exchangeRate As String
            Dim strCrDr As String

            Dim xmlNodeTag As XmlElement
            Dim node As XmlNode

            ' These request-level values are read once and repeated in every entry: customer,
            ' booking date, settlement date as VALUE.DATE, and Orderno as OUR.REFERENCE. TxnCode
            ' is read but not sent, yet must still exist in the request.
            strCustomerNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID")
            strRefId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Orderno")
            strSettlementDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/settlementdate")
            strTxnCode = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TxnCode")
            strBookingDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/BookingDate")

            xmlDBTAutoAuth = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput")
            xmlDBTAutoAuth.SetAttribute("version", "MWI.AUTH.SNG")
            xmlDBTAutoAuth.SetAttribute("operation", "PROCESS")
            xmlDBTAutoAuth.SetAttribute("application", "ALLETO.H.MULTI.ACCOUNTING")

            ' GetElementsByTagName finds CrDr elements at any depth in document order, and that
            ' order fixes each entry's mv number.
            nodeListDBT = xmlComeFromIntegra.GetElementsByTagName("CrDr")

            mvCnt = 0

            For Each node In nodeListDBT
                ' Incremented before use, so the first entry gets mv 1.
                mvCnt = mvCnt + 1
                strAmount = ""
                ' Item returns Nothing for a missing child, and reading InnerText then throws;
                ' every CrDr must therefore contain TxnAmount, TxnAmountFCY, AccountNo,
                ' TransactionCode, ExchRate, Narration, PlCategory, ProductCategory,
                ' AccountOfficer, Type and TxnCurr.
                strAmountFCY = node.Item("TxnAmountFCY").InnerText
                strAcctNo = node.Item("AccountNo").InnerText
                strTxncd = node.Item("TransactionCode").InnerText


                strVAT = ""
                exchangeRate = node.Item("ExchRate").InnerText
                strNarration = node.Item("Narration").InnerText
                pLCategory = node.Item("PlCategory").InnerText
                strProductCategory = node.Item("ProductCategory").InnerText
                strAcctOfficer = node.Item("AccountOfficer").InnerText
                strCrDr = node.Item("Type").InnerText

                ' Type is compared case-sensitively, so only Dr marks a debit; any other value is
                ' copied as a credit with the amounts unchanged.
                If strCrDr = "Dr" Then
                    ' A debit amount is negated by prefixing a minus sign. Example: TxnAmount
                    ' 250.00 becomes -250.00. If TxnAmount is blank or trims to 0, AMOUNT.LCY
                    ' stays empty because strAmount starts as "". The test is textual, so 0.00 is
                    ' not treated as zero and becomes -0.00.
                    If node.Item("TxnAmount").InnerText.Trim.Length > 0 And node.Item("TxnAmount").InnerText.Trim <> "0" Then
                        strAmount = "-" & node.Item("TxnAmount").InnerText
                    End If

                    ' The foreign amount starts as the raw text, so a debit FCY of 0 or blank is
                    ' sent as given rather than emptied, unlike the local amount above.
                    If node.Item("TxnAmountFCY").InnerText.Trim.Length > 0 And node.Item("TxnAmountFCY").InnerText.Trim <> "0" Then
                        strAmountFCY = "-" & node.Item("TxnAmountFCY").InnerText
                    End If
                Else
                    ' For credits both amounts are sent exactly as received.
                    strAmount = node.Item("TxnAmount").InnerText
                    strAmountFCY = node.Item("TxnAmountFCY").InnerText
                End If

                strCurrency = node.Item("TxnCurr").InnerText
                strAcctNo = node.Item("AccountNo").InnerText

                'PlCategory
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", pLCategory)
                ' sv is fixed at 1 for every field in this loop; only mv changes, which places all
                ' fields of one CrDr entry in the same multi-value group.
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "PL.CATEGORY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'AmountLcy
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAmount)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "AMOUNT.LCY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'AmountFCY
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAmountFCY)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "AMOUNT.FCY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'ExchangeRate
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", exchangeRate)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "EXCHANGE.RATE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'BookingDate
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strBookingDate)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "BOOKING.DATE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'ValueDate
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strSettlementDate)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "VALUE.DATE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'Narrative
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strNarration)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "NARRATIVE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'transactionCode
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strTxncd)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "TRANSACTION.CODE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'accountNumber
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAcctNo)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "ACCOUNT.NUMBER")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'customerId
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strCustomerNo)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "CUSTOMER")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'Currency
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strCurrency)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "CURRENCY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'orderRefNo
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strRefId)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "OUR.REFERENCE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'productCat
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strProductCategory)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "PRODUCT.CATEGORY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'Account Officer
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAcctOfficer)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "ACCOUNT.OFFICER")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                ' FORCE.POST is written as an empty element through the overload without text,
                ' once per entry.
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field")
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "FORCE.POST")
                xmlNodeTag.SetAttribute("mv", mvCnt)
            Next

            Return (True)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same construction as the balance-transfer builder, entry for entry, except that the version
    ''' is MWI.SNG; changes to the field list or the sign rules usually belong in both methods.
    ''' </summary>
    Private Function CreateRequestDataBlockUnauthorizedDebitEntryXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strCustomerNo As String
            Dim strBookingDate As String
            Dim mvCnt As Integer
            Dim strRefId As String
            Dim strSettlementDate As String
            Dim strTxnCode As String
            Dim xmlDBTAutoAuth As XmlElement
            Dim nodeListDBT As XmlNodeList
            Dim strAmount As String
            Dim strAmountFCY As String
            Dim strVAT As String
            Dim strAcctNo As String
            Dim strTxncd As String

            Dim strCurrency As String
            Dim strProductCategory As String
            Dim strAcctOfficer As String
            Dim strNarration As String
            Dim pLCategory As String
            Dim exchangeRate As String
            Dim strCrDr As String

            Dim xmlNodeTag As XmlElement
            Dim node As XmlNode

            strCustomerNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID")
            strRefId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/Orderno")
            strSettlementDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/settlementdate")
            strTxnCode = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TxnCode")
            strBookingDate = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/BookingDate")

            xmlDBTAutoAuth = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionInput")
            xmlDBTAutoAuth.SetAttribute("version", "MWI.SNG")
            xmlDBTAutoAuth.SetAttribute("operation", "PROCESS")
            xmlDBTAutoAuth.SetAttribute("application", "ALLETO.H.MULTI.ACCOUNTING")

            nodeListDBT = xmlComeFromIntegra.GetElementsByTagName("CrDr")

            mvCnt = 0

            For Each node In nodeListDBT
                mvCnt = mvCnt + 1
                strAmount = ""
                strAmountFCY = node.Item("TxnAmountFCY").InnerText
                strAcctNo = node.Item("AccountNo").InnerText
                strTxncd = node.Item("TransactionCode").InnerText


                strVAT = ""
                exchangeRate = node.Item("ExchRate").InnerText
                strNarration = node.Item("Narration").InnerText
                pLCategory = node.Item("PlCategory").InnerText
                strProductCategory = node.Item("ProductCategory").InnerText
                strAcctOfficer = node.Item("AccountOfficer").InnerText
                strCrDr = node.Item("Type").InnerText

                ' Same Dr handling as the balance-transfer builder: a non-blank, non-0 TxnAmount
                ' gets a leading minus, otherwise AMOUNT.LCY stays empty, while AMOUNT.FCY keeps
                ' its raw text unless it too is non-blank and non-0.
                If strCrDr = "Dr" Then
                    If node.Item("TxnAmount").InnerText.Trim.Length > 0 And node.Item("TxnAmount").InnerText.Trim <> "0" Then
                        strAmount = "-" & node.Item("TxnAmount").InnerText
                    End If

                    If node.Item("TxnAmountFCY").InnerText.Trim.Length > 0 And node.Item("TxnAmountFCY").InnerText.Trim <> "0" Then
                        strAmountFCY = "-" & node.Item("TxnAmountFCY").InnerText
                    End If
                Else
                    strAmount = node.Item("TxnAmount").InnerText
                    strAmountFCY = node.Item("TxnAmountFCY").InnerText
                End If

                strCurrency = node.Item("TxnCurr").InnerText
                strAcctNo = node.Item("AccountNo").InnerText

                'PlCategory
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", pLCategory)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "PL.CATEGORY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'AmountLcy
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAmount)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "AMOUNT.LCY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'AmountFCY
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAmountFCY)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "AMOUNT.FCY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'ExchangeRate
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", exchangeRate)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "EXCHANGE.RATE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'BookingDate
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strBookingDate)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "BOOKING.DATE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'ValueDate
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strSettlementDate)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "VALUE.DATE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'Narrative
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strNarration)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "NARRATIVE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'transactionCode
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strTxncd)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "TRANSACTION.CODE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'accountNumber
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAcctNo)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "ACCOUNT.NUMBER")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'customerId
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strCustomerNo)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "CUSTOMER")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'Currency
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strCurrency)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "CURRENCY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'orderRefNo
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strRefId)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "OUR.REFERENCE")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'productCat
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strProductCategory)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "PRODUCT.CATEGORY")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                'Account Officer
                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field", strAcctOfficer)
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "ACCOUNT.OFFICER")
                xmlNodeTag.SetAttribute("mv", mvCnt)

                xmlNodeTag = AddXMLNode(xmlDocT24Request, xmlDBTAutoAuth, "field")
                xmlNodeTag.SetAttribute("sv", "1")
                xmlNodeTag.SetAttribute("name", "FORCE.POST")
                xmlNodeTag.SetAttribute("mv", mvCnt)
            Next

            Return (True)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds a ALLETO.MWI.CUST.POSITION.SNG enquiry with CUSTOMER.ID EQ /Data/CustID; the reply
    ''' may hold several records, which the converter lists one by one.
    ''' </summary>
    Private Function CreateRequestDataBlockClientTotalExposureXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement) As Boolean
        Try
            Dim strCustId As String
            Dim xmlNodeOFSStandardEnquiry As XmlElement
            Dim xmlNodeSelectionCriteria As XmlElement

            strCustId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustID")
            xmlNodeOFSStandardEnquiry = AddXMLNodeWithAttribute(xmlDocT24Request, rootNodeserviceRequest, "ofsStandardEnquiry", "name", "ALLETO.MWI.CUST.POSITION.SNG")
            xmlNodeSelectionCriteria = AddXMLNodeWithAttribute(xmlDocT24Request, xmlNodeOFSStandardEnquiry, "selectionCriteria", "", "operand", "EQ")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "fieldName", "CUSTOMER.ID")
            AddXMLNode(xmlDocT24Request, xmlNodeSelectionCriteria, "value", strCustId)


            Return (True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds an ofsTransactionReverse for the record named by /Data/TransactionId, with
    ''' application and version supplied by the caller's case; no fields are sent.
    ''' </summary>
    Private Function CreateReverseRequestDataBlockXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement, ByVal strApplicationName As String, ByVal strVersion As String) As Boolean
        Try
            Dim strTransactionId As String
            Dim xmlNodeReversal As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionId")

            xmlNodeReversal = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionReverse")
            xmlNodeReversal.SetAttribute("version", strVersion)
            xmlNodeReversal.SetAttribute("operation", "PROCESS")
            xmlNodeReversal.SetAttribute("application", strApplicationName)

            AddXMLNode(xmlDocT24Request, xmlNodeReversal, "transactionId", strTransactionId)
            Return (True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the reverse builder but with the ofsTransactionDelete element, again naming
    ''' the record only by /Data/TransactionId.
    ''' </summary>
    Private Function CreateDeleteRequestDataBlockXml(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal rootNodeserviceRequest As XmlElement, ByVal strApplicationName As String, ByVal strVersion As String) As Boolean
        Try
            Dim strTransactionId As String
            Dim xmlNodeReversal As XmlElement
            strTransactionId = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionId")

            xmlNodeReversal = AddXMLNode(xmlDocT24Request, rootNodeserviceRequest, "ofsTransactionDelete")
            xmlNodeReversal.SetAttribute("version", strVersion)
            xmlNodeReversal.SetAttribute("operation", "PROCESS")
            xmlNodeReversal.SetAttribute("application", strApplicationName)

            AddXMLNode(xmlDocT24Request, xmlNodeReversal, "transactionId", strTransactionId)
            Return (True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "T24 Response to Integra XML function"

    ''' <summary>
    ''' Calls the connector for the mode and picks that mode's converter. Every mode
    ''' RequesXmlTransformation builds has a case here; any other mode returns an empty document
    ''' without contacting the connector.
    ''' </summary>
    Private Function GetResponseFromT24ByInterfaceName(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer) As XmlDocument
        Dim xmlDocT24Response As New XmlDocument
        Dim xmlDocResponseForIntegra As New XmlDocument
        Dim objclsT24Connector As New clsT24Connector
        Try
            ' Every case makes the same connector call with the same four arguments; only the
            ' converter differs, so the connector call could be moved ahead of the Select without
            ' changing which reply each converter sees.
            Select Case iInterface_Mode
                Case Interface_Name.L3Creatation '0
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResL3Creatation(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.BankCreation '1
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResBankCreation(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.Currency '2
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResCurrency(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AccountBalance '3
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResAccountBalance(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AccountHold '4
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResAccountHold(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AccountHoldModify '26
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResAccountHoldModify(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AccountUnHold '5
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResAccountUnHold(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AccountBalanceTransfer '6
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResAutoAuthorizationEntries(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.SignatureDetails '11
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResSignatureDetails(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanCreationInT24 '12
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLoanCreationInT24(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanEnquiry '13
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLoanEnquiry(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanPrincipalIncrease '14
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLoanPrincipalIncrease(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanPrepayment '15
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLoanPrepayment(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanMaintenance '16
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLoanMaintenance(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.ParentODCreation '17
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResParentODCreation(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.ChildODlimitCreation '18
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResChildODlimitCreation(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LinkODtoAccount '19
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLinkODtoAccount(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LinkODLimittoBank '20
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResLinkODLimittoBank(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.Routine '21
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResRoutine(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.SecurityHoldingsUpdateOnline '22
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResSecurityHoldingsUpdateOnline(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.SecurityHoldingsUpdateReval '23
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResSecurityHoldingsUpdateReval(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AuthorizeTheDebitEntry '24
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResAuthorizeTheDebitEntry(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.UnauthorizedDebitEntry '25
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    ' The unauthorised entry and every reverse and delete mode share the converter
                    ' that returns the reply's first transactionId as TransactionId.
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanCreationInT24Reverse '27
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AccountBalanceTransferReverse '28
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.AuthorizeTheDebitEntryReverse '29
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanPrincipalIncreaseReverse '30
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanPrepaymentReverse '31
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LoanMaintenanceReverse '32
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.SecurityHoldingsUpdateOnlineReverse '33
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.ParentODCreationReverse '35
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.ChildODlimitCreationReverse '36
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LinkODtoAccountReverse '37
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LinkODLimittoBankReverse '38
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.UnauthorizedDebitEntryDelete '39
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.ClientTotalExposure '40
                    xmlDocT24Response = objclsT24Connector.GetT24Response(xmlDocT24Request, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocResponseForIntegra = T24RespToIntegraResClientTotalExposure(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)

            End Select
            ' Converters catch their own failures inside their Try blocks, so in most cases an
            ' exception reaching the handlers below comes from the connector or from code a
            ' converter runs before its Try.
            Return xmlDocResponseForIntegra
        Catch ex As T24Connector.T24ConnectorException
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeCommunicationFailed, ex.InnerException.Message)
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeCommunicationFailed)
        End Try
    End Function

    ''' <summary>
    ''' Converts a customer enquiry reply into one Data element. On success it holds basic customer
    ''' fields plus an ExtendedData block of further columns; on failure it holds Status F and the
    ''' extracted error text. Values are located by label position among all column elements in the
    ''' reply, so with several records only the first record's columns line up with the labels.
    ''' </summary>
    Private Function T24RespToIntegraResL3Creatation(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim xmlOFSResponseNode As XmlNodeList
        Dim CustomerNode As XmlNodeList
        Dim xmlCustomerNodeList As XmlNodeList
        ' The label list and column list are built before the Try, so a failure here, such as an
        ' enquiryColumn without a label attribute, escapes to the dispatcher and is reported with
        ' the communication-failed code rather than the transformation code.
        xmlOFSResponseNode = xmlDocT24Response.GetElementsByTagName("enquiryColumn")
        xmlCustomerNodeList = xmlDocT24Response.GetElementsByTagName("column")
        Dim arrayListEnquiryColumn As ArrayList
        arrayListEnquiryColumn = ArrayListForenquiryColumn(xmlOFSResponseNode)
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement

            Dim strErrorDesc As String
            Dim strResponseStatus As Char
            Dim strXMLRoot As String
            Dim strArrayNameWords() As String

            Dim strCustomerNo As String
            Dim strBankCBSCustomerCode As String
            Dim strSalutation As String
            Dim strCustomerName As String
            Dim strCustName As String
            Dim strSurName As String
            Dim strAcShortName As String
            Dim strCustGender As String
            Dim strDOB As String
            Dim strPPNum As String
            Dim strIDNum As String
            Dim strPPExpDate As String
            Dim strNationality As String
            Dim strAddress1 As String
            Dim strAddress2 As String
            Dim strAddress3 As String
            Dim strAddress4 As String
            Dim strAddress5 As String
            Dim strCountry As String
            Dim strVisaNo As String
            Dim strVisaExpDate As String
            Dim strMaritalStatus As String
            Dim strMobileNo As String
            Dim strEmailId As String
            Dim strResidence As String
            Dim strInvestorType As String
            Dim strTarget As String
            Dim strStatementMode As String
            Dim strStaffNonStaff As String
            Dim strOverseasAddr As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "Yes")
            Dim senderNodedata As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")

            strErrorDesc = ""
            ' For mode 0, success depends on the enquiry's status attribute being OK (see
            ' GetStatusT24Response), not merely on the absence of fault elements.
            strResponseStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strResponseStatus = "S" Then
                ' FindMyAttributeValue throws when a label is missing, so every label requested in
                ' this branch must appear in a successful reply; otherwise the whole response
                ' becomes the transformation error document.
                strCustomerNo = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "CUSTOMER.ID")
                strBankCBSCustomerCode = ""
                strSalutation = ""
                strCustomerName = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "FULL NAME")
                ' The full name is split on single spaces only to count words; surname and given
                ' names are then cut from the original string.
                strArrayNameWords = strCustomerName.Trim.Split(" ")
                strCustName = strCustomerName
                strSurName = ""
                ' Example: "AAA BBB CCC" gives SurName " CCC" from the last space onward and
                ' CustName "AAA BBB" (both trimmed when written). A one-word name keeps everything
                ' in CustName and leaves SurName empty.
                If strArrayNameWords.Count > 1 Then
                    strSurName = strCustomerName.Substring(strCustomerName.LastIndexOf(" "))
                    ' Replace removes every occurrence of the surname text, not only the last one,
                    ' so a name in which the same space-prefixed word appears twice loses both.
                    strCustName = strCustomerName.Replace(strSurName, "")
                End If
                strAcShortName = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "SHORT.NAME")
                strCustGender = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "GENDER")
                strDOB = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "DOB")
                strPPNum = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "PASSPORT.NO")
                strIDNum = ""
                strPPExpDate = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "PP.EXPIRY.DATE")
                strNationality = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "NATIONALITY")
                strAddress1 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ADDRESS1")
                strAddress2 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ADDRESS2")
                strAddress3 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ADDRESS3")
                strAddress4 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ADDRESS4")
                strAddress5 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ADDRESS5")
                strCountry = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "COUNTRY")

                ' BranchCode, Salutation and IDNum are written as empty elements because their
                ' values are fixed to "" above.
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "CustID", strCustomerNo)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "BranchCode", strBankCBSCustomerCode)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Salutation", strSalutation)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "CustName", strCustName.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "SurName", strSurName.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "AcShortName", strAcShortName)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Gender", strCustGender)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "DateofBirth", strDOB)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "PPNum", strPPNum)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "IDNum", strIDNum)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "PPExpDate", strPPExpDate)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Nationality", strNationality)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Address1", strAddress1)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Address2", strAddress2)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Address3", strAddress3)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Address4", strAddress4)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Address5", strAddress5)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Country", strCountry)

                ' ExtendedData here is a child of Data, while the Header's ExtendedData child is
                ' set to Yes to signal that this block is present.
                Dim extendNode As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "ExtendedData")
                strVisaNo = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "VISA.NO")
                strVisaExpDate = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "VISA.EXP.DATE")
                strMaritalStatus = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "MARITAL.STATUS")
                strMobileNo = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "MOBILE.NO")
                strEmailId = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "EMAIL.ID")
                strResidence = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "RESIDENCE")
                strInvestorType = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "INVESTOR.TYPE")
                strTarget = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "TARGET")
                strStatementMode = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "STATEMENT.MODE")
                strStaffNonStaff = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "STAFF.NONSTAFF")
                strOverseasAddr = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "OVERSEAS.ADDR")

                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "VisaNo", strVisaNo)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "VisaExpDate", strVisaExpDate)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "MaritalStatus", strMaritalStatus)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "MobileNo", strMobileNo)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "EmailId", strEmailId)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "Residence", strResidence)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "InvestorType", strInvestorType)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "Target", strTarget)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "StatementMode", strStatementMode)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "StaffNonStaff", strStaffNonStaff)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "OverseasAddr", strOverseasAddr)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "ErrorDesc", strErrorDesc)
            End If

            Return xmlDocFinalResToIntegra
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
    End Function

    ''' <summary>
    ''' Converts an account-list enquiry reply. On success it writes one Data element per
    ''' enquiryRecord, each with Status S, account fields and an ExtendedData block; on failure it
    ''' writes a single Data with Status F. A successful reply with no records therefore produces a
    ''' response with a Header and no Data at all.
    ''' </summary>
    Private Function T24RespToIntegraResBankCreation(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim rootNodeForStatus As XmlElement
        Dim node As XmlElement
        Dim strXMLRoot As String
        Dim size As Int32
        Dim xmlOFSResponseNode As XmlNodeList
        Dim xmlCustomerNodeList As XmlNodeList
        Dim arrayListEnquiryColumn As ArrayList
        Dim xmlCustomerNodeElement As XmlElement
        Dim detailsAcctDetails As XmlElement
        Dim strArrayJoint() As String
        Dim arrayCustInfo() As String
        Dim arrOd5() As Char
        Dim arrBranchCustId() As String
        xmlOFSResponseNode = xmlDocT24Response.GetElementsByTagName("enquiryColumn")

        arrayListEnquiryColumn = ArrayListForenquiryColumn(xmlOFSResponseNode)
        Try
            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "Yes")
            Dim strErrorDesc As String
            Dim responseStatus As Char
            strErrorDesc = ""

            responseStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If responseStatus = "S" Then

                Dim customerNodeList As XmlNodeList
                ' Records are taken from anywhere in the reply in document order, so the output
                ' Data elements follow the order of accounts in the reply.
                customerNodeList = xmlDocT24Response.GetElementsByTagName("enquiryRecord")
                For Each node In customerNodeList
                    ' Columns are read per record here, so label positions line up within each
                    ' record, unlike the customer converter, which indexes the whole reply.
                    xmlCustomerNodeList = node.GetElementsByTagName("column")
                    '----------------------------------------------
                    Dim strBankCBSCustomerCode As String
                    Dim strClientName As String
                    Dim strAcType As String
                    Dim strCurrency As String
                    Dim strIsPrimary As String
                    Dim strBankPOA As String
                    Dim strAccountBalance As String

                    detailsAcctDetails = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
                    strBankPOA = ""

                    strBankCBSCustomerCode = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ACCOUNT.NUMBER")
                    strClientName = ""
                    strAcType = ""

                    Dim strBankNameValue As String
                    ' AcType is the second hyphen-separated part of the BANK NAME column:
                    ' "ABC-SAVINGS" gives SAVINGS, "A-B-C" gives B, and a value without a hyphen
                    ' leaves AcType empty.
                    strBankNameValue = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "BANK NAME")
                    arrBranchCustId = strBankNameValue.Split("-")
                    If (arrBranchCustId.Count > 1) Then
                        strAcType = arrBranchCustId(1)
                    End If

                    strCurrency = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "CURRENCY")
                    strAccountBalance = ""
                    strIsPrimary = ""

                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "Status", "S")
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "ErrorDesc", strErrorDesc)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "AccountNo", strBankCBSCustomerCode)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "ClientName", strClientName)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "AcType", strAcType)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "Currency", strCurrency)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "BankPOA", strBankPOA)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "AccountBalance", strAccountBalance)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "IsPrimary", strIsPrimary)


                    Dim extendNode As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "ExtendedData")
                    Dim strCustomerID As String
                    Dim strBankName As String
                    Dim strBankBranch As String
                    Dim strJointCust1 As String
                    Dim strJointCust2 As String
                    Dim strJointCust3 As String

                    strCustomerID = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "CUSTOMER.ID")
                    ' The unsplit BANK NAME text is also returned as BankName in ExtendedData.
                    strBankName = strBankNameValue
                    strBankBranch = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "BANK BRANCH")
                    strJointCust1 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "JOINT.CUSTOMER1")
                    strJointCust2 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "JOINT.CUSTOMER2")
                    strJointCust3 = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "JOINT.CUSTOMER3")


                    AddXMLNode(xmlDocFinalResToIntegra, extendNode, "CustomerID", strCustomerID)
                    AddXMLNode(xmlDocFinalResToIntegra, extendNode, "BankName", strBankName)
                    AddXMLNode(xmlDocFinalResToIntegra, extendNode, "BankBranch", strBankBranch)
                    AddXMLNode(xmlDocFinalResToIntegra, extendNode, "JointCustomer1", strJointCust1)
                    AddXMLNode(xmlDocFinalResToIntegra, extendNode, "JointCustomer2", strJointCust2)
                    AddXMLNode(xmlDocFinalResToIntegra, extendNode, "JointCustomer3", strJointCust3)
                Next

            Else
                ' On failure exactly one Data element is written, carrying the status and error
                ' text.
                detailsAcctDetails = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsAcctDetails, "ErrorDesc", strErrorDesc)
            End If

            Return xmlDocFinalResToIntegra
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
    End Function

    ''' <summary>
    ''' Converts a rate reply into a single Rate value. The Header has no ExtendedData child, and a
    ''' transaction type other than B or S yields Rate 0.
    ''' </summary>
    Private Function T24RespToIntegraResCurrency(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocIntegraRes As New XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim strXMLRoot As String
        Try
            Dim senderNode As XmlElement
            Dim senderNodeheader As XmlElement
            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            senderNode = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(senderNode)
            senderNodeheader = AddXMLNode(xmlDocFinalResToIntegra, senderNode, "Header", "")
            Dim senderNodedata As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, senderNode, "Data", "")
            Dim strErrorDesc As String
            Dim response As Char
            strErrorDesc = ""

            response = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)

            Dim ratenodes As XmlNodeList
            Dim staffExchangeRate As String
            Dim strFirstRate As String
            Dim strSecondRate As String
            If response = "S" Then
                ' The absolute path expects a Reply root with at least two DataBlock/EXRATE/Data
                ' records; with fewer, Item(1) is Nothing, reading it throws, and the Catch
                ' returns the transformation error.
                ratenodes = xmlDocT24Response.SelectNodes("/Reply/DataBlock/EXRATE/Data")
                staffExchangeRate = "0"
                Dim strTransactionType As String
                strTransactionType = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/TransactionType")
                ' For type B the rate is the first record's StaffSellRate divided by the second
                ' record's StaffBuyRate; for type S it is the first StaffBuyRate divided by the
                ' second StaffSellRate. Example: 120 and 100 give 1.2. The comparison uppercases
                ' the type, so b and s also match.
                If strTransactionType.ToUpper = "B" Then

                    strFirstRate = ratenodes.Item(0)("StaffSellRate").InnerText
                    strSecondRate = ratenodes.Item(1)("StaffBuyRate").InnerText
                    staffExchangeRate = Convert.ToDouble(strFirstRate.Trim) / Convert.ToDouble(strSecondRate.Trim)
                ElseIf strTransactionType.ToUpper = "S" Then

                    strFirstRate = ratenodes.Item(0)("StaffBuyRate").InnerText
                    strSecondRate = ratenodes.Item(1)("StaffSellRate").InnerText
                    staffExchangeRate = Convert.ToDouble(strFirstRate.Trim) / Convert.ToDouble(strSecondRate.Trim)

                End If

                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Rate", staffExchangeRate)

            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, senderNodedata, "ErrorDesc", strErrorDesc)
            End If

        Catch ex As Exception
            ' Assigning to the function name and then using Exit Function returns the error
            ' document; the final Return below is skipped.
            T24RespToIntegraResCurrency = GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
            Exit Function
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Converts an account balance enquiry into one Data element with basic balance fields and an
    ''' ExtendedData block. As in the customer converter, columns are indexed across the whole
    ''' reply, so values come from the first record.
    ''' </summary>
    Private Function T24RespToIntegraResAccountBalance(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim xmlOFSResponseNode As XmlNodeList
        Dim xmlCustomerNodeList As XmlNodeList
        xmlOFSResponseNode = xmlDocT24Response.GetElementsByTagName("enquiryColumn")
        xmlCustomerNodeList = xmlDocT24Response.GetElementsByTagName("column")
        Dim arrayListEnquiryColumn As ArrayList
        arrayListEnquiryColumn = ArrayListForenquiryColumn(xmlOFSResponseNode)
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim subscriber As XmlElement
            Dim responseStatus As Char
            Dim strXMLRoot As String
            Dim strErrorDesc As String
            Dim size As Int32

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "Yes")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")

            strErrorDesc = ""
            responseStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If responseStatus = "S" Then

                Dim strCustomerNo As String
                Dim strBankCBSCustomerCode As String
                Dim strCurrency As String
                Dim strFreeBalance As String
                Dim strAccountUsable As String


                ' The customer id is copied from the incoming request, not from the reply, using
                ' the path /Data/CustId; XPath is case-sensitive, so a request carrying CustID
                ' throws here and yields the transformation error.
                strCustomerNo = GetSingleNodeTextbyNodePath(xmlComeFromIntegra, "/Data/CustId")

                ' Labels must match the reply exactly; this one is ACCOUNT NUMBER with a space,
                ' while most others use dotted names.
                strBankCBSCustomerCode = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ACCOUNT NUMBER")
                ' Currency is always returned empty by this converter.
                strCurrency = ""

                strFreeBalance = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "AVAILABLE.BALANCE")
                ' ACCOUNT.ACTIVE feeds both AccountUsable here and AccountActive in ExtendedData,
                ' so the two always carry the same value.
                strAccountUsable = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ACCOUNT.ACTIVE")

                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "CustID", strCustomerNo.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "AccountNo", strBankCBSCustomerCode.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Currency", strCurrency.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "FreeBalance", strFreeBalance.Trim)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "AccountUsable", strAccountUsable.Trim)

                Dim extendNode As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ExtendedData")

                Dim AccountActive As String
                Dim Customer As String
                Dim WorkingBalance As String
                Dim PostingRestrict As String
                Dim OdLimitRef As String
                Dim MwiOdRef As String

                AccountActive = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "ACCOUNT.ACTIVE")
                Customer = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "CUSTOMER")
                WorkingBalance = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "WORKING.BALANCE")
                PostingRestrict = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "POSTING.RESTRICT")
                OdLimitRef = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "OD.LIMIT.REF")
                MwiOdRef = FindMyAttributeValue(arrayListEnquiryColumn, xmlCustomerNodeList, "MWI.OD.REF")


                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "AccountActive", AccountActive)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "Customer", Customer)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "WorkingBalance", WorkingBalance)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "PostingRestrict", PostingRestrict)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "OdLimitRef", OdLimitRef)
                AddXMLNode(xmlDocFinalResToIntegra, extendNode, "MwiOdRef", MwiOdRef)

            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Converts a hold reply: on success the first transactionId element anywhere in the reply is
    ''' returned as RefNo. A success reply without any transactionId makes Item(0) Nothing, and the
    ''' resulting exception becomes the transformation error.
    ''' </summary>
    Private Function T24RespToIntegraResAccountHold(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim responseStatus As Char
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            Dim xmlTransactionIdList As XmlNodeList
            Dim refno As String
            Dim strStatus As Char
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                ' GetElementsByTagName searches the whole reply, so the first transactionId in
                ' document order is taken, whatever element contains it.
                xmlTransactionIdList = xmlDocT24Response.GetElementsByTagName("transactionId")
                refno = xmlTransactionIdList.Item(0).InnerText
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "RefNo", refno)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)

        End Try

        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Same logic as the hold converter, including the RefNo element name; only the root name,
    ''' taken from mode 26, differs.
    ''' </summary>
    Private Function T24RespToIntegraResAccountHoldModify(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim responseStatus As Char
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            Dim xmlTransactionIdList As XmlNodeList
            Dim refno As String
            Dim strStatus As Char
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                xmlTransactionIdList = xmlDocT24Response.GetElementsByTagName("transactionId")
                refno = xmlTransactionIdList.Item(0).InnerText
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "RefNo", refno)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)

        End Try

        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Same as the hold converter except that the Header gets no ExtendedData child; the reversed
    ''' record's transactionId is returned as RefNo.
    ''' </summary>
    Private Function T24RespToIntegraResAccountUnHold(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)

            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            Dim xmlTransactionIdList As XmlNodeList
            Dim refno As String
            Dim strStatus As Char
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                xmlTransactionIdList = xmlDocT24Response.GetElementsByTagName("transactionId")
                refno = xmlTransactionIdList.Item(0).InnerText

                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "RefNo", refno)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)

                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Converts a signature enquiry. On success it writes one Data per enquiryRecord, with the file
    ''' reference optionally extended by a configured path and extension; on failure a single Data
    ''' with Status F. Zero records on success produce no Data element.
    ''' </summary>
    Private Function T24RespToIntegraResSignatureDetails(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim xmlNodeOFSResponse As XmlNodeList
        Dim xmlColumnNodeList As XmlNodeList
        xmlNodeOFSResponse = xmlDocT24Response.GetElementsByTagName("enquiryColumn")
        Dim arrayListEnquiryColumn As ArrayList
        arrayListEnquiryColumn = ArrayListForenquiryColumn(xmlNodeOFSResponse)
        Try
            Dim node As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim strStatus As Char
            Dim strErrorDesc As String
            Dim strXMLRoot As String
            Dim SignatureFilePATH As String
            Dim SigneeName As String
            Dim SignType As String
            Dim SignExpDate As String
            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                Dim customerNodeList As XmlNodeList
                customerNodeList = xmlDocT24Response.GetElementsByTagName("enquiryRecord")
                For Each node In customerNodeList
                    ' Columns are read per record, so each signature's values come from its own
                    ' record.
                    xmlColumnNodeList = node.GetElementsByTagName("column")
                    Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
                    SignatureFilePATH = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "SIGNATURE.FILE")
                    Dim strUseSignatureFileAsIs As String = "0"
                    ' The configuration value UseSignatureFileAsIs decides whether the file
                    ' reference is rewritten: only the text 0 rewrites it, and any other value
                    ' returns SIGNATURE.FILE unchanged.
                    strUseSignatureFileAsIs = CommonLib.clsStaticParameter.GetConfigValue("UseSignatureFileAsIs", 1)
                    If strUseSignatureFileAsIs = "0" Then
                        Dim strSignatureSourcePath As String
                        Dim strImageExtn As String
                        strSignatureSourcePath = CommonLib.clsStaticParameter.GetConfigValue("SignatureSourcePath", -1).Trim()
                        strImageExtn = CommonLib.clsStaticParameter.GetConfigValue("SignatureImageExtn", -1).Trim()
                        ' Each part is applied only when configured. Example: source path X/,
                        ' extension jpg and file S123 give X/S123.jpg; with an empty extension the
                        ' result is X/S123, and no separator is inserted between path and file.
                        If strSignatureSourcePath.Length > 0 Then SignatureFilePATH = strSignatureSourcePath & SignatureFilePATH
                        If strImageExtn.Length > 0 Then SignatureFilePATH = SignatureFilePATH & "." & strImageExtn
                    End If
                    SigneeName = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "SIGNEE.NAME")
                    SignType = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "SIGN.TYPE")
                    SignExpDate = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "SIGN.EXP.DATE")
                    AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                    AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "SignatureFile", SignatureFilePATH)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "SigneeName", SigneeName)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "SignType", SignType)
                    AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "SignExpDate", SignExpDate)
                Next
            Else
                Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If

        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Loan creation returns the new record's first transactionId as ExtLoanNo; later
    ''' principal-increase, prepayment and maintenance requests name the loan by /Data/ExtLoanNo.
    ''' </summary>
    Private Function T24RespToIntegraResLoanCreationInT24(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    ''' <summary>
    ''' Converts a loan balance enquiry into one Data element with six loan fields. Columns are
    ''' indexed across the whole reply, so values come from the first record, and labels such as
    ''' "T24 loan Ref" must match the reply's casing and spacing exactly.
    ''' </summary>
    Private Function T24RespToIntegraResLoanEnquiry(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim xmlOFSResponseNode As XmlNodeList
        Dim xmlColumnNodeList As XmlNodeList
        xmlOFSResponseNode = xmlDocT24Response.GetElementsByTagName("enquiryColumn")
        xmlColumnNodeList = xmlDocT24Response.GetElementsByTagName("column")
        Dim arrayListEnquiryColumn As ArrayList
        arrayListEnquiryColumn = ArrayListForenquiryColumn(xmlOFSResponseNode)
        Try
            Dim node As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim responseStatus As Char
            Dim strXMLRoot As String
            Dim strErrorDesc As String
            Dim strT24LoanNo As String
            Dim strMwiLoanNo As String
            Dim strPrinOS As String
            Dim strIntOs As String
            Dim strMaturityStatus As String
            Dim strMaturityDate As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            strErrorDesc = ""
            responseStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If responseStatus = "S" Then
                strT24LoanNo = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "T24 loan Ref")
                strMwiLoanNo = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "MWI REF NO")
                strPrinOS = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "OS PRIN BALANCE")
                strIntOs = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "OS INT BALANCE")
                strMaturityStatus = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "MATURITY STATUS")
                strMaturityDate = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "MATURITY DATE")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "T24LoanNo", strT24LoanNo)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "MwiLoanNo", strMwiLoanNo)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "PrincipalOutstanding", strPrinOS)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "InterestOutstanding", strIntOs)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "MaturityStatus", strMaturityStatus)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "MaturityDate", strMaturityDate)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Returns the amended loan's transactionId as ExtLoanNo, through the same shared converter as
    ''' loan creation.
    ''' </summary>
    Private Function T24RespToIntegraResLoanPrincipalIncrease(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResLoanPrepayment(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResLoanMaintenance(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    ''' <summary>
    ''' Limit creation also reports its record id under the ExtLoanNo element name, because it
    ''' reuses the loan converter.
    ''' </summary>
    Private Function T24RespToIntegraResParentODCreation(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResChildODlimitCreation(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResLinkODtoAccount(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResLinkODLimittoBank(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    ''' <summary>
    ''' Mode 21 sends the same loan balance enquiry as mode 13, so its reply is converted the same way.
    ''' </summary>
    Private Function T24RespToIntegraResRoutine(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResLoanEnquiry(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    ''' <summary>
    ''' Security holding updates reuse the same converter, so their record id is returned as
    ''' ExtLoanNo as well.
    ''' </summary>
    Private Function T24RespToIntegraResSecurityHoldingsUpdateOnline(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResSecurityHoldingsUpdateReval(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResAuthorizeTheDebitEntry(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    ''' <summary>
    ''' Balance transfers return the posted record's transactionId under RefNo rather than
    ''' TransactionId.
    ''' </summary>
    Private Function T24RespToIntegraResAutoAuthorizationEntries(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnRefNoAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    Private Function T24RespToIntegraResUnauthorizedDebitEntry(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Return T24RespToIntegraResForReturnTransactionIdAPIs(xmlDocT24Response, xmlComeFromIntegra, iInterface_Mode)
    End Function

    ''' <summary>
    ''' Shared converter for loan, limit, account-link and security-holding transactions. On success
    ''' it returns the reply's first transactionId as ExtLoanNo; on T24 failure it returns Status F
    ''' with the extracted error; on any exception it returns the transformation error document. The
    ''' three transactionId converters differ only in the name of that output element.
    ''' </summary>
    Private Function T24RespToIntegraResForReturnTransactionIdAsExtLoanNoAPIs(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim responseStatus As Char
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            Dim xmlTransactionIdList As XmlNodeList
            Dim refno As String
            Dim strStatus As Char
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                xmlTransactionIdList = xmlDocT24Response.GetElementsByTagName("transactionId")
                ' A success reply with no transactionId element makes Item(0) Nothing and throws
                ' here, which the Catch turns into the transformation error.
                refno = xmlTransactionIdList.Item(0).InnerText
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ExtLoanNo", refno)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Same as the ExtLoanNo converter but writes the id as TransactionId; used by debit-entry
    ''' authorisation, unauthorised entries and every reverse and delete mode.
    ''' </summary>
    Private Function T24RespToIntegraResForReturnTransactionIdAPIs(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim responseStatus As Char
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            Dim xmlTransactionIdList As XmlNodeList
            Dim refno As String
            Dim strStatus As Char
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                xmlTransactionIdList = xmlDocT24Response.GetElementsByTagName("transactionId")
                refno = xmlTransactionIdList.Item(0).InnerText
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "TransactionId", refno)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Same as the ExtLoanNo converter but writes the id as RefNo; used by the balance-transfer
    ''' mode.
    ''' </summary>
    Private Function T24RespToIntegraResForReturnRefNoAPIs(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim responseStatus As Char
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")
            Dim detailsCustomer As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
            Dim xmlTransactionIdList As XmlNodeList
            Dim refno As String
            Dim strStatus As Char
            strErrorDesc = ""
            strStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If strStatus = "S" Then
                xmlTransactionIdList = xmlDocT24Response.GetElementsByTagName("transactionId")
                refno = xmlTransactionIdList.Item(0).InnerText
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "RefNo", refno)
            Else
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

    ''' <summary>
    ''' Converts a customer exposure enquiry. On success there is one Data element holding Status S
    ''' and ErrorDesc, followed by an enquiryRecord child per reply record; on failure a single Data
    ''' with Status F. A successful reply with no records therefore returns Status S with no
    ''' enquiryRecord children.
    ''' </summary>
    Private Function T24RespToIntegraResClientTotalExposure(ByVal xmlDocT24Response As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocFinalResToIntegra As New XmlDocument
        Dim xmlNodeOFSResponse As XmlNodeList
        Dim xmlColumnNodeList As XmlNodeList
        ' Labels are collected before the Try, so a malformed enquiryColumn is reported by the
        ' dispatcher with the communication-failed code.
        xmlNodeOFSResponse = xmlDocT24Response.GetElementsByTagName("enquiryColumn")
        Dim arrayListEnquiryColumn As ArrayList
        arrayListEnquiryColumn = ArrayListForenquiryColumn(xmlNodeOFSResponse)
        Dim responseStatus As Char
        Try
            Dim detailsCustomers As XmlElement
            Dim rootNodeForStatus As XmlElement
            Dim node As XmlElement
            Dim strXMLRoot As String
            Dim strErrorDesc As String

            strXMLRoot = CreateRootElementForIntegraResponse(xmlDocFinalResToIntegra, iInterface_Mode)
            rootNodeForStatus = xmlDocFinalResToIntegra.CreateElement(strXMLRoot)
            xmlDocFinalResToIntegra.AppendChild(rootNodeForStatus)
            Dim senderNodeheader As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Header", "")
            AddXMLNode(xmlDocFinalResToIntegra, senderNodeheader, "ExtendedData", "No")

            Dim detailsCustomer As XmlElement

            strErrorDesc = ""
            responseStatus = GetStatusT24Response(iInterface_Mode, xmlDocT24Response)
            If responseStatus = "S" Then
                ' Status and ErrorDesc are written once, before the records, rather than per
                ' record as in the account-list converter.
                detailsCustomer = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "S")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
                Dim customerNodeList As XmlNodeList
                customerNodeList = xmlDocT24Response.GetElementsByTagName("enquiryRecord")
                For Each node In customerNodeList
                    ' Columns are read per record, so each enquiryRecord's values come from its
                    ' own reply record.
                    xmlColumnNodeList = node.GetElementsByTagName("column")
                    Dim strExtLoanNo As String
                    Dim strCustID As String
                    Dim strLoanGroup As String
                    Dim strCategory As String
                    Dim strOutstandingLooanAmount As String
                    Dim strPrincipalAmount As String
                    Dim strPrincipalOutstand As String
                    Dim strPastDueAmount As String
                    Dim strUsableBalance As String
                    Dim strEMI As String
                    Dim strPaymentFrequency As String
                    Dim strTenor As String
                    Dim strInterestRate As String
                    Dim strCurrency As String
                    Dim strValueDate As String
                    Dim strMaturityDate As String
                    Dim strExposurePrtCurr As String

                    Dim xmlEnquiryRecord As XmlElement = AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "enquiryRecord")

                    ' The Account Number column is returned as ExtLoanNo; labels here are
                    ' mixed-case phrases and must match the reply exactly, including parentheses
                    ' in the two exposure labels.
                    strExtLoanNo = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Account Number")
                    strCustID = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Customer Number")
                    strLoanGroup = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Loan Group")
                    strCategory = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Category")
                    strOutstandingLooanAmount = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "OutStanding Loan Amt")
                    strPrincipalAmount = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Principal Amount")
                    strPrincipalOutstand = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Principal Outstand")
                    strPastDueAmount = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Past Due Amount")
                    strUsableBalance = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Usable Balance")
                    strEMI = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "EMI")
                    strPaymentFrequency = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Payment Frequency")
                    strTenor = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Tenor")
                    strInterestRate = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Interest Rate")
                    strCurrency = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Currency")
                    strValueDate = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Value Date")
                    strMaturityDate = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Maturity Date")
                    strExposurePrtCurr = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Exposure (Prt Curr)")
                    Dim strExposureUsd As String = FindMyAttributeValue(arrayListEnquiryColumn, xmlColumnNodeList, "Exposure (in USD)")

                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "ExtLoanNo", strExtLoanNo)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "CustID", strCustID)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "LoanGroup", strLoanGroup)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "Category", strCategory)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "OutstandingLooanAmount", strOutstandingLooanAmount)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "PrincipalAmount", strPrincipalAmount)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "PrincipalOutstand", strPrincipalOutstand)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "PastDueAmount", strPastDueAmount)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "UsableBalance", strUsableBalance)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "EMI", strEMI)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "PaymentFrequency", strPaymentFrequency)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "Tenor", strTenor)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "InterestRate", strInterestRate)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "Currency", strCurrency)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "ValueDate", strValueDate)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "MaturityDate", strMaturityDate)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "ExposurePrtCurr", strExposurePrtCurr)
                    AddXMLNode(xmlDocFinalResToIntegra, xmlEnquiryRecord, "ExposureUsd", strExposureUsd)

                Next
            Else
                detailsCustomer = AddXMLNode(xmlDocFinalResToIntegra, rootNodeForStatus, "Data", "")
                strErrorDesc = GetErrorDescT24Response(iInterface_Mode, xmlDocT24Response)
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "Status", "F")
                AddXMLNode(xmlDocFinalResToIntegra, detailsCustomer, "ErrorDesc", strErrorDesc)
            End If
        Catch ex As Exception
            Return GenerateErrorXml(iInterface_Mode, clsStaticParameter.ErrorRespCodeXMLTransformation)
        End Try
        Return xmlDocFinalResToIntegra
    End Function

#End Region

    'Generate Error Response from Connector
    Private Function GenerateErrorXml(ByVal iInterface_Mode As Integer, ByVal ErrorRespCode As String, Optional ByVal strCustomErrorMsg As String = "") As XmlDocument
        ' Builds a failure document for any mode: a root named from the mode, an empty Header and
        ' a Data with Status F and ErrorDesc. A custom message longer than two characters is used
        ' as is; otherwise the description is fetched from the database by response code.
        Dim xmlDocErrorResponse As New XmlDocument

        Dim strXMLRoot As String
        Dim senderNode As XmlElement
        Dim senderNodeheader As XmlElement
        Dim senderNodeData As XmlElement

        strXMLRoot = CreateRootElementForIntegraResponse(xmlDocErrorResponse, iInterface_Mode)
        senderNode = xmlDocErrorResponse.CreateElement(strXMLRoot)
        xmlDocErrorResponse.AppendChild(senderNode)
        senderNodeheader = AddXMLNode(xmlDocErrorResponse, senderNode, "Header", "")
        senderNodeData = AddXMLNode(xmlDocErrorResponse, senderNode, "Data", "")

        Dim strErrorDesc As String
        strErrorDesc = ""

        ' Length is the deciding rule: a message of two characters or fewer, such as "No", is
        ' ignored and the code lookup runs instead, even if ErrorRespCode is empty.
        If strCustomErrorMsg.Length > 2 Then
            strErrorDesc = strCustomErrorMsg
        Else
            strErrorDesc = GetErrorDescByRespCode(ErrorRespCode)
            ' The T24 prefix is added only when the code, uppercased, is exactly
            ' COMMUNICATIONFAILED; it is applied to the looked-up text, never to a custom message.
            If ErrorRespCode.ToUpper = "COMMUNICATIONFAILED" Then
                strErrorDesc = "T24 " & strErrorDesc
            End If
        End If

        AddXMLNode(xmlDocErrorResponse, senderNodeData, "Status", "F")
        AddXMLNode(xmlDocErrorResponse, senderNodeData, "ErrorDesc", strErrorDesc)

        Return xmlDocErrorResponse
    End Function

    Private Function GetInterfaceNameByInterface_Mode(ByVal iInterface_Mode As Integer) As String
        Dim strInterfaceName As String = ""
        Select Case iInterface_Mode
            Case 0
                strInterfaceName = "GetCustomerDetail"
            Case 1
                strInterfaceName = "GetBankDetails"
            Case 2
                strInterfaceName = "GetCurrencyRate"
            Case 3
                strInterfaceName = "GetAccountBalance"
            Case 4
                strInterfaceName = "SetAccountHold"
            Case 5
                strInterfaceName = "SetAccountUnHold"
            Case 6
                strInterfaceName = "SetBalanceTransfer"
        End Select
        Return strInterfaceName
    End Function

    Private Function GetServiceIdByInterface_Mode(ByVal iInterface_Mode As Integer) As String
        Dim strServiceId As String = ""
        Select Case iInterface_Mode
            Case 0 ' Interface Call for Customer Detauls
                strServiceId = "ENQR"
            Case 1 ' Interface Call for Bank Account Detauls
                strServiceId = "ENQR"
            Case 2 ' Interface Call for Currency Rate
                strServiceId = "ENQR"
            Case 3 ' Interface Call for Account Balance
                strServiceId = "ENQR"
            Case 4 ' Interface Call for Set Hold Amount
                strServiceId = "NFIN"
            Case 5 ' Interface Call for Account UnHold
                strServiceId = "NFIN"
            Case 6 ' Interface Call for Account BalanceTransfer / AutoAuthorization Entry 
                strServiceId = "FINP"
        End Select
        Return strServiceId
    End Function

    Private Function GetModuleIdByServiceId(ByVal strServiceId As String) As String
        Dim strModuleId As String = ""
        If strServiceId = "ENQR" Then
            strModuleId = "CUIN"
        ElseIf strServiceId = "NFIN" Then
            strModuleId = "CUFU"
        ElseIf strServiceId = "FINP" Then
            strModuleId = "XFR"
        End If

        Return strModuleId
    End Function

    Private Function GetTransactionCodeByInterfaceMode(ByVal iInterface_Mode As Integer) As String
        Dim strTransactionCode As String = ""
        Select Case iInterface_Mode
            Case 22
                strTransactionCode = "601"
            Case 23
                strTransactionCode = "602"
            Case 24
                strTransactionCode = "10"
            Case 25
                strTransactionCode = "60"
            Case 6
                strTransactionCode = "203"
        End Select
        Return strTransactionCode
    End Function

    ''' <summary>
    ''' Reads one value from the incoming request: the LocalName of the document's first child is
    ''' prefixed to the given path, so "/Data/AccountNo" under a root named Req becomes
    ''' "Req/Data/AccountNo", evaluated from the document node. The first child must be the root
    ''' element, with no declaration or comment before it. A missing node makes SelectSingleNode
    ''' return Nothing, and reading InnerXml then throws.
    ''' </summary>
    Private Function GetSingleNodeTextbyNodePath(ByVal xmlDocfromIntegra As XmlDocument, ByVal strNodePath As String) As String
        strNodePath = xmlDocfromIntegra.FirstChild.LocalName() + strNodePath
        Dim xmlNodeFromIntegra As XmlNode
        xmlNodeFromIntegra = xmlDocfromIntegra.SelectSingleNode(strNodePath)
        ' InnerXml returns the node's serialized content rather than InnerText, so child markup
        ' and escaped characters come back in their serialized form.
        Return xmlNodeFromIntegra.InnerXml
    End Function

    ''' <summary>
    ''' Creates an element with a text child and appends it to parentNode; the new element is
    ''' returned so callers can add attributes or children. An empty string still produces a text
    ''' node.
    ''' </summary>
    Private Function AddXMLNode(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlElement, ByVal strNode As String, ByVal strNodeText As String) As XmlElement
        Dim node As XmlElement = xmlDoc.CreateElement(strNode)
        Dim text As XmlText = xmlDoc.CreateTextNode(strNodeText)
        parentNode.AppendChild(node)
        node.AppendChild(text)
        Return node
    End Function

    ''' <summary>
    ''' Creates an empty element under parentNode; used for operation containers and for the empty
    ''' FORCE.POST field.
    ''' </summary>
    Private Function AddXMLNode(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlElement, ByVal strNode As String) As XmlElement
        Dim node As XmlElement = xmlDoc.CreateElement(strNode)
        parentNode.AppendChild(node)
        Return node
    End Function

    ''' <summary>
    ''' Creates an element with one attribute and no text, used mainly for ofsStandardEnquiry and
    ''' ofsTransactionInput containers.
    ''' </summary>
    Private Function AddXMLNodeWithAttribute(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlElement, ByVal strNode As String, ByVal strAttributeName As String, ByVal strAttributeValue As String) As XmlElement
        Dim node As XmlElement = xmlDoc.CreateElement(strNode)
        node.SetAttribute(strAttributeName, strAttributeValue)
        parentNode.AppendChild(node)
        Return node
    End Function

    ''' <summary>
    ''' Creates an element with one attribute and a text child, used for named OFS fields; passing
    ''' empty text still adds an empty text node, as the selectionCriteria calls do.
    ''' </summary>
    Private Function AddXMLNodeWithAttribute(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlElement, ByVal strNode As String, ByVal strNodeText As String, ByVal strAttributeName As String, ByVal strAttributeValue As String) As XmlElement
        Dim node As XmlElement = xmlDoc.CreateElement(strNode)
        Dim text As XmlText = xmlDoc.CreateTextNode(strNodeText)
        node.SetAttribute(strAttributeName, strAttributeValue)
        parentNode.AppendChild(node)
        node.AppendChild(text)
        Return node
    End Function

    Private Function AddXMLSiblingsNode(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlElement, ByVal strNode As String, ByVal strNodeText As String) As XmlElement
        Dim node As XmlElement = xmlDoc.CreateElement(strNode)
        Dim text As XmlText = xmlDoc.CreateTextNode(strNodeText)
        parentNode.InsertAfter(node, parentNode)
        Return node
    End Function

    ''' <summary>
    ''' Returns the response root name INT_Response_ followed by the interface name for the mode,
    ''' for example INT_Response_GetCustomerDetails for mode 0; the document argument is not
    ''' touched. A mode outside the listed cases returns INT_Response_ with nothing after it.
    ''' </summary>
    Private Function CreateRootElementForIntegraResponse(ByVal xmlDocT24RespToIntegraRes As XmlDocument, ByVal iInterface_Mode As Integer) As String
        Dim strInterFaceName As String = ""
        Select Case iInterface_Mode
            Case Interface_Name.L3Creatation ' Interface Call for Customer Detauls
                strInterFaceName = "GetCustomerDetails"
            Case Interface_Name.BankCreation ' Interface Call for Bank Account Detauls
                strInterFaceName = "GetBankDetails"
            Case Interface_Name.Currency ' Interface Call for Currency Rate
                strInterFaceName = "GetCurrencyRate"
            Case Interface_Name.AccountBalance ' Interface Call for Account Balance
                strInterFaceName = "GetAccountBalance"
            Case Interface_Name.AccountHold ' Interface Call for Set Hold Amount
                strInterFaceName = "SetAccountHold"
            Case Interface_Name.AccountUnHold ' Interface Call for Account UnHold
                strInterFaceName = "SetAccountUnHold"
            Case Interface_Name.AccountBalanceTransfer ' Interface Call for Account BalanceTransfer / AutoAuthorization Entry 
                strInterFaceName = "SetBalanceTransfer"
            Case Interface_Name.SignatureDetails
                strInterFaceName = "SignatureDetails"
            Case Interface_Name.LoanCreationInT24
                strInterFaceName = "LoanCreationInT24"
            Case Interface_Name.LoanEnquiry
                strInterFaceName = "LoanEnquiry"
            Case Interface_Name.LoanPrincipalIncrease
                strInterFaceName = "LoanPrincipalIncrease"
            Case Interface_Name.LoanPrepayment
                strInterFaceName = "LoanPrepayment"
            Case Interface_Name.LoanMaintenance
                strInterFaceName = "LoanMaintenance"
            Case Interface_Name.ParentODCreation
                strInterFaceName = "ParentODCreation"
            Case Interface_Name.ChildODlimitCreation
                strInterFaceName = "ChildODlimitCreation"
            Case Interface_Name.LinkODtoAccount
                strInterFaceName = "LinkODtoAccount"
            Case Interface_Name.LinkODLimittoBank
                strInterFaceName = "LinkODLimittoBank"
            Case Interface_Name.Routine
                strInterFaceName = "Routine"
            Case Interface_Name.SecurityHoldingsUpdateOnline
                strInterFaceName = "SecurityHoldingsUpdateOnline"
            Case Interface_Name.SecurityHoldingsUpdateReval
                strInterFaceName = "SecurityHoldingsUpdateReval"
            Case Interface_Name.AuthorizeTheDebitEntry
                strInterFaceName = "AuthorizeTheDebitEntry"
            Case Interface_Name.UnauthorizedDebitEntry
                strInterFaceName = "UnauthorizedDebitEntry"
            Case Interface_Name.AccountHoldModify
                strInterFaceName = "AccountHoldModify"
            Case Interface_Name.LoanCreationInT24Reverse
                strInterFaceName = "LoanCreationInT24Reverse"
            Case Interface_Name.AccountBalanceTransferReverse
                strInterFaceName = "AccountBalanceTransferReverse"
            Case Interface_Name.AuthorizeTheDebitEntryReverse
                strInterFaceName = "AuthorizeTheDebitEntryReverse"
            Case Interface_Name.LoanPrincipalIncreaseReverse
                strInterFaceName = "LoanPrincipalIncreaseReverse"
            Case Interface_Name.LoanPrepaymentReverse
                strInterFaceName = "LoanPrepaymentReverse"
            Case Interface_Name.LoanMaintenanceReverse
                strInterFaceName = "LoanMaintenanceReverse"
            Case Interface_Name.SecurityHoldingsUpdateOnlineReverse
                strInterFaceName = "SecurityHoldingsUpdateOnlineReverse"
            Case Interface_Name.SecurityHoldingsUpdateRevalReverse
                strInterFaceName = "SecurityHoldingsUpdateRevalReverse"
            Case Interface_Name.ParentODCreationReverse
                strInterFaceName = "ParentODCreationReverse"
            Case Interface_Name.ChildODlimitCreationReverse
                strInterFaceName = "ChildODlimitCreationReverse"
            Case Interface_Name.LinkODtoAccountReverse
                strInterFaceName = "LinkODtoAccountReverse"
            Case Interface_Name.LinkODLimittoBankReverse
                strInterFaceName = "LinkODLimittoBankReverse"
            Case Interface_Name.UnauthorizedDebitEntryDelete
                strInterFaceName = "UnauthorizedDebitEntryDelete"
            Case Interface_Name.ClientTotalExposure
                strInterFaceName = "ClientTotalExposure"
        End Select
        ' The interface names here differ in places from the enum member names (mode 0 is
        ' GetCustomerDetails, mode 6 is SetBalanceTransfer), so callers expecting a particular
        ' root must follow this table, not the enum.
        Return "INT_Response_" & strInterFaceName
    End Function

    ''' <summary>
    ''' Looks up error text by response code through the UspGetErrorDesc procedure, returning
    ''' whatever scalar the data layer gives back. Single quotes in the code are doubled so the
    ''' value stays within the quoted literal of the command text.
    ''' </summary>
    Private Function GetErrorDescByRespCode(ByVal strRespCode As String) As String
        Dim strErrorDescription As String = ""
        sql = "UspGetErrorDesc @RespCode = '" & Replace(strRespCode, "'", "''") & "'"
        objDal = New NewDal
        strErrorDescription = objDal.ExecScalerQuiery(sql)
        Return strErrorDescription
    End Function

    ''' <summary>
    ''' Decides S or F for a reply. Any ofsFaultCode or ofsTransactionFailed element anywhere makes
    ''' it F. For modes 0, 1, 11 and 13 that result is then replaced by the status attribute of the
    ''' first ofsStandardEnquiry: OK gives S, and NO-RECORDS, any other value, a missing attribute
    ''' or a missing element give F. Other enquiry modes, such as 3 and 40, rely on the fault
    ''' elements alone.
    ''' </summary>
    Private Function GetStatusT24Response(ByVal iInterface_Mode As Integer, ByVal xmlDocT24Response As XmlDocument) As Char
        Dim strResponseStatus As Char = "F"
        Dim xmlNodeListOfsFaultCode As XmlNodeList
        Dim xmlNodeListOfsTxnFailed As XmlNodeList
        xmlNodeListOfsFaultCode = xmlDocT24Response.GetElementsByTagName("ofsFaultCode")
        xmlNodeListOfsTxnFailed = xmlDocT24Response.GetElementsByTagName("ofsTransactionFailed")


        If xmlNodeListOfsFaultCode.Count = 0 And xmlNodeListOfsTxnFailed.Count = 0 Then
            strResponseStatus = "S"
        End If

        ' The override ignores the fault-element check: for these four modes a reply with a fault
        ' element but status OK counts as S.
        If iInterface_Mode = Interface_Name.L3Creatation Or iInterface_Mode = Interface_Name.BankCreation Or iInterface_Mode = Interface_Name.SignatureDetails Or iInterface_Mode = Interface_Name.LoanEnquiry Then
            Dim xmlNodeListforGetCustomer As XmlNodeList
            Dim xmlAttributeOfStatus As XmlAttribute
            xmlNodeListforGetCustomer = xmlDocT24Response.GetElementsByTagName("ofsStandardEnquiry")
            If xmlNodeListforGetCustomer.Count > 0 Then

                xmlAttributeOfStatus = xmlNodeListforGetCustomer.Item(0).Attributes.GetNamedItem("status")
                If Not xmlAttributeOfStatus Is Nothing Then
                    If xmlAttributeOfStatus.Value.ToUpper = "OK" Then
                        strResponseStatus = "S"
                    ElseIf xmlAttributeOfStatus.Value.ToUpper = "NO-RECORDS" Then
                        strResponseStatus = "F"
                    Else
                        strResponseStatus = "F"
                    End If
                Else
                    strResponseStatus = "F"
                End If
            Else
                strResponseStatus = "F"
            End If


        End If
        Return strResponseStatus
    End Function

    ''' <summary>
    ''' Extracts failure text in a fixed order of preference: the first ofsFaultMessage only;
    ''' otherwise all error elements joined; otherwise, for modes 0, 1, 11 and 13, a message chosen
    ''' from the enquiry status attribute. For other modes with neither element the result is empty.
    ''' </summary>
    Private Function GetErrorDescT24Response(ByVal iInterface_Mode As Integer, ByVal xmlDocT24Response As XmlDocument) As String
        Dim strErrorDesc As String = ""
        Dim xmlFaultMessageList As XmlNodeList
        Dim xmlNodeFaultCode As XmlNodeList

        xmlFaultMessageList = xmlDocT24Response.GetElementsByTagName("ofsFaultMessage")
        xmlNodeFaultCode = xmlDocT24Response.GetElementsByTagName("error")

        If xmlFaultMessageList.Count > 0 Then
            strErrorDesc = xmlFaultMessageList.Item(0).InnerText
        ElseIf xmlNodeFaultCode.Count > 0 Then
            ' Each error is appended after ", " and then the leading ", " is dropped: errors X and
            ' Y build ", X, Y", which becomes "X, Y".
            For Each xmlNodeFaultMessage As XmlNode In xmlNodeFaultCode
                strErrorDesc = strErrorDesc & ", " & xmlNodeFaultMessage.InnerText
            Next
            If strErrorDesc.Contains(",") Then
                strErrorDesc = strErrorDesc.Substring(2)
            End If

        Else
            ' These texts describe why an enquiry counted as failed, matching the cases
            ' GetStatusT24Response checks; an OK status yields an empty description.
            If iInterface_Mode = Interface_Name.L3Creatation Or iInterface_Mode = Interface_Name.BankCreation Or iInterface_Mode = Interface_Name.SignatureDetails Or iInterface_Mode = Interface_Name.LoanEnquiry Then
                Dim xmlNodeListforGetCustomer As XmlNodeList
                Dim xmlAttributeOfStatus As XmlAttribute
                xmlNodeListforGetCustomer = xmlDocT24Response.GetElementsByTagName("ofsStandardEnquiry")
                If xmlNodeListforGetCustomer.Count > 0 Then

                    xmlAttributeOfStatus = xmlNodeListforGetCustomer.Item(0).Attributes.GetNamedItem("status")
                    If Not xmlAttributeOfStatus Is Nothing Then
                        If xmlAttributeOfStatus.Value.ToUpper = "OK" Then
                            strErrorDesc = ""
                        ElseIf xmlAttributeOfStatus.Value.ToUpper = "NO-RECORDS" Then
                            strErrorDesc = "No Record Found"
                        Else
                            strErrorDesc = "Invalid Response come form T24"
                        End If
                    Else
                        strErrorDesc = "Invalid Response come form T24, Status attribute is not exist."
                    End If
                Else
                    strErrorDesc = "Invalid Response come form T24"
                End If


            End If

        End If
        Return strErrorDesc
    End Function

    Private Function CreateBankRequestForL3Creation() As Int32
        Dim iBankRequestId As Int32 = 0
        Try
            objDal = New NewDal
            sql = "UspCreateBankRequestL3Creation"
            iBankRequestId = System.Convert.ToInt32(objDal.ExecScalerQuiery(sql))
        Catch ex As Exception
            clsWriteErrorLog.WriteLogFilethrd("Error - Bank XML by System for L3Createion : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
            Throw ex
        End Try

        Return iBankRequestId
    End Function

    ''' <summary>
    ''' Produces T24, the constant 001 and the request id zero-padded to ten digits: 4521 becomes
    ''' T240010000004521. Ids longer than ten digits are not truncated, so the result simply grows
    ''' longer.
    ''' </summary>
    Private Function GenerateT24RequestId(ByVal iRequest_Id As Integer) As String
        Dim strConstValue As String = "001"
        Return "T24" & strConstValue & iRequest_Id.ToString.PadLeft(10, "0")
    End Function

    ''' <summary>
    ''' Collects the label attribute of each enquiryColumn in document order; a label's index in
    ''' this list is the position FindMyAttributeValue uses to pick the matching column element. A
    ''' column without a label attribute makes Attributes("label") Nothing and throws.
    ''' </summary>
    Private Function ArrayListForenquiryColumn(ByVal xnList As XmlNodeList) As ArrayList

        Dim arrayListEnquiryColumn As ArrayList

        arrayListEnquiryColumn = New ArrayList

        For Each xn As XmlNode In xnList
            arrayListEnquiryColumn.Add(xn.Attributes("label").Value)
        Next

        Return arrayListEnquiryColumn

    End Function

    Private Function FindMyObjectIndex(ByVal myList As ArrayList, ByVal strIdValue As String) As Int32
        Dim idxVal As Int32

        idxVal = myList.IndexOf(strIdValue)

        If idxVal < 0 Then
            Return -1
        End If
        Return idxVal
    End Function

    ''' <summary>
    ''' Returns the content of the column element whose position equals the label's position in the
    ''' label list. It throws, after logging, when the label list is empty, when there are fewer
    ''' column elements than labels, or when the label is absent; converters catch this and return
    ''' the transformation error. The label match is exact and case-sensitive.
    ''' </summary>
    Private Function FindMyAttributeValue(ByVal myArList As ArrayList, ByVal xnListFrom As XmlNodeList, ByVal strIdValue As String) As String

        Dim strVal As String
        Dim idxVal As Int32

        ' The exception is created up front with the requested label in its message, so the log
        ' shows which column was missing.
        Dim ex As New Exception("Error - Invalid XML Response form T24.  Attribute : " & strIdValue & " is not found in response XML ")

        Try
            ' The count check only guarantees at least one column per label overall; with several
            ' records, the index selects from whatever column list the caller passed, so callers
            ' pass per-record lists when records repeat.
            If myArList.Count > 0 And xnListFrom.Count >= myArList.Count Then
                idxVal = myArList.IndexOf(strIdValue)
                If idxVal < 0 Then
                    strVal = Nothing
                    Throw ex
                End If
                ' InnerXml is returned, so a column holding child markup or escaped characters
                ' comes back in serialized form rather than as plain text.
                strVal = xnListFrom.Item(idxVal).InnerXml
            Else
                strVal = Nothing
                Throw ex
            End If

            Return strVal
        Catch ex1 As Exception
            ' Every miss is written to the log before rethrowing, so a reply missing a label logs
            ' once for that label, and the converter then abandons the whole response.
            clsWriteErrorLog.WriteLogFilethrd("Error - FindMyAttributeValue : ", ex1.StackTrace, Err.Number, ex1.Message & " Source : " & ex1.Source)
            Throw ex1
        End Try

    End Function

End Class
