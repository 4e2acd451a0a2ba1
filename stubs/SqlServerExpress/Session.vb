' One TDS connection of the SQL Server Express stand-in: packets, login, and the statements of a batch.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Mono.Data.Sqlite

''' <summary>
''' Serves one client connection: it reads TDS messages, answers PRELOGIN and LOGIN7, and runs SQL
''' batches, writing every reply into one buffer that Send flushes after each message. Unlike SQL
''' Server, a batch is matched by regular expressions against a fixed set of database, login, user
''' and role statements kept in the catalog. All other text is run by SQLite in the current
''' database's file, so T-SQL that SQLite does not parse fails.
''' </summary>
Public Class Session

    Private Const DoneMore As UShort = &H1, DoneError As UShort = &H2, DoneCount As UShort = &H10, DoneAttn As UShort = &H20
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    ' A name, bracketed ([a]]b]) or plain, captured in the group given.
    Private Shared Function Ident(group As String) As String
        Return "(?:\[(?<" & group & ">(?:[^\]]|\]\])+)\]|(?<" & group & ">\w+))"
    End Function
    ' A string literal, N'...' or '...', captured in the group given.
    Private Shared Function Literal(group As String) As String
        Return "N?'(?<" & group & ">(?:[^']|'')*)'"
    End Function
    Private Const Table As String = "(?<t>(?:\[[^\]]+\]|\w+)(?:\.(?:\[[^\]]+\]|\w+))*)"
    Private Shared ReadOnly SetStatement As New Regex("^[ \t]*SET[ \t]+(?:IDENTITY_INSERT[ \t]+" & Table & "[ \t]+(?<on>ON|OFF)\b|(?:ANSI_\w+|QUOTED_IDENTIFIER|NOCOUNT|ARITHABORT|CONCAT_NULL_YIELDS_NULL|NUMERIC_ROUNDABORT|XACT_ABORT|DATEFORMAT|DATEFIRST|LANGUAGE|TEXTSIZE|LOCK_TIMEOUT|TRANSACTION[ \t]+ISOLATION)\b)[^\r\n]*", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
    Private Shared ReadOnly InsertColumns As New Regex("\bINSERT\s+(?:INTO\s+)?" & Table & "\s*\((?<cols>[^)]*)\)", RegexOptions.IgnoreCase)

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly answer As New MemoryStream()
    Private ReadOnly out As New BinaryWriter(answer, Encoding.Unicode)
    Private loginDatabase As String = "master"
    Private database As String = "master"
    ' Tables with SET IDENTITY_INSERT ... ON in this connection.
    Private ReadOnly identityInsert As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(client As TcpClient)
        Me.client = client
        Me.stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim message As Byte() = ReadMessage(type, status)
                If message Is Nothing Then Exit Do
                ' RESETCONNECTION: a pooled connection handed out again starts afresh.
                If (status And &H18) <> 0 Then
                    identityInsert.Clear()
                    database = loginDatabase
                    EnvChange(18, Nothing, Nothing)
                End If
                Select Case type
                    Case &H12
                        PreLoginAnswer()
                    Case &H10
                        If Not Login(message) Then
                            Send()
                            Exit Do
                        End If
                    Case 1
                        Dim headers As Integer = BitConverter.ToInt32(message, 0)
                        Try
                            Batch(Encoding.Unicode.GetString(message, headers, message.Length - headers))
                        Catch ex As Exception
                            SqlError(50000, 16, ex.Message)
                            Done(DoneError, 0)
                        End Try
                    Case 6
                        Done(DoneAttn, 0)
                    Case Else
                        ' Unlike SQL Server, an RPC request, which SqlClient sends for a
                        ' parameterized command or a stored procedure call, is not run here but
                        ' answered with error 50000.
                        SqlError(50000, 16, "Only SQL batches are supported by this stand-in.")
                        Done(DoneError, 0)
                End Select
                Send()
            Loop
        Catch ex As IOException
        Finally
            client.Close()
        End Try
    End Sub

#Region "Packets and tokens"

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim first As Boolean = True
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            Dim length As Integer = header(2) * 256 + header(3)
            Dim payload As Byte() = ReadExactly(length - 8)
            If payload Is Nothing Then Return Nothing
            message.Write(payload, 0, payload.Length)
            If (header(1) And 1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim read As Integer = 0
        While read < count
            Dim n As Integer = stream.Read(buffer, read, count - read)
            If n = 0 Then Return Nothing
            read += n
        End While
        Return buffer
    End Function

    ''' <summary>
    ''' Sends the tokens written so far as one tabular result (type 4) in packets of 4096 bytes.
    ''' </summary>
    Private Sub Send()
        out.Flush()
        Dim data As Byte() = answer.ToArray()
        Dim offset As Integer = 0, packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, packetId, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And 255)
            If last Then Exit Do
        Loop
        answer.SetLength(0)
    End Sub

    Private Shared Function Build(fill As Action(Of BinaryWriter)) As Byte()
        Using ms As New MemoryStream(), w As New BinaryWriter(ms, Encoding.Unicode)
            fill(w)
            w.Flush()
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Sub BVarchar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub LengthToken(token As Byte, body As Byte())
        out.Write(token)
        out.Write(CUShort(body.Length))
        out.Write(body)
    End Sub

    ''' <summary>
    ''' ENVCHANGE; Nothing for both values gives the empty binary values of RESETCONNECTION's ack.
    ''' </summary>
    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        LengthToken(&HE3, Build(Sub(w)
                                    w.Write(type)
                                    If newValue Is Nothing Then
                                        w.Write(CUShort(0))
                                    Else
                                        BVarchar(w, newValue)
                                        BVarchar(w, oldValue)
                                    End If
                                End Sub))
    End Sub

    Private Sub SqlError(number As Integer, severity As Byte, message As String)
        LengthToken(&HAA, Build(Sub(w)
                                    w.Write(number)
                                    w.Write(CByte(1))
                                    w.Write(severity)
                                    w.Write(CUShort(message.Length))
                                    w.Write(Encoding.Unicode.GetBytes(message))
                                    BVarchar(w, Program.InstanceName)
                                    BVarchar(w, "")
                                    w.Write(1)
                                End Sub))
    End Sub

    Private Sub Done(status As UShort, count As Long)
        out.Write(CByte(&HFD))
        out.Write(status)
        out.Write(CUShort(0))
        out.Write(count)
    End Sub

    ''' <summary>
    ''' A result set whose columns are all nvarchar(4000).
    ''' </summary>
    Private Sub ResultSet(names As IList(Of String), rows As IEnumerable(Of Object()))
        ' Unlike SQL Server, which describes each column with its own type, every column is sent
        ' as nvarchar(4000) and every value as its invariant-culture text cut to 4000 characters.
        ' A reader's GetInt32 or GetDateTime on such a column fails.
        out.Write(CByte(&H81))
        out.Write(CUShort(names.Count))
        For Each name As String In names
            out.Write(0)
            out.Write(CUShort(1))
            out.Write(CByte(&HE7))
            out.Write(CUShort(8000))
            out.Write(New Byte() {9, 4, &HD0, 0, &H34})
            BVarchar(out, name)
        Next
        For Each row As Object() In rows
            out.Write(CByte(&HD1))
            For Each value As Object In row
                If value Is Nothing OrElse IsDBNull(value) Then
                    out.Write(UShort.MaxValue)
                Else
                    Dim bytes As Byte() = Encoding.Unicode.GetBytes(Left(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), 4000))
                    out.Write(CUShort(bytes.Length))
                    out.Write(bytes)
                End If
            Next
        Next
        Done(DoneMore, 0)
    End Sub

#End Region

#Region "Login"

    Private Sub PreLoginAnswer()
        ' VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS, then the terminator.
        Dim options As Byte() = {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF}
        out.Write(options)
        out.Write(New Byte() {10, 0, 6, &H40, 0, 0, 2, 0, 0})
    End Sub

    ''' <summary>
    ''' LOGIN7: a Windows login (SSPI) is accepted, a SQL login is checked against the catalog; the
    ''' Initial Catalog must exist.
    ''' </summary>
    Private Function Login(m As Byte()) As Boolean
        Dim field = Function(offset As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, offset), BitConverter.ToUInt16(m, offset + 2) * 2)
        Dim userName As String = field(40)
        Dim requested As String = field(68)
        ' Unlike SQL Server, which authenticates a Windows login through an SSPI exchange, a
        ' LOGIN7 with the integrated security flag set is accepted here with no check.
        If (m(25) And &H80) = 0 Then
            ' The password's bytes are stored nibble-swapped and XORed with A5.
            Dim raw As Byte() = Encoding.Unicode.GetBytes(field(44))
            For i As Integer = 0 To raw.Length - 1
                Dim b As Integer = raw(i) Xor &HA5
                raw(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
            Next
            If Program.Catalog("SELECT 1 FROM logins WHERE name = @p0 AND password = @p1", userName, Encoding.Unicode.GetString(raw)).Count = 0 Then
                SqlError(18456, 14, "Login failed for user '" & userName & "'.")
                Done(DoneError, 0)
                Return False
            End If
        End If
        If requested = "" Then requested = "master"
        Dim found As List(Of Object()) = Program.Catalog("SELECT name FROM databases WHERE name = @p0", requested)
        If found.Count = 0 Then
            SqlError(4060, 11, "Cannot open database """ & requested & """ requested by the login. The login failed.")
            Done(DoneError, 0)
            Return False
        End If
        loginDatabase = CStr(found(0)(0))
        database = loginDatabase
        EnvChange(1, database, "master")
        EnvChange(4, "4096", "4096")
        LengthToken(&HAD, Build(Sub(w)
                                    w.Write(CByte(1))
                                    w.Write(New Byte() {&H74, 0, 0, 4})
                                    BVarchar(w, "Microsoft SQL Server")
                                    w.Write(New Byte() {10, 0, 6, &H40})
                                End Sub))
        Done(0, 0)
        Return True
    End Function

#End Region

#Region "Statements"

    Private Sub Batch(sql As String)
        Dim text As String = sql.Trim()
        Dim m As Match
        ' Unlike SQL Server, CREATE DATABASE is handled only in the form where ON PRIMARY and LOG
        ' ON both give a FILENAME. A bare CREATE DATABASE name falls through to SQLite, which does
        ' not know the statement.
        m = Regex.Match(text, "^CREATE\s+DATABASE\s+" & Ident("db") & "\s+ON\s+PRIMARY\b.*?FILENAME\s*=\s*" & Literal("data") & ".*?\bLOG\s+ON\b.*?FILENAME\s*=\s*" & Literal("log"), Opts)
        If m.Success Then CreateDatabase(Name(m, "db"), Name(m, "data"), Name(m, "log")) : Return
        m = Regex.Match(text, "^DROP\s+DATABASE\s+" & Ident("db") & "\s*;?$", Opts)
        If m.Success Then DropDatabase(Name(m, "db")) : Return
        m = Regex.Match(text, "^SELECT\s+name\s+FROM\s+master\.sys\.databases\s*;?$", Opts)
        If m.Success Then
            ResultSet({"name"}, Program.Catalog("SELECT name FROM databases ORDER BY rowid"))
            Done(0, 0)
            Return
        End If
        m = Regex.Match(text, "^SELECT\s+\*\s+FROM\s+sys\.Tables\s*;?$", Opts)
        If m.Success Then
            ' Unlike SQL Server's sys.tables, which has many columns, this gives only a name
            ' column listing SQLite's tables.
            RunSqlite("SELECT name FROM sqlite_master WHERE type = 'table'")
            Done(0, 0)
            Return
        End If
        m = Regex.Match(text, "^IF\s+NOT\s+EXISTS\s*\(\s*SELECT\s+name\s+FROM\s+master\.dbo\.syslogins\s+WHERE\s+name\s*=\s*" & Literal("l") & "\s*\)\s*BEGIN\s+CREATE\s+LOGIN\s+" & Ident("login") & "\s+WITH\s+PASSWORD\s*=\s*" & Literal("pwd") & ".*\bEND$", Opts)
        If m.Success Then
            If Program.Catalog("SELECT 1 FROM logins WHERE name = @p0", Name(m, "l")).Count = 0 Then
                Program.Catalog("INSERT OR IGNORE INTO logins VALUES (@p0, @p1)", Name(m, "login"), Name(m, "pwd"))
            End If
            Done(0, 0)
            Return
        End If
        m = Regex.Match(text, "^EXEC\s+master\.\.sp_addsrvrolemember\s+@loginame\s*=\s*" & Literal("login") & "\s*,\s*@rolename\s*=\s*" & Literal("role") & "\s*;?$", Opts)
        If m.Success Then
            If RequireLogin(Name(m, "login")) Then
                Program.Catalog("INSERT OR IGNORE INTO serverroles VALUES (@p0, @p1)", Name(m, "login"), Name(m, "role"))
                Done(0, 0)
            End If
            Return
        End If
        m = Regex.Match(text, "^IF\s+EXISTS\s*\(\s*SELECT\s+\*\s+FROM\s+sys\.database_principals\s+WHERE\s+name\s*=\s*" & Literal("u") & "\s*\)\s*DROP\s+USER\s+" & Ident("user") & "\s*;?$", Opts)
        If m.Success Then
            If Program.Catalog("SELECT 1 FROM users WHERE db = @p0 AND name = @p1", database, Name(m, "u")).Count > 0 Then
                Program.Catalog("DELETE FROM users WHERE db = @p0 AND name = @p1; DELETE FROM dbroles WHERE db = @p0 AND member = @p1", database, Name(m, "user"))
            End If
            Done(0, 0)
            Return
        End If
        m = Regex.Match(text, "^CREATE\s+USER\s+" & Ident("user") & "\s+FOR\s+LOGIN\s+" & Ident("login") & "\s*;?$", Opts)
        If m.Success Then
            If Program.Catalog("SELECT 1 FROM users WHERE db = @p0 AND name = @p1", database, Name(m, "user")).Count > 0 Then
                SqlError(15023, 16, "User, group, or role '" & Name(m, "user") & "' already exists in the current database.")
                Done(DoneError, 0)
            ElseIf RequireLogin(Name(m, "login")) Then
                Program.Catalog("INSERT INTO users VALUES (@p0, @p1, @p2)", database, Name(m, "user"), Name(m, "login"))
                Done(0, 0)
            End If
            Return
        End If
        m = Regex.Match(text, "^EXEC\s+sp_addrolemember\s+" & Literal("role") & "\s*,\s*" & Literal("user") & "\s*;?$", Opts)
        If m.Success Then
            If Program.Catalog("SELECT 1 FROM users WHERE db = @p0 AND name = @p1", database, Name(m, "user")).Count = 0 Then
                SqlError(15410, 11, "User or role '" & Name(m, "user") & "' does not exist in this database.")
                Done(DoneError, 0)
            Else
                Program.Catalog("INSERT OR IGNORE INTO dbroles VALUES (@p0, @p1, @p2)", database, Name(m, "user"), Name(m, "role"))
                Done(0, 0)
            End If
            Return
        End If
        Script(text)
    End Sub

    ''' <summary>
    ''' The value of a captured literal with its doubled '' made single, or of a captured name with its
    ''' doubled ]] made single: a literal is the capture that follows a quote.
    ''' </summary>
    Private Shared Function Name(m As Match, group As String) As String
        Dim capture As Group = m.Groups(group)
        If m.Value(capture.Index - m.Index - 1) = "'"c Then Return capture.Value.Replace("''", "'")
        Return capture.Value.Replace("]]", "]")
    End Function

    Private Function RequireLogin(login As String) As Boolean
        If Program.Catalog("SELECT 1 FROM logins WHERE name = @p0", login).Count > 0 Then Return True
        SqlError(15007, 16, "'" & login & "' is not a valid login or you do not have permission.")
        Done(DoneError, 0)
        Return False
    End Function

    ''' <summary>
    ''' The database and its two files, named after the last part of the paths given, in the data folder.
    ''' </summary>
    Private Sub CreateDatabase(db As String, dataPath As String, logPath As String)
        If Program.Catalog("SELECT 1 FROM databases WHERE name = @p0", db).Count > 0 Then
            SqlError(1801, 16, "Database '" & db & "' already exists. Choose a different database name.")
            Done(DoneError, 0)
            Return
        End If
        ' Unlike SQL Server, which creates the files at the paths given, only the last part of
        ' each path is kept, and both files go into the data folder.
        Dim dataFile As String = dataPath.Substring(dataPath.LastIndexOfAny({"\"c, "/"c}) + 1)
        Dim logFile As String = logPath.Substring(logPath.LastIndexOfAny({"\"c, "/"c}) + 1)
        File.Delete(Path.Combine(Program.DataFolder, dataFile))
        File.WriteAllBytes(Path.Combine(Program.DataFolder, logFile), New Byte() {})
        Program.Catalog("INSERT INTO databases VALUES (@p0, @p1, @p2)", db, dataFile, logFile)
        Using con As SqliteConnection = OpenDatabase(db)
        End Using
        Done(0, 0)
    End Sub

    Private Sub DropDatabase(db As String)
        Dim found As List(Of Object()) = Program.Catalog("SELECT datafile, logfile FROM databases WHERE name = @p0", db)
        If found.Count = 0 Then
            SqlError(3701, 11, "Cannot drop the database '" & db & "', because it does not exist or you do not have permission.")
            Done(DoneError, 0)
            Return
        End If
        File.Delete(Path.Combine(Program.DataFolder, CStr(found(0)(0))))
        File.Delete(Path.Combine(Program.DataFolder, CStr(found(0)(1))))
        Program.Catalog("DELETE FROM databases WHERE name = @p0; DELETE FROM users WHERE db = @p0; DELETE FROM dbroles WHERE db = @p0", db)
        Done(0, 0)
    End Sub

    Private Function OpenDatabase(Optional db As String = Nothing) As SqliteConnection
        Dim found As List(Of Object()) = Program.Catalog("SELECT datafile FROM databases WHERE name = @p0", If(db, database))
        If found.Count = 0 Then Throw New InvalidOperationException("Database '" & If(db, database) & "' does not exist.")
        Dim con As New SqliteConnection("Data Source=" & Path.Combine(Program.DataFolder, CStr(found(0)(0))))
        con.Open()
        Return con
    End Function

    ''' <summary>
    ''' Session SET statements are kept for the connection; the text between them goes to SQLite.
    ''' </summary>
    Private Sub Script(text As String)
        Dim position As Integer = 0
        For Each setMatch As Match In SetStatement.Matches(text)
            RunSqlite(text.Substring(position, setMatch.Index - position))
            If setMatch.Groups("t").Success Then
                Dim tableName As String = BareTableName(setMatch.Groups("t").Value)
                ' Unlike SQL Server, which allows IDENTITY_INSERT ON for only one table per
                ' session at a time, several tables can be ON here. Every other SET option is
                ' accepted and ignored, so SET NOCOUNT ON does not stop row counts.
                If setMatch.Groups("on").Value.ToUpper() = "ON" Then identityInsert.Add(tableName) Else identityInsert.Remove(tableName)
            End If
            Done(DoneMore, 0)
            position = setMatch.Index + setMatch.Length
        Next
        RunSqlite(text.Substring(position))
        Done(0, 0)
    End Sub

    ''' <summary>
    ''' The last part of a table name such as [dbo].[Conti], without brackets.
    ''' </summary>
    Private Shared Function BareTableName(qualified As String) As String
        Return qualified.Substring(qualified.LastIndexOf("."c) + 1).Trim("["c, "]"c)
    End Function

    Private Sub RunSqlite(sql As String)
        If sql.Trim() = "" Then Return
        Try
            Using con As SqliteConnection = OpenDatabase()
                ' As SQL Server does: an explicit value for an identity column needs IDENTITY_INSERT ON.
                For Each insert As Match In InsertColumns.Matches(sql)
                    Dim tableName As String = BareTableName(insert.Groups("t").Value)
                    Dim identity As String = IdentityColumn(con, tableName)
                    If identity IsNot Nothing AndAlso Not identityInsert.Contains(tableName) AndAlso
                       insert.Groups("cols").Value.Split(","c).Any(Function(c) c.Trim().Trim("["c, "]"c).Equals(identity, StringComparison.OrdinalIgnoreCase)) Then
                        SqlError(544, 16, "Cannot insert explicit value for identity column in table '" & tableName & "' when IDENTITY_INSERT is set to OFF.")
                        Done(DoneError Or DoneMore, 0)
                        Return
                    End If
                Next
                Dim before As Long = TotalChanges(con)
                Using cmd As New SqliteCommand(sql, con), reader As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then
                            Dim names As New List(Of String)
                            For i As Integer = 0 To reader.FieldCount - 1
                                names.Add(reader.GetName(i))
                            Next
                            Dim rows As New List(Of Object())
                            While reader.Read()
                                Dim row(reader.FieldCount - 1) As Object
                                reader.GetValues(row)
                                rows.Add(row)
                            End While
                            ResultSet(names, rows)
                        End If
                    Loop While reader.NextResult()
                End Using
                If Regex.IsMatch(sql, "^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase) Then
                    Done(DoneMore Or DoneCount, TotalChanges(con) - before)
                Else
                    Done(DoneMore, 0)
                End If
            End Using
        Catch ex As SqliteException
            SqlError(50000, 16, ex.Message)
            Done(DoneError Or DoneMore, 0)
        End Try
    End Sub

    Private Shared Function TotalChanges(con As SqliteConnection) As Long
        Using cmd As New SqliteCommand("SELECT total_changes()", con)
            Return Convert.ToInt64(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' The column declared with IDENTITY in its type, or Nothing.
    ''' </summary>
    Private Shared Function IdentityColumn(con As SqliteConnection, tableName As String) As String
        Using cmd As New SqliteCommand("PRAGMA table_info(""" & tableName.Replace("""", """""") & """)", con), reader As SqliteDataReader = cmd.ExecuteReader()
            While reader.Read()
                If Convert.ToString(reader("type")).ToUpper().Contains("IDENTITY") Then Return reader.GetString(1)
            End While
        End Using
        Return Nothing
    End Function

#End Region

End Class
