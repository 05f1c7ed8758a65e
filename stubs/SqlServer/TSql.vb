' Stands in for Microsoft SQL Server (and, in CSV mode, for the Microsoft Text Driver) for testing here:
' turns the T-SQL the program sends into SQLite statements, runs them and describes their results in
' SQL Server types. A handful of regular expressions over the text, not a SQL engine.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' One column of a result set and the SQL Server type it is sent as.
''' </summary>
Public Class ResultColumn
    Public Name As String
    ''' <summary>int, bigint, float, decimal, bit, datetime or nvarchar.</summary>
    Public Kind As String
    Public Precision As Byte = 18
    Public Scale As Byte = 0
    ''' <summary>True for an nvarchar column holding a value over 4000 characters (sent as nvarchar(max)).</summary>
    Public IsMax As Boolean
End Class

''' <summary>
''' What one statement gave: a result set (Columns is set), a row count, or neither (RowCount -1).
''' </summary>
Public Class StatementResult
    Public Columns As List(Of ResultColumn)
    Public Rows As New List(Of Object())
    Public RowCount As Long = -1
End Class

''' <summary>
''' Runs T-SQL batches on one SQLite connection.
''' </summary>
Public Class TSqlRunner
    Implements IDisposable

    Private Const I As RegexOptions = RegexOptions.IgnoreCase
    ' SET options that may share a line with other statements (FreeTDS: SET FMTONLY ON select ... SET FMTONLY OFF).
    Private Const SetOption As String = "\bSET\s+(FMTONLY|NOCOUNT|TEXTSIZE|ROWCOUNT|ANSI_\w+|QUOTED_IDENTIFIER|ARITHABORT|CONCAT_NULL_YIELDS_NULL|IMPLICIT_TRANSACTIONS|XACT_ABORT|DATEFIRST|DATEFORMAT|LANGUAGE|LOCK_TIMEOUT|NUMERIC_ROUNDABORT|CURSOR_CLOSE_ON_COMMIT)\s+[\w-]+|\bSET\s+TRANSACTION\s+ISOLATION\s+LEVEL\s+(READ\s+\w+|REPEATABLE\s+READ|SNAPSHOT|SERIALIZABLE)"
    ' Words that begin a new statement when they start a line outside parentheses.
    Private Const StatementStart As String = "^(CREATE|INSERT|UPDATE|DELETE|DROP|USE|PRINT)\b"

    Private ReadOnly mCon As SqliteConnection
    Private ReadOnly mCsvMode As Boolean
    Private mFmtOnly As Boolean

    Public Sub New(con As SqliteConnection, csvMode As Boolean)
        mCon = con
        mCsvMode = csvMode
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mCon.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the statements of a batch in order, adding one result per statement. The first error is
    ''' thrown; the results before it stay in the list.
    ''' </summary>
    Public Sub Run(sql As String, params As Dictionary(Of String, Object), results As List(Of StatementResult))
        Dim lits As New List(Of String)
        Dim code As String = Protect(sql, lits)
        code = Regex.Replace(code, SetOption, ";$0;", I)
        For Each statement As String In Split(code)
            Dim s As String = statement.Trim()
            If s = "" Then Continue For
            Dim verb As String = Regex.Match(s, "^\w*").Value.ToUpperInvariant()
            Select Case verb
                Case "SET"
                    Dim m As Match = Regex.Match(s, "^SET\s+FMTONLY\s+(ON|OFF)", I)
                    If m.Success Then mFmtOnly = m.Groups(1).Value.ToUpperInvariant() = "ON"
                    results.Add(New StatementResult)
                Case "USE", "PRINT"
                    results.Add(New StatementResult)
                Case Else
                    results.Add(Execute(verb, Translate(s, lits), params))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Replaces each string literal and quoted name with a marker (\x01 n \x02) and keeps its SQLite
    ''' form in lits: 'x' and N'x' become 'x', [x] and "x" become "x". Comments are dropped.
    ''' </summary>
    Private Shared Function Protect(sql As String, lits As List(Of String)) As String
        Dim sb As New StringBuilder
        Dim pos As Integer = 0
        While pos < sql.Length
            Dim c As Char = sql(pos)
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                Dim close As Char = If(c = "["c, "]"c, c)
                Dim body As New StringBuilder
                Dim j As Integer = pos + 1
                While j < sql.Length
                    If sql(j) = close Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = close Then
                            body.Append(close)
                            j += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    body.Append(sql(j))
                    j += 1
                End While
                If c = "'"c Then
                    ' N'x' is the same string to SQLite.
                    If sb.Length > 0 AndAlso Char.ToUpperInvariant(sb(sb.Length - 1)) = "N"c AndAlso
                       (sb.Length = 1 OrElse Not (Char.IsLetterOrDigit(sb(sb.Length - 2)) OrElse sb(sb.Length - 2) = "_"c)) Then
                        sb.Length -= 1
                    End If
                    lits.Add("'" & body.ToString().Replace("'", "''") & "'")
                Else
                    lits.Add("""" & body.ToString().Replace("""", """""") & """")
                End If
                sb.Append(ChrW(1)).Append(lits.Count - 1).Append(ChrW(2))
                pos = j + 1
            ElseIf c = "-"c AndAlso pos + 1 < sql.Length AndAlso sql(pos + 1) = "-"c Then
                While pos < sql.Length AndAlso sql(pos) <> vbLf
                    pos += 1
                End While
            ElseIf c = "/"c AndAlso pos + 1 < sql.Length AndAlso sql(pos + 1) = "*"c Then
                Dim j As Integer = sql.IndexOf("*/", pos + 2, StringComparison.Ordinal)
                pos = If(j < 0, sql.Length, j + 2)
                sb.Append(" "c)
            Else
                sb.Append(c)
                pos += 1
            End If
        End While
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Splits protected text into statements at semicolons, and where a line outside parentheses
    ''' starts with a word that begins a statement.
    ''' </summary>
    Private Shared Function Split(code As String) As List(Of String)
        Dim statements As New List(Of String)
        Dim current As New StringBuilder
        Dim depth As Integer = 0
        Dim lineStart As Boolean = True
        For pos As Integer = 0 To code.Length - 1
            Dim c As Char = code(pos)
            If lineStart AndAlso Not Char.IsWhiteSpace(c) Then
                lineStart = False
                If depth = 0 AndAlso current.ToString().Trim() <> "" AndAlso
                   Regex.IsMatch(code.Substring(pos, Math.Min(20, code.Length - pos)), StatementStart, I) Then
                    statements.Add(current.ToString())
                    current.Clear()
                End If
            End If
            Select Case c
                Case ";"c
                    statements.Add(current.ToString())
                    current.Clear()
                    Continue For
                Case "("c : depth += 1
                Case ")"c : depth -= 1
                Case vbLf(0) : lineStart = True
            End Select
            current.Append(c)
        Next
        statements.Add(current.ToString())
        Return statements
    End Function

    ''' <summary>
    ''' The SQLite form of one protected statement, with its literals put back.
    ''' </summary>
    Private Function Translate(s As String, lits As List(Of String)) As String
        s = Regex.Replace(s, "\b(\w+\s*\.\s*)?dbo\s*\.\s*", "", I)
        s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", I)
        s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", I)
        s = Regex.Replace(s, "\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", "last_insert_rowid()", I)
        s = Regex.Replace(s, "\bIDENT_CURRENT\s*\(\s*\x01(\d+)\x02\s*\)",
            Function(m As Match)
                Dim table As String = lits(CInt(m.Groups(1).Value)).Trim("'"c).Replace("[", "").Replace("]", "")
                table = table.Substring(table.LastIndexOf("."c) + 1)
                lits.Add("'" & table.Replace("'", "''") & "'")
                Return "(SELECT IFNULL((SELECT seq FROM sqlite_sequence WHERE name = " & ChrW(1) & (lits.Count - 1) & ChrW(2) & " COLLATE NOCASE), 1))"
            End Function, I)
        Dim top As Match = Regex.Match(s, "^SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s", I)
        If top.Success Then s = "SELECT " & top.Groups(1).Value & s.Substring(top.Length) & " LIMIT " & top.Groups(2).Value
        If mCsvMode Then s = Regex.Replace(s, "(?<![\w\x02""])([A-Za-z_]\w*\.csv)\b", """$1""", I)
        If Regex.IsMatch(s, "^CREATE\s+TABLE\b", I) Then s = CreateTable(s)
        Return Regex.Replace(s, "\x01(\d+)\x02", Function(m As Match) lits(CInt(m.Groups(1).Value)))
    End Function

    ''' <summary>
    ''' CREATE TABLE for SQLite: IDENTITY(1,1) becomes INTEGER PRIMARY KEY AUTOINCREMENT, text columns
    ''' compare without case (as SQL Server's default collation does), storage options are dropped.
    ''' The declared types stay, so that result columns can be typed from them.
    ''' </summary>
    Private Shared Function CreateTable(s As String) As String
        Dim m As Match = Regex.Match(s, "^CREATE\s+TABLE\s+(.+?)\s*\((.*)\)[^)]*$", I Or RegexOptions.Singleline)
        If Not m.Success Then Return s
        Dim body As String = m.Groups(2).Value
        Dim hasIdentity As Boolean = Regex.IsMatch(body, "\bIDENTITY\b", I)
        Dim defs As New List(Of String)
        Dim depth As Integer = 0
        Dim start As Integer = 0
        For pos As Integer = 0 To body.Length
            If pos < body.Length Then
                If body(pos) = "("c Then depth += 1
                If body(pos) = ")"c Then depth -= 1
                If body(pos) <> ","c OrElse depth > 0 Then Continue For
            End If
            Dim d As String = body.Substring(start, pos - start).Trim()
            start = pos + 1
            d = Regex.Replace(d, "\b(NON)?CLUSTERED\b|\bWITH\s*\([^)]*\)|\bON\s+(PRIMARY\b|\x01\d+\x02)", "", I)
            If Regex.IsMatch(d, "^(CONSTRAINT|PRIMARY\s+KEY|UNIQUE|FOREIGN\s+KEY|CHECK|INDEX)\b", I) Then
                If Not (hasIdentity AndAlso Regex.IsMatch(d, "\bPRIMARY\s+KEY\b", I)) Then defs.Add(d)
                Continue For
            End If
            Dim col As Match = Regex.Match(d, "^(\S+)\s+(\w+)\s*(\([\w\s,]*\))?(.*)$", RegexOptions.Singleline)
            If Not col.Success Then
                defs.Add(d)
                Continue For
            End If
            Dim typeName As String = col.Groups(2).Value
            Dim args As String = col.Groups(3).Value
            Dim rest As String = col.Groups(4).Value
            If Regex.IsMatch(rest, "\bIDENTITY\b", I) Then
                rest = Regex.Replace(rest, "\bIDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?|\bPRIMARY\s+KEY\b", "", I)
                defs.Add(col.Groups(1).Value & " INTEGER PRIMARY KEY AUTOINCREMENT " & rest.Trim())
                Continue For
            End If
            If Regex.IsMatch(args, "max", I) Then args = ""
            If Regex.IsMatch(typeName, "^(n?(var)?char|n?text|sysname)$", I) Then
                rest = Regex.Replace(rest, "\bCOLLATE\s+\w+", "", I) & " COLLATE NOCASE"
            End If
            defs.Add(col.Groups(1).Value & " " & typeName & args & " " & rest.Trim())
        Next
        Return "CREATE TABLE " & m.Groups(1).Value & " (" & String.Join(", ", defs) & ")"
    End Function

    ''' <summary>
    ''' Runs one SQLite statement. Parameters named in it are bound from params (names compared
    ''' without case); dates as 'yyyy-MM-dd HH:mm:ss[.fff]' text, decimals as doubles, bits as 0/1.
    ''' </summary>
    Private Function Execute(verb As String, sql As String, params As Dictionary(Of String, Object)) As StatementResult
        Dim result As New StatementResult
        If mFmtOnly AndAlso verb <> "SELECT" Then Return result
        Using cmd As SqliteCommand = mCon.CreateCommand()
            cmd.CommandText = sql
            If params IsNot Nothing Then
                ' Literals are back in the text, so names are taken from outside quotes only.
                For Each m As Match In Regex.Matches(Regex.Replace(sql, "'[^']*'|""[^""]*""", ""), "@\w+")
                    If cmd.Parameters.Contains(m.Value) OrElse Not params.ContainsKey(m.Value) Then Continue For
                    cmd.Parameters.AddWithValue(m.Value, ToSqlite(params(m.Value)))
                Next
            End If
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                If rd.FieldCount = 0 Then
                    If verb = "INSERT" OrElse verb = "UPDATE" OrElse verb = "DELETE" Then result.RowCount = rd.RecordsAffected
                    Return result
                End If
                ' Declared types are known before the first Read (without "(p,s)"); an expression
                ' gets the storage class of its first value.
                Dim declared(rd.FieldCount - 1) As String
                For c As Integer = 0 To rd.FieldCount - 1
                    declared(c) = rd.GetDataTypeName(c)
                    If Regex.IsMatch(declared(c), "^(decimal|numeric)$", I) Then declared(c) = FullType(rd, c)
                Next
                Dim raw As New List(Of Object())
                Do While Not mFmtOnly AndAlso rd.Read()
                    Dim values(rd.FieldCount - 1) As Object
                    rd.GetValues(values)
                    raw.Add(values)
                Loop
                result.Columns = New List(Of ResultColumn)
                For c As Integer = 0 To rd.FieldCount - 1
                    result.Columns.Add(DescribeColumn(rd.GetName(c), declared(c), raw, c))
                Next
                For Each values As Object() In raw
                    For c As Integer = 0 To values.Length - 1
                        values(c) = ConvertValue(result.Columns(c), values(c))
                    Next
                    result.Rows.Add(values)
                Next
                If Not mFmtOnly Then result.RowCount = raw.Count
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The declared type of a result column with its precision and scale, from its table's definition.
    ''' </summary>
    Private Function FullType(rd As SqliteDataReader, c As Integer) As String
        Dim schema As System.Data.DataRow = rd.GetSchemaTable().Rows(c)
        Using cmd As SqliteCommand = mCon.CreateCommand()
            cmd.CommandText = "SELECT type FROM pragma_table_info(@t) WHERE name = @c"
            cmd.Parameters.AddWithValue("@t", If(schema("BaseTableName"), ""))
            cmd.Parameters.AddWithValue("@c", If(schema("BaseColumnName"), ""))
            Return If(cmd.ExecuteScalar(), rd.GetDataTypeName(c)).ToString()
        End Using
    End Function

    Private Shared Function ToSqlite(value As Object) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        If TypeOf value Is Date Then
            Dim d As Date = CDate(value)
            Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
        If TypeOf value Is Decimal Then Return CDbl(value)
        Return value
    End Function

    ''' <summary>
    ''' The SQL Server type of a result column: from the column's declared type, or for an expression
    ''' from its values (whole numbers int, or bigint when one is past Int32; reals float; else nvarchar).
    ''' A column whose values do not fit its declared type is sent as nvarchar.
    ''' </summary>
    Private Shared Function DescribeColumn(name As String, declared As String, rows As List(Of Object()), c As Integer) As ResultColumn
        Dim col As New ResultColumn With {.Name = name, .Kind = "nvarchar"}
        Dim m As Match = Regex.Match(If(declared, ""), "^\s*(\w+)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\))?")
        Dim baseType As String = m.Groups(1).Value.ToLowerInvariant()
        Dim values = rows.Select(Function(r) r(c)).Where(Function(v) Not IsDBNull(v)).ToList()
        Select Case baseType
            Case "int", "smallint", "tinyint" : col.Kind = "int"
            Case "bigint" : col.Kind = "bigint"
            Case "bit" : col.Kind = "bit"
            Case "float", "real", "double" : col.Kind = "float"
            Case "datetime", "datetime2", "date", "smalldatetime" : col.Kind = "datetime"
            Case "money", "smallmoney"
                col.Kind = "decimal" : col.Precision = 19 : col.Scale = 4
            Case "decimal", "numeric"
                col.Kind = "decimal"
                If m.Groups(2).Success Then col.Precision = CByte(Math.Min(28, CInt(m.Groups(2).Value)))
                If m.Groups(3).Success Then col.Scale = CByte(Math.Min(CInt(col.Precision), CInt(m.Groups(3).Value)))
            Case "integer", "blob", ""
                If values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Long) Then
                    col.Kind = If(values.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), "int", "bigint")
                ElseIf values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
                    col.Kind = "float"
                ElseIf values.Count = 0 AndAlso baseType = "integer" Then
                    col.Kind = "int"
                End If
        End Select
        Try
            For Each v As Object In values
                ConvertValue(col, v)
            Next
        Catch ex As Exception
            col.Kind = "nvarchar"
        End Try
        If col.Kind = "nvarchar" Then col.IsMax = values.Any(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture).Length > 4000)
        Return col
    End Function

    ''' <summary>
    ''' A SQLite value as the .NET value of the column's kind (Nothing for NULL).
    ''' </summary>
    Private Shared Function ConvertValue(col As ResultColumn, value As Object) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Select Case col.Kind
            Case "int" : Return Convert.ToInt32(value, inv)
            Case "bigint" : Return Convert.ToInt64(value, inv)
            Case "float" : Return Convert.ToDouble(value, inv)
            Case "decimal" : Return Math.Round(Convert.ToDecimal(value, inv), col.Scale)
            Case "bit"
                If TypeOf value Is String Then Return Boolean.Parse(CStr(value))
                Return Convert.ToInt64(value, inv) <> 0
            Case "datetime"
                If TypeOf value Is String Then Return Date.Parse(CStr(value), inv)
                Throw New FormatException("not a date")
            Case Else
                If TypeOf value Is Byte() Then Return BitConverter.ToString(CType(value, Byte())).Replace("-", "")
                If TypeOf value Is Double Then Return CDbl(value).ToString("R", inv)
                Return Convert.ToString(value, inv)
        End Select
    End Function

End Class
