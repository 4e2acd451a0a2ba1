' Stand-in for a local SQL Server Express instance named SQLEXPRESS, for machines where SQL Server
' can't be had. It answers the SQL Browser query on UDP 127.0.0.1:1434 with its TCP port and speaks
' TDS on 127.0.0.1: PRELOGIN without encryption, LOGIN7 with a SQL login of its catalog or with an
' SSPI token (a Windows login, accepted), and SQL batches. It runs itself the statements the
' installer sends for databases, logins, users and SET IDENTITY_INSERT; every other statement is
' handed to SQLite in the current database's file. Databases and catalog live in the data folder.
' Usage: mono SqlServerExpress.exe [data folder]   (default: the folder "data" beside the exe)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Microsoft.Win32

Module Program

    Public Const InstanceName As String = "SQLEXPRESS"
    Public DataFolder As String
    Private ReadOnly catalogLock As New Object()

    Sub Main(args As String())
        DataFolder = Path.GetFullPath(If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")))
        Directory.CreateDirectory(DataFolder)
        Catalog("CREATE TABLE IF NOT EXISTS databases (name TEXT PRIMARY KEY COLLATE NOCASE, datafile TEXT, logfile TEXT);" &
                "CREATE TABLE IF NOT EXISTS logins (name TEXT PRIMARY KEY COLLATE NOCASE, password TEXT);" &
                "CREATE TABLE IF NOT EXISTS serverroles (login TEXT COLLATE NOCASE, role TEXT COLLATE NOCASE, UNIQUE (login, role));" &
                "CREATE TABLE IF NOT EXISTS users (db TEXT COLLATE NOCASE, name TEXT COLLATE NOCASE, login TEXT, UNIQUE (db, name));" &
                "CREATE TABLE IF NOT EXISTS dbroles (db TEXT COLLATE NOCASE, member TEXT COLLATE NOCASE, role TEXT COLLATE NOCASE, UNIQUE (db, member, role));")
        For Each systemDb In {"master", "tempdb", "model", "msdb"}
            Catalog("INSERT OR IGNORE INTO databases VALUES (@p0, @p1, @p2)", systemDb, systemDb & ".mdf", systemDb & "_log.ldf")
        Next
        ' SQL Server setup records each instance here; the installer looks for it before installing.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL")
            key.SetValue(InstanceName, "MSSQL10." & InstanceName)
        End Using

        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim browser As New Thread(Sub() AnswerBrowser(port)) With {.IsBackground = True}
        browser.Start()
        Console.WriteLine("SQLEXPRESS stand-in: TDS on 127.0.0.1:{0}, data in {1}", port, DataFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ''' <summary>
    ''' SQL Browser: CLNT_UCAST_EX (3) or CLNT_UCAST_INST (4) naming this instance gets SVR_RESP (5).
    ''' </summary>
    Private Sub AnswerBrowser(port As Integer)
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
            Do
                Dim remote As New IPEndPoint(IPAddress.Any, 0)
                Dim request As Byte() = udp.Receive(remote)
                Dim asked As String = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0))
                If request(0) = 3 OrElse (request(0) = 4 AndAlso asked.Equals(InstanceName, StringComparison.OrdinalIgnoreCase)) Then
                    Dim text As Byte() = Encoding.ASCII.GetBytes(String.Format("ServerName;{0};InstanceName;{1};IsClustered;No;Version;10.0.1600.22;tcp;{2};;", Dns.GetHostName(), InstanceName, port))
                    Dim answer(text.Length + 2) As Byte
                    answer(0) = 5
                    BitConverter.GetBytes(CUShort(text.Length)).CopyTo(answer, 1)
                    text.CopyTo(answer, 3)
                    udp.Send(answer, answer.Length, remote)
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Runs SQL on the catalog (catalog.db in the data folder) with @p0, @p1, ... and returns its rows.
    ''' </summary>
    Public Function Catalog(sql As String, ParamArray values() As Object) As List(Of Object())
        SyncLock catalogLock
            Using con As New SqliteConnection("Data Source=" & Path.Combine(DataFolder, "catalog.db"))
                con.Open()
                Using cmd As New SqliteCommand(sql, con)
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("@p" & i, values(i))
                    Next
                    Dim rows As New List(Of Object())
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        Do
                            While reader.Read()
                                Dim row(reader.FieldCount - 1) As Object
                                reader.GetValues(row)
                                rows.Add(row)
                            End While
                        Loop While reader.NextResult()
                    End Using
                    Return rows
                End Using
            End Using
        End SyncLock
    End Function

End Module
