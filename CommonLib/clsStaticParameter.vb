' Process-wide settings shared by the back-end libraries. Every value is read from the
' appSettings section of the running program's config file on each access.
Imports System.Configuration

Public Class clsStaticParameter

    ''' <summary>
    ''' The configured deployment mode by ordinal: 0 Stub, 1 Testing, 2 Production.
    ''' </summary>
    Public Shared ReadOnly Property DeploymentMode() As Integer
        Get
            DeploymentMode = CInt(GetConfigValue("DeploymentMode"))
        End Get
    End Property

    ''' <summary>
    ''' The folder of prepared core-banking replies read in Stub mode; it must end with a path
    ''' separator, because the file name is appended to it as it is.
    ''' </summary>
    Public Shared ReadOnly Property PathReqRespFolder_Stub() As String
        Get
            PathReqRespFolder_Stub = GetConfigValue("PathReqRespFolder_Stub")
        End Get
    End Property

    ''' <summary>
    ''' Response code of the error document sent when a core-banking reply can't be converted.
    ''' </summary>
    Public Shared ReadOnly Property ErrorRespCodeXMLTransformation() As String
        Get
            ErrorRespCodeXMLTransformation = "XMLTRANSFORMATION"
        End Get
    End Property

    ''' <summary>
    ''' Response code of the error document sent when the core-banking system can't be reached.
    ''' </summary>
    Public Shared ReadOnly Property ErrorRespCodeCommunicationFailed() As String
        Get
            ErrorRespCodeCommunicationFailed = "COMMUNICATIONFAILED"
        End Get
    End Property

    ''' <summary>
    ''' Returns the appSettings value for the key, cut to iValueLenth characters when a length is
    ''' given. If anything throws, the error is logged and whatever was read so far is returned.
    ''' </summary>
    Public Shared Function GetConfigValue(ByVal strConfigKey As String, Optional ByVal iValueLenth As Integer = -1) As String
        Dim strConfigValue As String = ""
        Try
            strConfigValue = ConfigurationManager.AppSettings(strConfigKey)
            If Not iValueLenth = -1 Then
                strConfigValue = Left(strConfigValue, iValueLenth)
            End If
        Catch ex As Exception
            clsWriteErrorLog.WriteLogFilethrd("Error in Config File : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
        End Try
        Return strConfigValue
    End Function

End Class
