' XML helpers shared by the back-end libraries.
Imports System.Xml

Public Class clsShared

    ''' <summary>
    ''' Returns the text of every element of the incoming XML whose name is in the comma-separated
    ''' strPrimaryIdentifierNodes, joined by commas in document order; "" when none is found.
    ''' </summary>
    Public Function GetRequestPrimaryIdentifier(ByVal strPrimaryIdentifierNodes As String, ByVal strInnerXml As String) As String
        Dim lstValues As New List(Of String)
        Try
            If String.IsNullOrEmpty(strPrimaryIdentifierNodes) Then Return ""
            Dim xmlDocRequest As New XmlDocument
            xmlDocRequest.XmlResolver = Nothing
            xmlDocRequest.LoadXml(strInnerXml)
            Dim arrNodeNames() As String = Array.ConvertAll(strPrimaryIdentifierNodes.Split(","c), Function(s) s.Trim)
            For Each xmlNode As XmlNode In xmlDocRequest.SelectNodes("//*")
                If Array.IndexOf(arrNodeNames, xmlNode.LocalName) >= 0 AndAlso xmlNode.InnerText.Trim <> "" Then
                    lstValues.Add(xmlNode.InnerText.Trim)
                End If
            Next
        Catch ex As Exception
            clsWriteErrorLog.WriteLogFilethrd("Error - GetRequestPrimaryIdentifier : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
        End Try
        Return String.Join(",", lstValues)
    End Function

    ''' <summary>
    ''' Returns a copy of the outgoing request in which the text of every element named in the
    ''' comma-separated strXmlSecureParam is masked; the copy is the one kept in the database.
    ''' </summary>
    Public Function UpdateSecureParamInCoreBankingReq(ByVal strRequest As String, ByVal strXmlSecureParam As String) As String
        If String.IsNullOrEmpty(strXmlSecureParam) Then Return strRequest
        Dim xmlDocRequest As New XmlDocument
        xmlDocRequest.XmlResolver = Nothing
        xmlDocRequest.LoadXml(strRequest)
        Dim arrNodeNames() As String = Array.ConvertAll(strXmlSecureParam.Split(","c), Function(s) s.Trim)
        For Each xmlNode As XmlNode In xmlDocRequest.SelectNodes("//*")
            If Array.IndexOf(arrNodeNames, xmlNode.LocalName) >= 0 Then xmlNode.InnerText = "****"
        Next
        Return xmlDocRequest.InnerXml
    End Function

End Class
