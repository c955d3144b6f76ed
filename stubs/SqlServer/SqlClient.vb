' Stand-in for SQL Server's client classes (System.Data.SqlClient: SqlConnection, SqlCommand,
' SqlParameter, SqlDataReader), only the members the project calls. It hands the SQL on to SQLite
' through Microsoft.Data.Sqlite; connection strings are SQLite ones.
Imports Microsoft.Data.Sqlite

Namespace System.Data.SqlClient

    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Connection As SqliteConnection

        Public Sub New(connectionString As String)
            Connection = New SqliteConnection(connectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class SqlParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub
    End Class

    ''' <summary>Runs SQL Server text on SQLite, translated by SqlDialect.</summary>
    Public Class SqlCommand
        Private ReadOnly _command As SqliteCommand

        Public Sub New(commandText As String, connection As SqlConnection)
            _command = connection.Connection.CreateCommand()
            _command.CommandText = SqlDialect.Translate(commandText)
        End Sub

        Friend Sub AddParameters(parameters As SqlParameter())
            For Each p As SqlParameter In If(parameters, Array.Empty(Of SqlParameter)())
                If p IsNot Nothing Then _command.Parameters.AddWithValue(p.ParameterName, SqlDialect.ToSqlite(p.Value))
            Next
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return _command.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Return New SqlDataReader(_command.ExecuteReader())
        End Function

        Friend Function ExecuteReader(behavior As CommandBehavior) As SqlDataReader
            Return New SqlDataReader(_command.ExecuteReader(behavior))
        End Function
    End Class

    ''' <summary>
    ''' Gives each value the type SQL Server would: from the column's declared type in the schema,
    ''' or, for a computed column, from the SQLite value.
    ''' </summary>
    Public Class SqlDataReader
        Implements IDisposable

        Private ReadOnly _reader As SqliteDataReader
        Private ReadOnly _types As Type()   ' Nothing for a computed column

        Friend Sub New(reader As SqliteDataReader)
            _reader = reader
            ReDim _types(reader.FieldCount - 1)
            If reader.FieldCount = 0 Then Return
            Dim schema As DataTable = reader.GetSchemaTable()
            For i As Integer = 0 To reader.FieldCount - 1
                If Not CBool(schema.Rows(i)("IsExpression")) Then _types(i) = SqlDialect.ClrType(reader.GetDataTypeName(i))
            Next
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _reader.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(_reader.GetOrdinal(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Public Sub Close()
            _reader.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _reader.Dispose()
        End Sub

        Public Function GetName(i As Integer) As String
            Return _reader.GetName(i)
        End Function

        Public Function GetValue(i As Integer) As Object
            ' Values are typed by the declared-type table, so a SMALLINT or TINYINT column comes
            ' back as Integer here, where SqlClient gives Short and Byte.
            Return SqlDialect.FromSqlite(_reader.GetValue(i), _types(i))
        End Function

        Public Function IsDBNull(i As Integer) As Boolean
            Return _reader.IsDBNull(i)
        End Function

        Public Function GetString(i As Integer) As String
            ' On a null value, casting DBNull throws InvalidCastException here, where SqlClient
            ' throws SqlNullValueException. GetBoolean and GetFloat behave the same way.
            Return DirectCast(GetValue(i), String)
        End Function

        Public Function GetBoolean(i As Integer) As Boolean
            Return DirectCast(GetValue(i), Boolean)
        End Function

        Public Function GetFloat(i As Integer) As Single
            Return DirectCast(GetValue(i), Single)
        End Function

        ''' <summary>
        ''' Reads the remaining rows into a table named "Table". A computed column takes the
        ''' widest type of its values (Integer and Long give Long; with Double, Double).
        ''' </summary>
        Friend Function ReadTable() As DataTable
            Dim rows As New List(Of Object())
            While Read()
                Dim values(FieldCount - 1) As Object
                For i As Integer = 0 To FieldCount - 1
                    values(i) = GetValue(i)
                Next
                rows.Add(values)
            End While
            Dim table As New DataTable("Table")
            For i As Integer = 0 To FieldCount - 1
                Dim col As Integer = i
                Dim found As Type() = rows.Where(Function(r) r(col) IsNot DBNull.Value).Select(Function(r) r(col).GetType()).Distinct().ToArray()
                Dim type As Type = _types(i)
                If type Is Nothing Then
                    If found.Length = 1 Then
                        type = found(0)
                    ElseIf found.Length > 1 AndAlso found.All(Function(t) t Is GetType(Integer) OrElse t Is GetType(Long)) Then
                        type = GetType(Long)
                    ElseIf found.Length > 1 AndAlso found.All(Function(t) t Is GetType(Integer) OrElse t Is GetType(Long) OrElse t Is GetType(Double)) Then
                        type = GetType(Double)
                    Else
                        ' A computed column that is all null, or that mixes types beyond Integer,
                        ' Long and Double, becomes Object here. SQL Server gives every expression
                        ' column its own type.
                        type = GetType(Object)
                    End If
                End If
                table.Columns.Add(GetName(i), type)
            Next
            For Each values As Object() In rows
                table.Rows.Add(values)
            Next
            Return table
        End Function
    End Class

End Namespace
