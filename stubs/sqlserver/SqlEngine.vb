' Part of the SQL Server stand-in: the T-SQL that SqlSvConfi sends, answered from SQLite files.
' Catalog views (sys.*, INFORMATION_SCHEMA.*) are kept as plain tables in each database file and
' filled when a table is created or described; only the statements these callers send are known.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class SqlEngine

    Public ReadOnly DataFolder As String
    Public ReadOnly Password As String
    ''' <summary>All SQLite work goes through this lock, one statement at a time.</summary>
    Public ReadOnly Gate As New Object

    Private Shared ReadOnly CatalogTables() As String = {
        "CREATE TABLE sys_tables (object_id int, name nvarchar(128), schema_id int)",
        "CREATE TABLE sys_columns (object_id int, column_id int, name nvarchar(128), is_nullable bit)",
        "CREATE TABLE sys_extended_properties (class tinyint, major_id int, minor_id int, name nvarchar(128), value nvarchar(3750))",
        "CREATE TABLE INFORMATION_SCHEMA_TABLES (TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), TABLE_TYPE varchar(10))",
        "CREATE TABLE INFORMATION_SCHEMA_COLUMNS (TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), COLUMN_NAME nvarchar(128), ORDINAL_POSITION int, IS_NULLABLE varchar(3), DATA_TYPE nvarchar(128), CHARACTER_MAXIMUM_LENGTH int, NUMERIC_PRECISION tinyint, NUMERIC_SCALE int, DATETIME_PRECISION smallint, DOMAIN_NAME nvarchar(128))",
        "CREATE TABLE INFORMATION_SCHEMA_KEY_COLUMN_USAGE (CONSTRAINT_NAME nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), COLUMN_NAME nvarchar(128), ORDINAL_POSITION int)"}

    Public Sub New(ByVal dataFolder As String, ByVal password As String)
        Me.DataFolder = Path.GetFullPath(dataFolder)
        Me.Password = password
        Directory.CreateDirectory(Me.DataFolder)
        If FindDatabase("master") Is Nothing Then CreateDatabase("master")
    End Sub

    ''' <summary>The database's name as stored, compared case-insensitively; Nothing if none.</summary>
    Public Function FindDatabase(ByVal name As String) As String
        For Each storedName As String In DatabaseNames()
            If String.Equals(storedName, name, StringComparison.OrdinalIgnoreCase) Then Return storedName
        Next
        Return Nothing
    End Function

    Public Function DatabaseNames() As List(Of String)
        Dim names As List(Of String) = Directory.GetFiles(DataFolder, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToList()
        names.Sort(StringComparer.OrdinalIgnoreCase)
        Return names
    End Function

    Public Function DatabaseFile(ByVal name As String) As String
        Return Path.Combine(DataFolder, name & ".db")
    End Function

    Public Sub CreateDatabase(ByVal name As String)
        Using cn As New SqliteConnection("Data Source=" & DatabaseFile(name))
            cn.Open()
            For Each sql As String In CatalogTables
                Using cmd As New SqliteCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Runs a T-SQL script whose batches are separated by GO lines.</summary>
    Public Sub RunScript(ByVal script As String)
        Dim session As New DbSession(Me, "master")
        For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If batch.Trim() = "" Then Continue For
            Dim w As New TokenWriter
            If Not session.ExecuteBatch(batch, Nothing, w, False) Then
                Throw New InvalidOperationException("script failed: " & session.LastError & vbLf & batch)
            End If
        Next
        session.Dispose()
    End Sub

    Public Shared Function ToDate(ByVal v As Object) As DateTime
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime)
        Return DateTime.Parse(Convert.ToString(v), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Splits "decimal(10, 2)" into its lower-case name and its arguments.</summary>
    Public Shared Function ParseType(ByVal declared As String, ByRef args() As String) As String
        Dim m As Match = Regex.Match(If(declared, ""), "^\s*\[?(\w+)\]?\s*(?:\((.*)\))?")
        args = If(m.Groups(2).Success, m.Groups(2).Value.Split(","c).Select(Function(a) a.Trim()).ToArray(), New String() {})
        Return m.Groups(1).Value.ToLowerInvariant()
    End Function

    ''' <summary>The TDS type of a column declared with a SQL Server type; Nothing if unknown.</summary>
    Public Shared Function ColumnFor(ByVal declared As String) As ResultColumn
        Dim args() As String = Nothing
        Dim c As New ResultColumn
        Select Case ParseType(declared, args)
            Case "int" : c.TdsType = &H26 : c.Size = 4
            Case "bigint" : c.TdsType = &H26 : c.Size = 8
            Case "smallint" : c.TdsType = &H26 : c.Size = 2
            Case "tinyint" : c.TdsType = &H26 : c.Size = 1
            Case "bit" : c.TdsType = &H68 : c.Size = 1
            Case "decimal", "numeric"
                c.TdsType = &H6A
                c.Precision = If(args.Length > 0, CInt(args(0)), 18)
                c.Scale = If(args.Length > 1, CInt(args(1)), 0)
            Case "money", "smallmoney" : c.TdsType = &H6E : c.Size = 8
            Case "float" : c.TdsType = &H6D : c.Size = 8
            Case "real" : c.TdsType = &H6D : c.Size = 4
            Case "datetime", "smalldatetime", "datetime2" : c.TdsType = &H6F : c.Size = 8
            Case "date" : c.TdsType = &H28
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname" : c.TdsType = &HE7
            Case Else : Return Nothing
        End Select
        Return c
    End Function

End Class

''' <summary>One connection's state: its database, FMTONLY and browse mode.</summary>
Public Class DbSession
    Implements IDisposable

    Private ReadOnly _Engine As SqlEngine
    Private ReadOnly _LoginDatabase As String
    Private _Cn As SqliteConnection
    Private _FmtOnly As Boolean
    Private _Browse As Boolean
    Public CurrentDatabase As String
    Public LastError As String

    Public Sub New(ByVal engine As SqlEngine, ByVal database As String)
        _Engine = engine
        _LoginDatabase = engine.FindDatabase(database)
        Open(_LoginDatabase)
    End Sub

    Private Sub Open(ByVal database As String)
        If _Cn IsNot Nothing Then _Cn.Dispose()
        CurrentDatabase = database
        _Cn = New SqliteConnection("Data Source=" & _Engine.DatabaseFile(database) & ";Pooling=False")
        _Cn.Open()
        _Cn.CreateFunction(Of String, Long, String)("T_LEFT", Function(s, n) If(s Is Nothing, Nothing, s.Substring(0, CInt(Math.Min(s.Length, n)))))
        ' Every table of the stand-in is in the one schema dbo (schema_id 1).
        _Cn.CreateFunction(Of Long, String)("SCHEMA_NAME", Function(id) If(id = 1, "dbo", Nothing))
        Run("PRAGMA busy_timeout = 5000")
    End Sub

    ''' <summary>The reset-connection flag: back to the login's database and default SET options.</summary>
    Public Sub Reset()
        SyncLock _Engine.Gate
            _FmtOnly = False
            _Browse = False
            If CurrentDatabase <> _LoginDatabase Then Open(_LoginDatabase)
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Cn IsNot Nothing Then _Cn.Dispose()
    End Sub

    Private Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Using cmd As New SqliteCommand(sql, _Cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@v" & i, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd As New SqliteCommand(sql, _Cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@v" & i, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Splits a batch at semicolons outside quotes and brackets.</summary>
    Private Shared Function SplitStatements(ByVal batch As String) As List(Of String)
        Dim list As New List(Of String)
        Dim sb As New StringBuilder
        Dim quote As Char = Nothing
        For Each ch As Char In batch
            If quote <> Nothing Then
                If ch = quote Then quote = Nothing
            ElseIf ch = "'"c Then
                quote = "'"c
            ElseIf ch = "["c Then
                quote = "]"c
            ElseIf ch = ";"c Then
                list.Add(sb.ToString()) : sb.Clear() : Continue For
            End If
            sb.Append(ch)
        Next
        list.Add(sb.ToString())
        Return list.Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToList()
    End Function

    ''' <summary>T-SQL into SQLite's dialect, outside string literals.</summary>
    Private Shared Function Rewrite(ByVal sql As String) As String
        Dim parts() As String = Regex.Split(sql, "((?<![\w])N?'(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1
            If parts(i).StartsWith("N'") Then
                parts(i) = parts(i).Substring(1)
            ElseIf Not parts(i).StartsWith("'") Then
                Dim s As String = parts(i)
                s = Regex.Replace(s, "(\[dbo\]|\bdbo)\.", "", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\b(sys|INFORMATION_SCHEMA)\.(\w+)", "$1_$2", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\bLEFT\s*\(", "T_LEFT(", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\b(NON)?CLUSTERED\b", "", RegexOptions.IgnoreCase)
                parts(i) = s
            End If
        Next
        Dim result As String = String.Concat(parts)
        Dim top As Match = Regex.Match(result, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase)
        If top.Success Then result = "SELECT " & result.Substring(top.Length) & " LIMIT " & top.Groups(1).Value
        Return result
    End Function

    ''' <summary>
    ''' Runs every statement of a batch and writes its tokens; stops at the first error, which it
    ''' writes as an ERROR token. Returns False after an error.
    ''' </summary>
    Public Function ExecuteBatch(ByVal batch As String, ByVal parameters As Dictionary(Of String, Object), ByVal w As TokenWriter, ByVal inProc As Boolean) As Boolean
        Dim doneToken As Integer = If(inProc, &HFF, &HFD)
        Dim wroteAny As Boolean = False
        ' SqlClient's browse-mode batch ends its SELECT with "SET FMTONLY OFF" and no semicolon.
        batch = Regex.Replace(batch, "\s+(SET\s+FMTONLY\s+OFF)", ";$1", RegexOptions.IgnoreCase)
        SyncLock _Engine.Gate
            For Each statement As String In SplitStatements(Regex.Replace(batch, "^\s*--.*$", "", RegexOptions.Multiline))
                Dim previousDone As Integer = w.LastDone
                Try
                    If Execute(statement, parameters, w, doneToken) Then
                        w.MoreFollows(previousDone)
                        wroteAny = True
                    End If
                Catch ex As Exception When TypeOf ex Is SqlError OrElse TypeOf ex Is SqliteException
                    Dim e As SqlError = If(TypeOf ex Is SqlError, DirectCast(ex, SqlError), Translate(DirectCast(ex, SqliteException)))
                    LastError = e.Message
                    w.MoreFollows(previousDone)
                    w.ErrorToken(e.Number, 1, e.Severity, e.Message)
                    w.Done(2, 0, 0, doneToken)
                    Return False
                End Try
            Next
        End SyncLock
        If Not wroteAny Then w.Done(0, 0, 0, doneToken)
        Return True
    End Function

    ''' <summary>Runs one statement; returns True when it wrote a DONE.</summary>
    Private Function Execute(ByVal statement As String, ByVal parameters As Dictionary(Of String, Object), ByVal w As TokenWriter, ByVal doneToken As Integer) As Boolean
        Dim m As Match

        m = Regex.Match(statement, "^SET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)$", RegexOptions.IgnoreCase)
        If m.Success Then
            If m.Groups(1).Value.ToUpperInvariant() = "FMTONLY" Then _FmtOnly = m.Groups(2).Value.ToUpperInvariant() = "ON" Else _Browse = m.Groups(2).Value.ToUpperInvariant() = "ON"
            Return False
        End If
        If Regex.IsMatch(statement, "^SET\s", RegexOptions.IgnoreCase) Then Return False

        m = Regex.Match(statement, "^USE\s+\[?([^\]]+?)\]?$", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim name As String = _Engine.FindDatabase(m.Groups(1).Value.Replace("]]", "]"))
            If name Is Nothing Then
                Throw New SqlError(911, "Database '" & m.Groups(1).Value & "' does not exist. Make sure that the name is entered correctly.")
            End If
            Dim old As String = CurrentDatabase
            Open(name)
            w.EnvChange(1, name, old)
            w.Done(0, 0, 0, doneToken)
            Return True
        End If

        m = Regex.Match(statement, "^CREATE\s+DATABASE\s+\[?(\w+)\]?$", RegexOptions.IgnoreCase)
        If m.Success Then
            If _Engine.FindDatabase(m.Groups(1).Value) IsNot Nothing Then
                Throw New SqlError(1801, "Database '" & m.Groups(1).Value & "' already exists. Choose a different database name.")
            End If
            _Engine.CreateDatabase(m.Groups(1).Value)
            w.Done(0, 0, 0, doneToken)
            Return True
        End If

        m = Regex.Match(statement, "^CREATE\s+TABLE\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*\((.*)\)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            CreateTable(m.Groups(1).Value, m.Groups(2).Value)
            w.Done(0, 0, 0, doneToken)
            Return True
        End If

        m = Regex.Match(statement, "^EXEC(?:UTE)?\s+(?:sys\.)?sp_addextendedproperty\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            AddExtendedProperty(m.Groups(1).Value)
            w.Done(0, 0, 0, doneToken)
            Return True
        End If

        Dim sql As String = Rewrite(statement)
        If sql.IndexOf("sys_databases", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Run("DROP TABLE IF EXISTS temp.sys_databases")
            Run("CREATE TEMP TABLE sys_databases (name nvarchar(128), database_id int)")
            Dim names As List(Of String) = _Engine.DatabaseNames()
            For i As Integer = 0 To names.Count - 1
                Run("INSERT INTO temp.sys_databases VALUES (@v0, @v1)", names(i), i + 1)
            Next
        End If

        Using cmd As New SqliteCommand(sql, _Cn)
            If parameters IsNot Nothing Then
                For Each p As KeyValuePair(Of String, Object) In parameters
                    If sql.IndexOf(p.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then cmd.Parameters.AddWithValue(p.Key, ToSqlite(p.Value))
                Next
            End If
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                If reader.FieldCount = 0 Then
                    reader.Close()
                    Dim command As Integer = If(sql.TrimStart().StartsWith("INSERT", StringComparison.OrdinalIgnoreCase), &HC3, If(sql.TrimStart().StartsWith("DELETE", StringComparison.OrdinalIgnoreCase), &HC4, &HC5))
                    w.Done(&H10, command, Math.Max(0, reader.RecordsAffected), doneToken)
                    Return True
                End If
                SendResult(reader, w, doneToken)
                Return True
            End Using
        End Using
    End Function

    Private Shared Function ToSqlite(ByVal v As Object) As Object
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is DateTime Then
            Dim t As DateTime = DirectCast(v, DateTime)
            Return t.ToString(If(t.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture)
        End If
        Return v
    End Function

    Private Sub SendResult(ByVal reader As SqliteDataReader, ByVal w As TokenWriter, ByVal doneToken As Integer)
        Dim schema As DataTable = reader.GetSchemaTable()
        Dim columns As New List(Of ResultColumn)
        For i As Integer = 0 To reader.FieldCount - 1
            Dim info As DataRow = schema.Rows(i)
            Dim declared As String = reader.GetDataTypeName(i)
            If Not IsDBNull(info("BaseTableName")) AndAlso Not IsDBNull(info("BaseColumnName")) Then
                ' GetDataTypeName drops "(10, 2)"; the table's own declaration keeps it.
                declared = Convert.ToString(Scalar("SELECT type FROM pragma_table_info(@v0) WHERE name = @v1", info("BaseTableName"), info("BaseColumnName")))
            End If
            Dim c As ResultColumn = SqlEngine.ColumnFor(declared)
            If c Is Nothing Then c = New ResultColumn With {.TdsType = 0}
            c.Name = reader.GetName(i)
            If Not IsDBNull(info("BaseTableName")) AndAlso Not IsDBNull(info("BaseColumnName")) Then
                c.BaseTable = CStr(info("BaseTableName"))
                c.BaseColumn = CStr(info("BaseColumnName"))
                c.IsKey = Not IsDBNull(info("IsKey")) AndAlso CBool(info("IsKey"))
            End If
            columns.Add(c)
        Next

        Dim rows As New List(Of Object())
        If Not _FmtOnly Then
            Do While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                reader.GetValues(values)
                rows.Add(values)
            Loop
        End If

        ' Columns without a declared type (expressions) take their type from their values.
        For i As Integer = 0 To columns.Count - 1
            If columns(i).TdsType <> 0 Then Continue For
            Dim index As Integer = i
            Dim values As List(Of Object) = rows.Select(Function(r) r(index)).Where(Function(v) Not IsDBNull(v)).ToList()
            If values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Long) Then
                columns(i).TdsType = &H26
                columns(i).Size = If(values.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), 4, 8)
            ElseIf values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
                columns(i).TdsType = &H6D : columns(i).Size = 8
            Else
                columns(i).TdsType = &HE7
            End If
        Next

        w.ColMetadata(columns)
        If _FmtOnly AndAlso _Browse AndAlso columns.Count > 0 AndAlso columns(0).BaseTable IsNot Nothing Then
            w.BrowseInfo(columns(0).BaseTable, columns)
        End If
        For Each values As Object() In rows
            w.Row(columns, values)
        Next
        w.Done(&H10, &HC1, rows.Count, doneToken)
    End Sub

    ''' <summary>
    ''' CREATE TABLE: SQLite keeps the declared SQL Server types; a CHECK per typed column stands
    ''' in for SQL Server's conversion error, and the catalog tables get the new table's rows.
    ''' </summary>
    Private Sub CreateTable(ByVal table As String, ByVal body As String)
        If Scalar("SELECT COUNT(*) FROM sqlite_master WHERE name = @v0 COLLATE NOCASE", table) > 0 Then
            Throw New SqlError(2714, "There is already an object named '" & table & "' in the database.")
        End If
        Dim items As List(Of String) = SplitTopLevel(body)
        Dim pkName As String = "PK__" & table
        For i As Integer = 0 To items.Count - 1
            Dim item As String = items(i).Trim()
            Dim pk As Match = Regex.Match(item, "^CONSTRAINT\s+\[?(\w+)\]?\s+PRIMARY\s+KEY", RegexOptions.IgnoreCase)
            If pk.Success Then pkName = pk.Groups(1).Value
            If Regex.IsMatch(item, "^(CONSTRAINT|PRIMARY|UNIQUE|CHECK|FOREIGN)\b", RegexOptions.IgnoreCase) Then Continue For
            Dim col As Match = Regex.Match(item, "^\[?(\w+)\]?\s+(\w+)")
            Dim check As String
            Select Case col.Groups(2).Value.ToLowerInvariant()
                Case "int", "bigint", "smallint", "tinyint", "bit"
                    check = "typeof([{0}]) IN ('integer', 'null')"
                Case "decimal", "numeric", "money", "smallmoney", "float", "real"
                    check = "typeof([{0}]) IN ('integer', 'real', 'null')"
                Case "datetime", "smalldatetime", "datetime2", "date"
                    check = "[{0}] IS NULL OR julianday([{0}]) IS NOT NULL"
                Case Else
                    Continue For
            End Select
            items(i) = item & " CONSTRAINT [CK__conv__" & col.Groups(2).Value.ToLowerInvariant() & "__" & col.Groups(1).Value & "] CHECK (" & String.Format(check, col.Groups(1).Value) & ")"
        Next
        Run(Rewrite("CREATE TABLE [" & table & "] (" & String.Join(", ", items) & ")"))

        Dim objectId As Long = CLng(Scalar("SELECT IFNULL(MAX(object_id), 1000) + 1 FROM sys_tables"))
        Run("INSERT INTO sys_tables VALUES (@v0, @v1, 1)", objectId, table)
        Run("INSERT INTO INFORMATION_SCHEMA_TABLES VALUES (@v0, 'dbo', @v1, 'BASE TABLE')", CurrentDatabase, table)
        Dim columns As New List(Of Object())
        Using cmd As New SqliteCommand("SELECT cid, name, type, ""notnull"", pk FROM pragma_table_info(@v0)", _Cn)
            cmd.Parameters.AddWithValue("@v0", table)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                Do While r.Read()
                    columns.Add(New Object() {r.GetInt64(0) + 1, r.GetString(1), r.GetString(2), r.GetInt64(3) = 0 AndAlso r.GetInt64(4) = 0, r.GetInt64(4)})
                Loop
            End Using
        End Using
        For Each c As Object() In columns
            Dim args() As String = Nothing
            Dim type As String = SqlEngine.ParseType(CStr(c(2)), args)
            Dim length As Object = Nothing, precision As Object = Nothing, scale As Object = Nothing, datetimePrecision As Object = Nothing
            Select Case type
                Case "char", "varchar", "nchar", "nvarchar"
                    length = If(args.Length = 0, 1, If(args(0).ToUpperInvariant() = "MAX", -1, CInt(args(0))))
                Case "text" : length = Integer.MaxValue
                Case "ntext" : length = 1073741823
                Case "int" : precision = 10 : scale = 0
                Case "bigint" : precision = 19 : scale = 0
                Case "smallint" : precision = 5 : scale = 0
                Case "tinyint" : precision = 3 : scale = 0
                Case "decimal", "numeric"
                    precision = If(args.Length > 0, CInt(args(0)), 18) : scale = If(args.Length > 1, CInt(args(1)), 0)
                Case "money" : precision = 19 : scale = 4
                Case "smallmoney" : precision = 10 : scale = 4
                Case "float" : precision = 53
                Case "real" : precision = 24
                Case "datetime" : datetimePrecision = 3
                Case "smalldatetime", "date" : datetimePrecision = 0
                Case "datetime2" : datetimePrecision = If(args.Length > 0, CInt(args(0)), 7)
            End Select
            Run("INSERT INTO sys_columns VALUES (@v0, @v1, @v2, @v3)", objectId, c(0), c(1), If(CBool(c(3)), 1, 0))
            Run("INSERT INTO INFORMATION_SCHEMA_COLUMNS VALUES (@v0, 'dbo', @v1, @v2, @v3, @v4, @v5, @v6, @v7, @v8, @v9, NULL)",
                CurrentDatabase, table, c(1), c(0), If(CBool(c(3)), "YES", "NO"), type, length, precision, scale, datetimePrecision)
            If CLng(c(4)) > 0 Then
                Run("INSERT INTO INFORMATION_SCHEMA_KEY_COLUMN_USAGE VALUES (@v0, 'dbo', @v1, @v2, @v3)", pkName, table, c(1), c(4))
            End If
        Next
    End Sub

    Private Shared Function SplitTopLevel(ByVal body As String) As List(Of String)
        Dim list As New List(Of String)
        Dim depth As Integer = 0
        Dim sb As New StringBuilder
        Dim inString As Boolean = False
        For Each ch As Char In body
            If ch = "'"c Then inString = Not inString
            If Not inString Then
                If ch = "("c Then depth += 1
                If ch = ")"c Then depth -= 1
                If ch = ","c AndAlso depth = 0 Then
                    list.Add(sb.ToString()) : sb.Clear() : Continue For
                End If
            End If
            sb.Append(ch)
        Next
        list.Add(sb.ToString())
        Return list
    End Function

    ''' <summary>sp_addextendedproperty with named or positional arguments, on a table or a column.</summary>
    Private Sub AddExtendedProperty(ByVal argumentText As String)
        Dim names() As String = {"name", "value", "level0type", "level0name", "level1type", "level1name", "level2type", "level2name"}
        Dim args As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim position As Integer = 0
        For Each a As Match In Regex.Matches(argumentText, "(?:@(\w+)\s*=\s*)?(?:N?'((?:[^']|'')*)'|(NULL|\w+))", RegexOptions.IgnoreCase)
            Dim key As String = If(a.Groups(1).Success, a.Groups(1).Value, names(Math.Min(position, names.Length - 1)))
            args(key) = If(a.Groups(2).Success, a.Groups(2).Value.Replace("''", "'"), a.Groups(3).Value)
            position += 1
        Next
        Dim table As String = If(args.ContainsKey("level1name"), args("level1name"), "")
        Dim objectId As Object = Scalar("SELECT object_id FROM sys_tables WHERE name = @v0 COLLATE NOCASE", table)
        If objectId Is Nothing Then Throw New SqlError(15135, "Object is invalid. Extended properties are not permitted on 'dbo." & table & "', or the object does not exist.")
        Dim columnId As Object = 0
        If args.ContainsKey("level2name") Then
            columnId = Scalar("SELECT column_id FROM sys_columns WHERE object_id = @v0 AND name = @v1 COLLATE NOCASE", objectId, args("level2name"))
            If columnId Is Nothing Then Throw New SqlError(15135, "Object is invalid. Extended properties are not permitted on 'dbo." & table & "." & args("level2name") & "', or the object does not exist.")
        End If
        Run("INSERT INTO sys_extended_properties VALUES (1, @v0, @v1, @v2, @v3)", objectId, columnId, args("name"), If(args.ContainsKey("value"), args("value"), Nothing))
    End Sub

    ''' <summary>SQLite's error as the SQL Server error that the same statement would raise.</summary>
    Private Function Translate(ByVal ex As SqliteException) As SqlError
        Dim message As String = ex.Message
        Dim m As Match = Regex.Match(message, "no such table: (?:\w+\.)?(\S+?)'?\.?$")
        If m.Success Then Return New SqlError(208, "Invalid object name '" & m.Groups(1).Value.Replace("sys_", "sys.").Replace("INFORMATION_SCHEMA_", "INFORMATION_SCHEMA.") & "'.")
        m = Regex.Match(message, "no such column: (?:\w+\.)?(\S+?)'?\.?$")
        If m.Success Then Return New SqlError(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(message, "(?:UNIQUE|PRIMARY KEY) constraint failed: (\w+)\.")
        If m.Success Then
            Dim pk As Object = Scalar("SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA_KEY_COLUMN_USAGE WHERE TABLE_NAME = @v0 COLLATE NOCASE", m.Groups(1).Value)
            Return New SqlError(2627, "Violation of PRIMARY KEY constraint '" & Convert.ToString(pk) & "'. Cannot insert duplicate key in object 'dbo." & m.Groups(1).Value & "'.")
        End If
        m = Regex.Match(message, "NOT NULL constraint failed: (\w+)\.(\w+)")
        If m.Success Then Return New SqlError(515, "Cannot insert the value NULL into column '" & m.Groups(2).Value & "', table '" & CurrentDatabase & ".dbo." & m.Groups(1).Value & "'; column does not allow nulls.")
        If message.Contains("FOREIGN KEY constraint failed") Then Return New SqlError(547, "The statement conflicted with a FOREIGN KEY or REFERENCE constraint.")
        m = Regex.Match(message, "CHECK constraint failed: CK__conv__(\w+?)__")
        If m.Success Then Return New SqlError(245, "Conversion failed when converting the value to data type " & m.Groups(1).Value & ".")
        m = Regex.Match(message, "near ""([^""]*)"": syntax error")
        If m.Success Then Return New SqlError(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.")
        If message.Contains("syntax error") OrElse message.Contains("incomplete input") Then Return New SqlError(102, "Incorrect syntax near the end of the statement.")
        Return New SqlError(50000, message)
    End Function

End Class

''' <summary>A SQL Server error: its number, severity and message.</summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Integer

    Public Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = 16
    End Sub
End Class
