' STAND-IN for the outside connector library T24Connector and the core-banking server behind
' it, neither of which can be had here. It sends nothing over the network: each OFSML request is
' answered here, computed from the request itself and from the enquiry records kept in
' T24EnquiryData.xml beside this file.
Imports System.Threading
Imports System.Xml

Public Class clsT24ServiceConnector

    Private ReadOnly strServiceUrl As String
    Private Shared iLastTransactionNo As Integer = 0

    Public Sub New(ByVal serviceUrl As String)
        strServiceUrl = serviceUrl
    End Sub

    ''' <summary>
    ''' True when the channel is named; throws T24ConnectorException when the service URL is not
    ''' an absolute URI.
    ''' </summary>
    Public Function PingChannel(ByVal channelName As String) As Boolean
        CheckServiceUrl()
        Return Not String.IsNullOrEmpty(channelName)
    End Function

    ''' <summary>
    ''' Answers one OFSML request with the reply document, declaration included.
    ''' </summary>
    Public Function SendAndReceive(ByVal channelName As String, ByVal xmlRequest As String) As String
        CheckServiceUrl()
        Dim xmlDocRequest As New XmlDocument
        xmlDocRequest.XmlResolver = Nothing
        Try
            xmlDocRequest.LoadXml(xmlRequest)
        Catch ex As XmlException
            Throw New T24ConnectorException("The request is not well-formed XML.", ex)
        End Try

        Dim xmlDocReply As New XmlDocument
        Dim strNamespace As String = xmlDocRequest.DocumentElement.NamespaceURI
        xmlDocReply.AppendChild(xmlDocReply.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
        Dim xmlReplyRoot As XmlElement = xmlDocReply.AppendChild(xmlDocReply.CreateElement(xmlDocRequest.DocumentElement.Name, strNamespace))
        Dim xmlHeader As XmlNode = xmlDocRequest.DocumentElement("ofsmlHeader")
        If xmlHeader IsNot Nothing Then xmlReplyRoot.AppendChild(xmlDocReply.ImportNode(xmlHeader, True))
        Dim xmlServiceResponse As XmlElement = xmlReplyRoot.AppendChild(xmlDocReply.CreateElement("serviceResponse", strNamespace))

        For Each xmlOperation As XmlElement In xmlDocRequest.DocumentElement("serviceRequest").ChildNodes.OfType(Of XmlElement)()
            If xmlOperation.LocalName = "ofsStandardEnquiry" Then
                xmlServiceResponse.AppendChild(AnswerEnquiry(xmlDocReply, xmlOperation, strNamespace))
            ElseIf xmlOperation.LocalName.StartsWith("ofsTransaction") Then
                xmlServiceResponse.AppendChild(AnswerTransaction(xmlDocReply, xmlOperation, strNamespace))
            End If
        Next
        Return xmlDocReply.OuterXml
    End Function

    Private Sub CheckServiceUrl()
        Try
            Dim objUri As New Uri(strServiceUrl, UriKind.Absolute)
        Catch ex As Exception
            Throw New T24ConnectorException("Invalid T24 service URL : " & strServiceUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks the selection criteria up among the enquiry's records in the data file: status OK
    ''' with the labels and every record whose match pairs hold all the criteria, else NO-RECORDS.
    ''' </summary>
    Private Function AnswerEnquiry(ByVal xmlDocReply As XmlDocument, ByVal xmlEnquiry As XmlElement, ByVal strNamespace As String) As XmlElement
        Dim strName As String = xmlEnquiry.GetAttribute("name")
        Dim lstCriteria As New List(Of String)
        For Each xmlCriteria As XmlElement In xmlEnquiry.ChildNodes.OfType(Of XmlElement)()
            lstCriteria.Add(xmlCriteria("fieldName").InnerText & "=" & xmlCriteria("value").InnerText)
        Next

        Dim xmlDocData As New XmlDocument
        xmlDocData.XmlResolver = Nothing
        xmlDocData.Load(IO.Path.Combine(AppContext.BaseDirectory, "T24EnquiryData.xml"))
        Dim xmlReplyEnquiry As XmlElement = xmlDocReply.CreateElement("ofsStandardEnquiry", strNamespace)
        xmlReplyEnquiry.SetAttribute("name", strName)
        xmlReplyEnquiry.SetAttribute("status", "NO-RECORDS")
        For Each xmlData As XmlElement In xmlDocData.DocumentElement.ChildNodes.OfType(Of XmlElement)()
            If xmlData.GetAttribute("name") <> strName Then Continue For
            For Each xmlRecord As XmlElement In xmlData.ChildNodes.OfType(Of XmlElement)()
                Dim arrMatch() As String = xmlRecord.GetAttribute("match").Split(";"c)
                If Not lstCriteria.All(Function(strCriteria) arrMatch.Contains(strCriteria)) Then Continue For
                If xmlReplyEnquiry.GetAttribute("status") <> "OK" Then
                    xmlReplyEnquiry.SetAttribute("status", "OK")
                    For Each strLabel As String In xmlData.GetAttribute("labels").Split("|"c)
                        xmlReplyEnquiry.AppendChild(xmlDocReply.CreateElement("enquiryColumn", strNamespace)).Attributes.Append(xmlDocReply.CreateAttribute("label")).Value = strLabel
                    Next
                End If
                Dim xmlReplyRecord As XmlNode = xmlReplyEnquiry.AppendChild(xmlDocReply.CreateElement("enquiryRecord", strNamespace))
                For Each strValue As String In xmlRecord.InnerText.Split("|"c)
                    xmlReplyRecord.AppendChild(xmlDocReply.CreateElement("column", strNamespace)).InnerText = strValue
                Next
            Next
        Next
        Return xmlReplyEnquiry
    End Function

    ''' <summary>
    ''' Processes an input, authorise, reverse or delete: the reply carries the transactionId the
    ''' request names, or a new one for a new record. A transactionId element left blank fails.
    ''' </summary>
    Private Function AnswerTransaction(ByVal xmlDocReply As XmlDocument, ByVal xmlTransaction As XmlElement, ByVal strNamespace As String) As XmlElement
        Dim strApplication As String = xmlTransaction.GetAttribute("application")
        Dim xmlTransactionId As XmlElement = xmlTransaction("transactionId")
        Dim strTransactionId As String
        Dim xmlReply As XmlElement
        If xmlTransactionId Is Nothing Then
            strTransactionId = Left(strApplication.Replace(".", ""), 2) & Now.ToString("yyMMdd") & Interlocked.Increment(iLastTransactionNo).ToString("D5")
        Else
            strTransactionId = xmlTransactionId.InnerText.Trim
        End If
        If strTransactionId = "" Then
            xmlReply = xmlDocReply.CreateElement("ofsTransactionFailed", strNamespace)
        Else
            xmlReply = xmlDocReply.CreateElement("ofsTransactionProcessed", strNamespace)
        End If
        For Each strAttribute As String In {"application", "version", "operation"}
            xmlReply.SetAttribute(strAttribute, xmlTransaction.GetAttribute(strAttribute))
        Next
        xmlReply.AppendChild(xmlDocReply.CreateElement("transactionId", strNamespace)).InnerText = strTransactionId
        If strTransactionId = "" Then
            xmlReply.AppendChild(xmlDocReply.CreateElement("error", strNamespace)).InnerText = strApplication & " : TRANSACTION ID MISSING"
        End If
        Return xmlReply
    End Function

End Class
