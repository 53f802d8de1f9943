' STAND-IN for the exception of the outside connector library T24Connector: thrown when the
' core-banking service can't be reached, with the cause as InnerException.
Public Class T24ConnectorException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
