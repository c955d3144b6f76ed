' Part of the stand-in for SQL Server's client classes (System.Data.SqlClient), which hand the SQL
' on to SQLite: the one place where the SQL Server forms that the project's SQL uses and SQLite
' lacks are rewritten on the way, and where values are typed as SQL Server would type them.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace System.Data.SqlClient

    Friend Module SqlDialect

        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        ' UPDATE T SET ... FROM T INNER JOIN X ON cond WHERE w (SQLite must not repeat T in FROM).
        Private ReadOnly UpdateJoin As New Regex("^\s*UPDATE\s+(\w+)\s+SET\s+(.+?)\s+FROM\s+\1\s+INNER\s+JOIN\s+(\w+)\s+ON\s+(.+?)\s+WHERE\s+(.+)$", Opt)

        ''' <summary>
        ''' Outside quoted literals: drops dbo. and [dbo]. prefixes, LEN( becomes length(, YEAR(x)
        ''' the year as an integer, and a + next to a quoted literal ||. Quoted literals: 'True' and
        ''' 'False' become 1 and 0, dates 'M-d-yyyy' and 'yyyy-MM-dd' midnight as stored. Then
        ''' UPDATE T SET s FROM T INNER JOIN X ON c WHERE w becomes UPDATE T SET s FROM X WHERE (c) AND (w).
        ''' </summary>
        Function Translate(sql As String) As String
            ' Even items are SQL text, odd items the quoted literals between them.
            Dim parts As String() = Regex.Split(sql, "('(?:[^']|'')*')")
            For i As Integer = 0 To parts.Length - 1
                If i Mod 2 = 1 Then
                    parts(i) = TranslateLiteral(parts(i))
                    Continue For
                End If
                Dim s As String = parts(i)
                s = Regex.Replace(s, "(\[dbo\]|\bdbo)\.", "", Opt)
                s = Regex.Replace(s, "\bLEN\s*\(", "length(", Opt)
                s = Regex.Replace(s, "\bYEAR\s*\(([^()]*)\)", "CAST(strftime('%Y', $1) AS INTEGER)", Opt)
                If i > 0 Then s = Regex.Replace(s, "^(\s*)\+", "$1||")
                If i < parts.Length - 1 Then s = Regex.Replace(s, "\+(\s*)$", "||$1")
                parts(i) = s
            Next
            Return UpdateJoin.Replace(String.Concat(parts), "UPDATE $1 SET $2 FROM $3 WHERE ($4) AND ($5)")
        End Function

        Private Function TranslateLiteral(quoted As String) As String
            Dim text As String = quoted.Substring(1, quoted.Length - 2)
            If text.Equals("True", StringComparison.OrdinalIgnoreCase) Then Return "1"
            If text.Equals("False", StringComparison.OrdinalIgnoreCase) Then Return "0"
            Dim d As Date
            If Date.TryParseExact(text, {"M-d-yyyy", "yyyy-MM-dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                Return "'" & FormatDate(d) & "'"
            End If
            Return quoted
        End Function

        ''' <summary>Dates are stored and compared as text in this form.</summary>
        Function FormatDate(d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A parameter value as SQLite is given it: dates as text, booleans as 1/0.</summary>
        Function ToSqlite(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date Then Return FormatDate(CDate(value))
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            Return value
        End Function

        ' The .NET type SQL Server gives a column of each declared type.
        Private ReadOnly ClrTypes As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase) From {
            {"BIT", GetType(Boolean)}, {"INT", GetType(Integer)}, {"SMALLINT", GetType(Integer)},
            {"TINYINT", GetType(Integer)}, {"BIGINT", GetType(Long)}, {"REAL", GetType(Single)},
            {"FLOAT", GetType(Double)}, {"DECIMAL", GetType(Decimal)}, {"NUMERIC", GetType(Decimal)},
            {"MONEY", GetType(Decimal)}, {"DATETIME", GetType(Date)}, {"DATE", GetType(Date)},
            {"NVARCHAR", GetType(String)}, {"VARCHAR", GetType(String)}, {"NCHAR", GetType(String)},
            {"CHAR", GetType(String)}, {"TEXT", GetType(String)}, {"NTEXT", GetType(String)}}

        ''' <summary>The type for a declared column type (without its size), or Nothing.</summary>
        Function ClrType(declaredType As String) As Type
            Dim t As Type = Nothing
            If declaredType IsNot Nothing Then ClrTypes.TryGetValue(declaredType, t)
            Return t
        End Function

        ''' <summary>
        ''' A SQLite value as SQL Server would give it: converted to the column's type, or, for a
        ''' computed column (type Nothing), as SQLite holds it, an integer as Integer when it fits.
        ''' </summary>
        Function FromSqlite(value As Object, type As Type) As Object
            If value Is DBNull.Value Then Return value
            If type IsNot Nothing Then Return Convert.ChangeType(value, type, CultureInfo.InvariantCulture)
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
            Return value
        End Function

    End Module

End Namespace
