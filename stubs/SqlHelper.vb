' Stand-in for Microsoft.ApplicationBlocks.Data.SqlHelper (the Data Access Application Block, not
' served by NuGet): the members the program calls, doing the work with SqlClient.
Imports System.Data.SqlClient

Namespace Microsoft.ApplicationBlocks.Data
    Public NotInheritable Class SqlHelper

        Private Shared Function Prepare(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As SqlCommand
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = commandType
            ' Parameters are attached as given and stay attached, unlike the library's SqlHelper,
            ' which replaces Nothing input values with DBNull and clears the command's parameters
            ' after running so they can be reused.
            If commandParameters IsNot Nothing Then command.Parameters.AddRange(commandParameters)
            Return command
        End Function

        Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Return Prepare(connection, commandType, commandText, commandParameters).ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Return Prepare(connection, commandType, commandText, commandParameters).ExecuteNonQuery()
            End Using
        End Function

        Public Shared Function ExecuteDataset(ByVal transaction As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Dim command As SqlCommand = Prepare(transaction.Connection, commandType, commandText, Nothing)
            command.Transaction = transaction
            Dim result As New DataSet
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
            Return result
        End Function
    End Class
End Namespace
