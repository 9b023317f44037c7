' Stand-in for System.Data.SqlServerCe (SQL Server Compact, which exists for Windows / Windows CE
' only). It keeps the database file GKMobile.sdf as an SQLite database and runs the program's SQL
' Server CE statements on it through Mono.Data.Sqlite, translating the few forms SQLite lacks:
'   INFORMATION_SCHEMA.COLUMNS    an attached in-memory schema, refilled from the tables first
'   x bigint IDENTITY(s,i) ...    x INTEGER PRIMARY KEY AUTOINCREMENT (numbering starts at 1)
'   nchar/nvarchar/ntext columns  COLLATE NOCASE added in CREATE TABLE / ALTER TABLE ADD; NOCASE is
'                                 replaced by a case-insensitive culture compare (SQL CE collation)
'   ALTER TABLE t ALTER COLUMN    the table is rebuilt with the new column type
'   DATEDIFF(mi, a, b), GETDATE() SQLite functions; the unit keyword becomes a string literal
' Fill returns typed columns by the declared SQL Server CE type (bit Boolean, int Int32, bigint
' Int64, money Decimal, float Double, datetime DateTime, n... String). Only the members the program
' uses exist. One connection is shared by several threads, so every statement holds its lock.
Option Strict On
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Private ReadOnly _file As String
        Private _db As SqliteConnection

        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Private Shared ReadOnly ReIdentity As New Regex("([\[""]?\w+[\]""]?)\s+\w+\s+IDENTITY\s*(\(\s*-?\d+\s*,\s*-?\d+\s*\))?(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", Opt)
        Private Shared ReadOnly ReText As New Regex("((?:\(|,|\bADD)\s*[\[""]?\w+[\]""]?\s+(?:n?(?:var)?char|n?text)\b(?:\s*\(\s*\w+\s*\))?)(?!\s*\()(?!\s+COLLATE)", Opt)
        Private Shared ReadOnly ReAlterColumn As New Regex("^\s*ALTER\s+TABLE\s+[\[""]?(\w+)[\]""]?\s+ALTER\s+COLUMN\s+[\[""]?(\w+)[\]""]?\s+(.*?)[\s;]*$", Opt)
        Private Const InfoSchema As String =
            "DELETE FROM INFORMATION_SCHEMA.COLUMNS; INSERT INTO INFORMATION_SCHEMA.COLUMNS " &
            "SELECT m.name, p.name, p.cid + 1, lower(trim(substr(p.type, 1, instr(p.type || '(', '(') - 1))) " &
            "FROM main.sqlite_master m, pragma_table_info(m.name, 'main') p WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite%'"

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(CeNoCase))
            SqliteFunction.RegisterFunction(GetType(CeGetDate))
            SqliteFunction.RegisterFunction(GetType(CeDateDiff))
        End Sub

        ''' <summary>Takes "Data Source = path"; backslashes become "/" where "/" separates folders.</summary>
        Public Sub New(ByVal connectionString As String)
            _file = Regex.Match(connectionString, "Data\s*Source\s*=\s*([^;]*)", Opt).Groups(1).Value.Trim()
            If Path.DirectorySeparatorChar <> "\"c Then _file = _file.Replace("\"c, "/"c)
        End Sub

        ''' <summary>Like SQL Server CE, opening a missing database file fails (no empty file is made).</summary>
        Public Sub Open()
            SyncLock Me
                If Not File.Exists(_file) Then
                    Throw New SqlCeException("The database file cannot be found. Check the path to the database. [ Data Source = " & _file & " ]", &H80004005)
                End If
                _db = New SqliteConnection("Data Source=" & _file)
                _db.Open()
                Exec("ATTACH ':memory:' AS INFORMATION_SCHEMA; CREATE TABLE INFORMATION_SCHEMA.COLUMNS (TABLE_NAME nvarchar(128) COLLATE NOCASE, " &
                     "COLUMN_NAME nvarchar(128) COLLATE NOCASE, ORDINAL_POSITION int, DATA_TYPE nvarchar(128) COLLATE NOCASE)")
            End SyncLock
        End Sub

        ''' <summary>Runs one statement; with a table it loads the rows into it. Serialised on this connection.</summary>
        Friend Function Run(ByVal sql As String, ByVal table As DataTable) As Integer
            SyncLock Me
                If _db Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
                Try
                    If sql.IndexOf("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) >= 0 Then Exec(InfoSchema)
                    Dim m As Match = ReAlterColumn.Match(sql)
                    If m.Success Then
                        AlterColumn(m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value)
                        Return -1
                    End If
                    Using cmd As New SqliteCommand(Translate(sql), _db)
                        If table Is Nothing Then Return cmd.ExecuteNonQuery()
                        Using r As SqliteDataReader = cmd.ExecuteReader()
                            Return Load(r, table)
                        End Using
                    End Using
                Catch ex As SqliteException
                    Throw New SqlCeException(ex)
                End Try
            End SyncLock
        End Function

        Private Sub Exec(ByVal sql As String)
            Using cmd As New SqliteCommand(sql, _db)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function Translate(ByVal sql As String) As String
            ' DATEDIFF's first argument is a keyword (mi, dd, ...); SQLite would read it as a column.
            sql = Regex.Replace(sql, "\bDATEDIFF\s*\(\s*(\w+)\s*,", "DATEDIFF('$1',", Opt)
            If Regex.IsMatch(sql, "^\s*(CREATE|ALTER)\s+TABLE\b", Opt) Then
                sql = ReIdentity.Replace(sql, "$1 INTEGER PRIMARY KEY AUTOINCREMENT")
                sql = ReText.Replace(sql, "$1 COLLATE NOCASE")
            End If
            Return sql
        End Function

        ''' <summary>SQLite cannot change a column's type: copy the table into one with the new type.</summary>
        Private Sub AlterColumn(ByVal table As String, ByVal column As String, ByVal newType As String)
            Dim name As String = Nothing, create As String = Nothing
            Using cmd As New SqliteCommand("SELECT name, sql FROM main.sqlite_master WHERE type = 'table' AND name = '" & table.Replace("'", "''") & "' COLLATE NOCASE", _db)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    If r.Read() Then name = r.GetString(0) : create = r.GetString(1)
                End Using
            End Using
            If name Is Nothing Then Throw New SqlCeException("The specified table does not exist. [ " & table & " ]", &H80040E37)
            Dim a As Integer = create.IndexOf("("c), b As Integer = create.LastIndexOf(")"c)
            Dim defs As List(Of String) = SplitTop(create.Substring(a + 1, b - a - 1))
            Dim found As Boolean = False
            For i As Integer = 0 To defs.Count - 1
                Dim col As String = Regex.Match(defs(i), "^\s*[\[""`]?(\w+)").Groups(1).Value
                If String.Equals(col, column, StringComparison.OrdinalIgnoreCase) Then
                    ' The column's default stays, as in SQL Server where it is a separate constraint.
                    Dim dflt As String = Regex.Match(defs(i), "\bDEFAULT\s+('(?:[^']|'')*'|\([^)]*\)|[^\s,]+)", Opt).Value
                    defs(i) = " " & col & " " & newType & If(dflt = "", "", " " & dflt)
                    found = True
                End If
            Next
            If Not found Then Throw New SqlCeException("The column name is not valid. [ Column name = " & column & " ]", &H80040E14)
            Dim tmp As String = """" & name & "_alter"""
            Dim newTable As String = ReText.Replace("CREATE TABLE " & tmp & " (" & String.Join(",", defs.ToArray()) & ")" & create.Substring(b + 1), "$1 COLLATE NOCASE")
            Exec("BEGIN")
            Try
                Exec(newTable & "; INSERT INTO " & tmp & " SELECT * FROM """ & name & """; DROP TABLE """ & name & """; ALTER TABLE " & tmp & " RENAME TO """ & name & """")
                Exec("COMMIT")
            Catch
                Exec("ROLLBACK")
                Throw
            End Try
        End Sub

        ''' <summary>Splits a column list at the commas outside parentheses and quotes.</summary>
        Private Shared Function SplitTop(ByVal s As String) As List(Of String)
            Dim parts As New List(Of String), depth As Integer = 0, quoted As Boolean = False, start As Integer = 0
            For i As Integer = 0 To s.Length - 1
                Select Case s(i)
                    Case "'"c : quoted = Not quoted
                    Case "("c : If Not quoted Then depth += 1
                    Case ")"c : If Not quoted Then depth -= 1
                    Case ","c
                        If Not quoted AndAlso depth = 0 Then parts.Add(s.Substring(start, i - start)) : start = i + 1
                End Select
            Next
            parts.Add(s.Substring(start))
            Return parts
        End Function

        ''' <summary>Like DbDataAdapter.Fill: one typed column per result column, then the rows.</summary>
        Private Shared Function Load(ByVal r As SqliteDataReader, ByVal t As DataTable) As Integer
            Dim n As Integer = r.FieldCount
            If n = 0 Then Return 0
            Dim types(n - 1) As Type
            For i As Integer = 0 To n - 1
                ' Declared columns get their SQL Server CE type; expressions the type of their values.
                If r.GetDataTypeName(i) <> "" Then types(i) = r.GetFieldType(i)
            Next
            Dim rows As New List(Of Object())
            While r.Read()
                Dim v(n - 1) As Object
                For i As Integer = 0 To n - 1
                    v(i) = Value(r, i)
                Next
                rows.Add(v)
            End While
            For i As Integer = 0 To n - 1
                Dim ty As Type = types(i)
                If ty Is Nothing Then
                    For Each v As Object() In rows
                        If v(i) IsNot DBNull.Value Then
                            If ty Is Nothing Then ty = v(i).GetType() Else If ty IsNot v(i).GetType() Then ty = GetType(Object)
                        End If
                    Next
                    If ty Is Nothing Then ty = GetType(Object)
                End If
                Dim name As String = r.GetName(i), unique As String = name, k As Integer = 0
                If name = "" Then name = "Column" & (i + 1) : unique = name
                While t.Columns.Contains(unique)
                    k += 1 : unique = name & k
                End While
                t.Columns.Add(unique, ty)
            Next
            For Each v As Object() In rows
                t.Rows.Add(v)
            Next
            Return rows.Count
        End Function

        Private Shared Function Value(ByVal r As SqliteDataReader, ByVal i As Integer) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            If r.GetFieldType(i) Is GetType(DateTime) Then
                Dim s As String
                Try
                    s = r.GetString(i)
                Catch ex As InvalidCastException
                    Return r.GetValue(i)
                End Try
                Dim d As DateTime
                If Not ParseDate(s, d) Then Throw New SqlCeException("The data could not be converted to datetime: '" & s & "'", &H80040E07)
                Return d
            End If
            Return r.GetValue(i)
        End Function

        Private Shared ReadOnly Formats As String() = {"yyyy-M-d H:m:s", "yyyy-M-d H:m:s.FFFFFFF", "yyyy-M-d H:m", "yyyy-M-d",
            "yyyy-M-dTH:m:s", "yyyy-M-dTH:m:s.FFFFFFF", "d.M.yyyy H:m:s", "d.M.yyyy H:m", "d.M.yyyy"}

        ''' <summary>Reads dates as DBDatum() writes them ("2024-3-5 9:7:3", no zero padding) and padded ones.</summary>
        Friend Shared Function ParseDate(ByVal o As Object, ByRef d As DateTime) As Boolean
            If TypeOf o Is DateTime Then d = CType(o, DateTime) : Return True
            Return DateTime.TryParseExact(Convert.ToString(o, CultureInfo.InvariantCulture).Trim(), Formats,
                                          CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        End Function
    End Class

    Public Class SqlCeCommand
        Implements IDisposable
        Private ReadOnly _sql As String
        Private ReadOnly _conn As SqlCeConnection

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            _sql = commandText
            _conn = connection
        End Sub

        ''' <summary>Rows changed by INSERT/UPDATE/DELETE.</summary>
        Public Function ExecuteNonQuery() As Integer
            If _conn Is Nothing Then Throw New InvalidOperationException("ExecuteNonQuery: Connection property has not been initialized.")
            Return _conn.Run(_sql, Nothing)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlCeDataAdapter
        Implements IDisposable
        Private ReadOnly _sql As String
        Private ReadOnly _conn As SqlCeConnection

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlCeConnection)
            _sql = selectCommandText
            _conn = selectConnection
            SelectCommand = New SqlCeCommand(selectCommandText, selectConnection)
        End Sub

        ''' <summary>The command made from the select text; disposing the adapter does not dispose it.</summary>
        Public Property SelectCommand As SqlCeCommand

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            If _conn Is Nothing Then Throw New InvalidOperationException("Fill: SelectCommand.Connection property has not been initialized.")
            Return _conn.Run(_sql, dataTable)
        End Function
    End Class

    ''' <summary>HResult as SQL Server CE (OLE DB codes): 80040E3E duplicate column, 80040E3F table
    ''' exists, 80040E37 no such table, 80040E14 error in the command, 80040E2F constraint, 80040E07
    ''' value not convertible to datetime, 80004005 database file missing or any other error.</summary>
    <Serializable>
    Public Class SqlCeException
        Inherits Global.System.Data.Common.DbException

        Public Sub New(ByVal message As String, ByVal hresult As Integer)
            MyBase.New(message, hresult)
        End Sub

        Friend Sub New(ByVal ex As SqliteException)
            Me.New(ex.Message.Replace("SQLite error", "").Trim(), Code(ex.Message))
        End Sub

        Private Shared Function Code(ByVal m As String) As Integer
            If m.Contains("duplicate column") Then Return &H80040E3E
            If m.Contains("already exists") Then Return &H80040E3F
            If m.Contains("no such table") Then Return &H80040E37
            If m.Contains("constraint") Then Return &H80040E2F
            If m.Contains("syntax error") OrElse m.Contains("no such") Then Return &H80040E14
            Return &H80004005
        End Function
    End Class

    ''' <summary>Text compares without regard to case, as SQL Server CE's default collation.</summary>
    <SqliteFunction(Name:="NOCASE", FuncType:=FunctionType.Collation)>
    Friend NotInheritable Class CeNoCase
        Inherits SqliteFunction
        Public Overrides Function Compare(ByVal a As String, ByVal b As String) As Integer
            Return CultureInfo.InvariantCulture.CompareInfo.Compare(a, b, CompareOptions.IgnoreCase)
        End Function
    End Class

    <SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class CeGetDate
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>DATEDIFF(unit, start, end): boundaries crossed, as SQL Server counts them. An unknown
    ''' unit or an unreadable date gives NULL (an exception must not cross the native callback).</summary>
    <SqliteFunction(Name:="DATEDIFF", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class CeDateDiff
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim a, b As DateTime
            If Not SqlCeConnection.ParseDate(args(1), a) OrElse Not SqlCeConnection.ParseDate(args(2), b) Then Return DBNull.Value
            Select Case Convert.ToString(args(0)).ToLowerInvariant()
                Case "yy", "yyyy", "year" : Return CLng(b.Year - a.Year)
                Case "mm", "m", "month" : Return CLng((b.Year - a.Year) * 12 + b.Month - a.Month)
                Case "dd", "d", "day" : Return Ticks(a, b, TimeSpan.TicksPerDay)
                Case "hh", "hour" : Return Ticks(a, b, TimeSpan.TicksPerHour)
                Case "mi", "n", "minute" : Return Ticks(a, b, TimeSpan.TicksPerMinute)
                Case "ss", "s", "second" : Return Ticks(a, b, TimeSpan.TicksPerSecond)
            End Select
            Return DBNull.Value
        End Function

        Private Shared Function Ticks(ByVal a As DateTime, ByVal b As DateTime, ByVal unit As Long) As Object
            Return b.Ticks \ unit - a.Ticks \ unit
        End Function
    End Class

End Namespace
