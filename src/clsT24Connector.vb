' Fetches the core banking reply for one stored request and picks its source from the deployment
' mode held in CommonLib. GetT24Response looks up the stub file name for the request ID and passes
' it to T24Response. In Production, T24Response calls T24SendReceive, which pings the configured
' channel and exchanges the XML. In Stub it loads a prepared file, and in Testing it returns an
' empty document. Production and Stub both save the reply under the request ID before returning
' it.
Imports System.Xml
Imports CommonLib
Imports CommonLib.clsDBUpdate
Imports T24Connector
Imports T24Connector.clsT24ServiceConnector
Public Class clsT24Connector
    Public Enum Interface_Name
        L3Creatation
        BankCreation
        Currency
        AccountBalance
        AccountHold
        AccountUnHold
        AccountBalanceTransfer
        ''' <summary>
        ''' Setting 11 here means values jump after AccountBalanceTransfer (6), skipping 7 to 10.
        ''' LoanCreationInT24 becomes 12, and each later member counts up by one from there.
        ''' </summary>
        SignatureDetails = 11
        LoanCreationInT24
        LoanEnquiry
        LoanPrincipalIncrease
        LoanPrepayment
        LoanMaintenance
        ParentODCreation
        ChildODlimitCreation
        LinkODtoAccount
        LinkODLimittoBank
        Routine
        SecurityHoldingsUpdateOnline
        SecurityHoldingsUpdateReval
        AuthorizeTheDebitEntry
        UnauthorizedDebitEntry
        AccountHoldModify
        LoanCreationInT24Reverse
        AccountBalanceTransferReverse
        AuthorizeTheDebitEntryReverse
        LoanPrincipalIncreaseReverse
        LoanPrepaymentReverse
        LoanMaintenanceReverse
        SecurityHoldingsUpdateOnlineReverse
        SecurityHoldingsUpdateRevalReverse
        ParentODCreationReverse
        ChildODlimitCreationReverse
        LinkODtoAccountReverse
        LinkODLimittoBankReverse
        UnauthorizedDebitEntryDelete
        ClientTotalExposure
    End Enum
    ''' <summary>
    ''' Compared by ordinal against CommonLib's deployment mode setting: Stub is 0, Testing 1,
    ''' Production 2.
    ''' </summary>
    Public Enum DeploymentMode
        Stub
        Testing
        Production
    End Enum
    Public Function GetT24Response(ByVal xmlDocT24Request As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer) As XmlDocument
        Try
            Dim xmlDocT24Response As New XmlDocument

            Dim objDBUpdate As New clsDBUpdate

            ' The stub file name is looked up in the database in every mode, although only Stub
            ' mode reads it.
            xmlDocT24Response = T24Response(xmlDocT24Request, xmlComeFromIntegra, iRequest_Id, objDBUpdate.getBankingResponseFileNameByRequestID(iRequest_Id))

            Return xmlDocT24Response

        Catch ex As Exception
            ' Logs the failure and rethrows it, so callers still see it.
            clsWriteErrorLog.WriteLogFilethrd("Error - GetT24Response : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
            Throw ex
        End Try
    End Function
    Private Function T24Response(ByVal xmlDocNBORequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iRequest_Id As Integer, ByVal XmlName As String) As XmlDocument
        Dim xmlDocNBOResponse As XmlDocument = New XmlDocument
        Dim DBUpdate As clsDBUpdate

        ' A mode value outside the three handled ones leaves the empty document to be returned,
        ' just as Testing does.
        If (CommonLib.clsStaticParameter.DeploymentMode = DeploymentMode.Production) Then
            xmlDocNBOResponse = T24SendReceive(xmlDocNBORequest, iRequest_Id)
        ElseIf (CommonLib.clsStaticParameter.DeploymentMode = DeploymentMode.Testing) Then
        ElseIf (CommonLib.clsStaticParameter.DeploymentMode = DeploymentMode.Stub) Then

            DBUpdate = New clsDBUpdate
            Dim Datafolder = CommonLib.clsStaticParameter.PathReqRespFolder_Stub
            ' With the resolver turned off, the loader does not fetch external DTDs or entities
            ' named in the file.
            xmlDocNBOResponse.XmlResolver = Nothing
            ' The path is built by plain concatenation, so the stub folder setting must end with a
            ' path separator.
            xmlDocNBOResponse.Load(Datafolder & XmlName)
            DBUpdate.SaveRequestResponseXML(iRequest_Id, clsDBUpdate.xmlType.LoadBankingResponse, xmlDocNBOResponse.InnerXml)
        End If
        Return xmlDocNBOResponse
    End Function
    Private Function T24SendReceive(ByVal xmlDocT24Request As XmlDocument, ByVal iRequest_ID As Int32) As XmlDocument
        Dim objT24ServiceConnector As clsT24ServiceConnector
        Dim objDBUpdate As clsDBUpdate
        Dim xmlDocT24Response As XmlDocument = New XmlDocument

        objT24ServiceConnector = New clsT24ServiceConnector(VeldeTra.clsStaticParameterT24FENRERIX.ServiceURLT24)

        objDBUpdate = New clsDBUpdate

        Try

            Dim strChannelName As String = clsStaticParameterT24FENRERIX.ChannelNameT24
            Dim strDeclarationUpper As String
            Dim strDeclarationLower As String
            Dim Response As String
            ' If the ping fails, nothing is sent or saved and an empty document is returned.
            If objT24ServiceConnector.PingChannel(strChannelName) Then

                Response = objT24ServiceConnector.SendAndReceive(strChannelName, xmlDocT24Request.InnerXml)
                strDeclarationUpper = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>"
                strDeclarationLower = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>"

                ' The reply is saved before the declaration is stripped, so the database keeps it
                ' exactly as received.
                objDBUpdate.SaveRequestResponseXML(iRequest_ID, clsDBUpdate.xmlType.LoadBankingResponse, Response)

                ' Only these two exact declaration forms are removed: double-quoted, with upper-
                ' or lowercase utf-8. Any other spelling stays in the string.
                Response = Response.Replace(strDeclarationUpper, "")
                Response = Response.Replace(strDeclarationLower, "")

                xmlDocT24Response.XmlResolver = Nothing
                xmlDocT24Response.LoadXml(Response)

            End If
            Return xmlDocT24Response
        Catch ex As T24Connector.T24ConnectorException
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Error - T24SendReceive : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
            Throw ex
        End Try

    End Function

End Class
