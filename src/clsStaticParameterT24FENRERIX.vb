' Exposes process-wide settings for the core banking link. It holds two in-memory credential
' values that callers set, plus read-only values that GetConfigValue fetches from appSettings on
' every access. Nothing is cached, so each read reflects what ConfigurationManager currently
' returns.
Imports CommonLib.clsStaticParameter

Public Class clsStaticParameterT24FENRERIX
    ''' <summary>
    ''' These shared fields start empty and hold whatever value the last caller set, for every user
    ''' of the class in the process.
    ''' </summary>
    Private Shared _userName As String = ""
    Private Shared _password As String = ""

    Public Shared Property userNameT24() As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property

    Public Shared Property passwordT24() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Public Shared ReadOnly Property ChannelNameT24() As String
        Get
            ChannelNameT24 = GetConfigValue("channelName")
        End Get
    End Property
    Public Shared ReadOnly Property ServiceURLT24() As String
        Get
            ServiceURLT24 = GetConfigValue("T24ServiceURL")
        End Get
    End Property

    Public Shared ReadOnly Property SecureKey() As String
        Get
            SecureKey = GetConfigValue("SecureKey")
        End Get
    End Property

    ''' <summary>
    ''' Returns the appSettings value for the key, cut to iValueLenth characters when a length is
    ''' given; for example, "abcdef" with 4 gives "abcd". With the default of -1 the key is read a
    ''' second time, untruncated. If anything throws, the error is logged and whatever was read so
    ''' far is returned instead of rethrowing.
    ''' </summary>
    Public Shared Function GetConfigValue(ByVal strConfigKey As String, Optional ByVal iValueLenth As Integer = -1) As String
        Dim strConfigValue As String
        strConfigValue = ""
        Try
            strConfigValue = System.Configuration.ConfigurationManager.AppSettings(strConfigKey)

            If Not iValueLenth = -1 Then
                strConfigValue = Left(strConfigValue, iValueLenth)
            Else
                strConfigValue = System.Configuration.ConfigurationManager.AppSettings(strConfigKey)
            End If

        Catch ex As Exception
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Error in Config File : ", ex.StackTrace, Err.Number, ex.Message & " Source : " & ex.Source)
        End Try
        Return strConfigValue
    End Function

End Class
