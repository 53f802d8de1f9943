' Data access for the back-end libraries on the program's PostgreSQL database. The connection
' string is the config file's connection string named VeldeTraDB.
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports Npgsql

Public Class NewDal

    Friend Shared ReadOnly Property ConnectionString() As String
        Get
            ConnectionString = ConfigurationManager.ConnectionStrings("VeldeTraDB").ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Runs the command text and returns the first column of the first row, or Nothing when there
    ''' is no row. A stored-procedure call written as its name followed by @Name = 'value' pairs,
    ''' such as UspGetErrorDesc @RespCode = 'XYZ', runs as a call of that function with those
    ''' named parameters; any other text runs as it is.
    ''' </summary>
    Public Function ExecScalerQuiery(ByVal sql As String) As Object
        Using objConnection As New NpgsqlConnection(ConnectionString)
            objConnection.Open()
            Using objCommand As New NpgsqlCommand(sql, objConnection)
                Dim objCall As Match = Regex.Match(sql, "^\s*(\w+)((?:\s*,?\s*@\w+\s*=\s*'(?:[^']|'')*')*)\s*$")
                If objCall.Success Then
                    Dim lstArguments As New List(Of String)
                    For Each objParam As Match In Regex.Matches(objCall.Groups(2).Value, "@(\w+)\s*=\s*'((?:[^']|'')*)'")
                        lstArguments.Add(objParam.Groups(1).Value & " => @" & objParam.Groups(1).Value)
                        objCommand.Parameters.AddWithValue(objParam.Groups(1).Value, objParam.Groups(2).Value.Replace("''", "'"))
                    Next
                    objCommand.CommandText = "SELECT " & objCall.Groups(1).Value & "(" & String.Join(", ", lstArguments) & ")"
                End If
                Dim objResult As Object = objCommand.ExecuteScalar()
                If objResult Is DBNull.Value Then objResult = Nothing
                Return objResult
            End Using
        End Using
    End Function

End Class
