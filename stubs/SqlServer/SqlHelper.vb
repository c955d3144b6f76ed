' Stand-in for the SqlHelper data-access block (Microsoft.ApplicationBlocks.Data.SqlHelper), only
' the forms the project calls. It hands the SQL on to SQLite through the System.Data.SqlClient
' stand-in beside it.
Imports System.Data.SqlClient

Namespace Microsoft.ApplicationBlocks.Data

    Public NotInheritable Class SqlHelper

        Private Sub New()
        End Sub

        ''' <summary>A DataSet with one table, named "Table", typed as SqlDataReader types values.</summary>
        Public Shared Function ExecuteDataset(connectionString As String, commandType As CommandType, commandText As String, ParamArray commandParameters As SqlParameter()) As DataSet
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using reader As SqlDataReader = NewCommand(con, commandType, commandText, commandParameters).ExecuteReader()
                    Dim ds As New DataSet()
                    ds.Tables.Add(reader.ReadTable())
                    Return ds
                End Using
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(connectionString As String, commandType As CommandType, commandText As String, ParamArray commandParameters As SqlParameter()) As Integer
            Using con As New SqlConnection(connectionString)
                con.Open()
                Return NewCommand(con, commandType, commandText, commandParameters).ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Shared Function ExecuteScalar(connectionString As String, commandType As CommandType, commandText As String, ParamArray commandParameters As SqlParameter()) As Object
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using reader As SqlDataReader = NewCommand(con, commandType, commandText, commandParameters).ExecuteReader()
                    Return If(reader.Read(), reader.GetValue(0), Nothing)
                End Using
            End Using
        End Function

        ''' <summary>The reader owns its connection and closes it when it is closed.</summary>
        Public Shared Function ExecuteReader(connectionString As String, commandType As CommandType, commandText As String, ParamArray commandParameters As SqlParameter()) As SqlDataReader
            Dim con As New SqlConnection(connectionString)
            Try
                con.Open()
                Return NewCommand(con, commandType, commandText, commandParameters).ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                con.Dispose()
                Throw
            End Try
        End Function

        Private Shared Function NewCommand(con As SqlConnection, commandType As CommandType, commandText As String, commandParameters As SqlParameter()) As SqlCommand
            If commandType <> CommandType.Text Then Throw New NotSupportedException("Only CommandType.Text is supported.")
            Dim cmd As New SqlCommand(commandText, con)
            cmd.AddParameters(commandParameters)
            Return cmd
        End Function

    End Class

End Namespace
