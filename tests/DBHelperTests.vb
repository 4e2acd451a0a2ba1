' DBHelper's rules and its calls on the SQL Server Express stand-in, and ClassAppSettings.
Imports System.Data.SqlClient
Imports System.IO

Public Class DBHelperTests

    <Fact>
    Public Sub ConnectionStringRules()
        ' With Windows authentication the user and password are dropped, so "u" and "p" never
        ' reach the string.
        Assert.Equal("Data Source=srv;Initial Catalog=db;Integrated Security=True",
                     DBHelper.GetConnectionString("srv", "db", DBHelper.autenticationTypes.windows, "u", "p"))
        Dim sqlServer As String = DBHelper.GetConnectionString("srv", "db", DBHelper.autenticationTypes.sqlServer, "u", "p")
        Assert.Equal("Data Source=srv;Initial Catalog=db;Integrated Security=False;User ID=u;Password=p", sqlServer)
        ' An empty catalogue leaves out the whole Initial Catalog part instead of writing it
        ' empty.
        Assert.Equal("Data Source=srv;Integrated Security=True", DBHelper.GetConnectionString("srv", "", DBHelper.autenticationTypes.windows, "", ""))
        ' The string is changed in place, since the assertion reads the same variable; only the
        ' catalogue value changes and every other part keeps its place.
        DBHelper.SetInitCatalogInConnectionString(sqlServer, "altro")
        Assert.Equal("Data Source=srv;Initial Catalog=altro;Integrated Security=False;User ID=u;Password=p", sqlServer)
    End Sub

    <Fact>
    Public Sub LastIdentityInsertStatement()
        ' The second argument is the statement carried from earlier batches: an ON in the batch
        ' becomes the new one.
        Assert.Equal("SET IDENTITY_INSERT dbo.T ON", DBHelper.GetLastIdentityInsertStatement(vbCrLf & "SET IDENTITY_INSERT dbo.T ON", ""))
        ' An OFF for the carried table clears it, so the result is empty.
        Assert.Equal("", DBHelper.GetLastIdentityInsertStatement(vbCrLf & "SET IDENTITY_INSERT dbo.T OFF", "SET IDENTITY_INSERT dbo.T ON"))
        ' A batch with no IDENTITY_INSERT statement returns the carried statement unchanged.
        Assert.Equal("SET IDENTITY_INSERT T ON", DBHelper.GetLastIdentityInsertStatement(vbCrLf & "INSERT INTO T VALUES (1)", "SET IDENTITY_INSERT T ON"))
        ' Statements are taken in order and the last one wins: A is turned on, A is turned off,
        ' then B is turned on, so B's ON remains.
        Assert.Equal("SET IDENTITY_INSERT B ON", DBHelper.GetLastIdentityInsertStatement(vbCrLf & "SET IDENTITY_INSERT A ON" & vbCrLf & "SET IDENTITY_INSERT A OFF" & vbCrLf & "SET IDENTITY_INSERT B ON" & vbCrLf & "INSERT INTO B VALUES (1)", ""))
        ' The dbo. prefix on both statements still matches, so the OFF clears the carried ON.
        Assert.Equal("", DBHelper.GetLastIdentityInsertStatement(vbCrLf & "SET IDENTITY_INSERT dbo.Conti OFF", "SET IDENTITY_INSERT dbo.Conti ON"))
    End Sub

    <Fact>
    Public Sub PublicCallsOnTheServer()
        ' Dropping first means CreateDatabase always starts with no database of that name,
        ' whatever an earlier run left behind.
        DropIfExists("PUBBLICO")
        ' Call is needed because VB cannot begin a statement with a New expression whose method is
        ' invoked.
        Call New DBMakeHelper With {.DataBaseName = "PUBBLICO"}.CreateDatabase(Master(), Path.GetTempPath())
        ' The lower-case name still finds the database, so ExistsDatabase matches the name without
        ' regard to case.
        Assert.True(DBHelper.ExistsDatabase(Master(), "pubblico"))
        Dim message As String = ""
        Assert.True(DBHelper.TestSQLConnection(Server, "PUBBLICO", DBHelper.autenticationTypes.windows, "", "", message))
        Assert.Equal("Connessione eseguita con successo.", message)
        Dim pubblico As String = DBHelper.GetConnectionString(Server, "PUBBLICO", DBHelper.autenticationTypes.windows, "", "")
        ' After the login is mapped to a database user, SQL Server authentication works with that
        ' password and fails with any other.
        DBHelper.MapLoginToDatabaseUser(pubblico, "utenteprova", "segreta")
        Assert.True(DBHelper.TestSQLConnection(Server, "PUBBLICO", DBHelper.autenticationTypes.sqlServer, "utenteprova", "segreta", message))
        Assert.False(DBHelper.TestSQLConnection(Server, "PUBBLICO", DBHelper.autenticationTypes.sqlServer, "utenteprova", "sbagliata", message))
        ' The failure message replaces the earlier success message: a fixed prefix, a line break,
        ' then the server's own error text.
        Assert.StartsWith("Test di connessione fallito." & vbCrLf & "Login failed for user 'utenteprova'.", message)
        Assert.True(DBHelper.DropDatabase(Master(), "PUBBLICO"))
        Assert.False(DBHelper.ExistsDatabase(Master(), "PUBBLICO"))
        ' Dropping a database that is already gone returns False rather than throwing.
        Assert.False(DBHelper.DropDatabase(Master(), "PUBBLICO"))
    End Sub

    ''' <summary>
    ''' A new empty database SCRIPTS and a script of these lines; returns the script's path.
    ''' </summary>
    Private Function Script(ParamArray lines() As String) As String
        ' Each call drops and recreates SCRIPTS, so every script test runs against an empty
        ' database.
        DropIfExists("SCRIPTS")
        Call New DBMakeHelper With {.DataBaseName = "SCRIPTS"}.CreateDatabase(Master(), Path.GetTempPath())
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this connection string is computed again each
    ''' time; it depends only on Server.
    ''' </summary>
    Private ReadOnly scripts As String = DBHelper.GetConnectionString(Server, "SCRIPTS", DBHelper.autenticationTypes.windows, "", "")

    ''' <summary>
    ''' Removing every occurrence and dividing the lost length by the part's length counts
    ''' non-overlapping matches; for example, "abab" with "ab" gives (4 - 0) \ 2 = 2. The part must
    ''' not be empty.
    ''' </summary>
    Private Function Occurrences(text As String, part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub FailedBatchIsLoggedAndShownWhileTheOthersRun()
        ' The recording program comes first on PATH, so when the logs are opened the arguments are
        ' written to a file instead of an editor starting.
        Dim notepad As String = RecordingProgram("notepad.exe")
        ' There are three batches: the table creation, an insert into a table that does not exist,
        ' and two inserts into A.
        Dim file As String = Script("CREATE TABLE [A] ([Id] int NOT NULL)", "GO", "INSERT INTO [Manca] ([Id]) VALUES (1)", "GO",
                                    "INSERT INTO [A] ([Id]) VALUES (1);", "INSERT INTO [A] ([Id]) VALUES (2);", "GO")
        ' False reports that a batch failed, yet the remaining batches still run; with True as the
        ' last argument the logs are opened afterwards, as the wait below shows.
        Assert.False(DBHelper.ExecuteScriptStepByStep(scripts, file, Nothing, True))
        ' Both logs are written under relative names, so they are found in the current directory.
        Dim errors As String = IO.File.ReadAllText("LogErroriEsecuzioneScript.txt")
        Assert.Equal(1, Occurrences(errors, "** ERRORE"))
        Assert.Contains("no such table: Manca", errors)
        Assert.Contains("INSERT INTO [Manca]", errors)
        ' Both inserts in the third batch were applied even though the batch before them failed.
        Assert.Equal("2", Scalar("SCRIPTS", "SELECT COUNT(*) FROM [A]"))
        Dim report As String = IO.File.ReadAllText("LogOperazioneEseguiteEsecuzioneScript.txt")
        ' Two batches succeeded but there is only one report entry: the table creation affects no
        ' rows and is not reported.
        Assert.Equal(1, Occurrences(report, "** OPERAZIONE"))
        Assert.Contains("INTERESSATI N. 2 RECORDS", report)
        ' The recorder appends one line for each start, so the test waits until the report log has
        ' been opened and only then checks for the error log.
        WaitFor(Function() IO.File.Exists(notepad) AndAlso IO.File.ReadAllText(notepad).Contains("LogOperazione"))
        Assert.Contains("LogErroriEsecuzioneScript.txt", IO.File.ReadAllText(notepad))
    End Sub

    <Fact>
    Public Sub BatchesEndOnlyAtLinesThatAreExactlyGoAndEmptyOnesAreSkipped()
        ' Lines reading GO with nothing before them give empty batches, which are skipped.
        ' Lower-case "go" and " GO" with a leading space do not end a batch, so each one joins the
        ' batch text. That gives two failing batches.
        Dim file As String = Script("GO", "GO", "CREATE TABLE [B] ([Id] int)", "go", "GO", " GO", "GO")
        Assert.False(DBHelper.ExecuteScriptStepByStep(scripts, file))
        Dim errors As String = IO.File.ReadAllText("LogErroriEsecuzioneScript.txt")
        Assert.Equal(2, Occurrences(errors, "** ERRORE"))
        ' The logged batch text keeps its lines joined by CRLF, and the batch ends with one.
        Assert.Contains(vbCrLf & "CREATE TABLE [B] ([Id] int)" & vbCrLf & "go" & vbCrLf, errors)
        Assert.Contains(vbCrLf & " GO" & vbCrLf, errors)
    End Sub

    <Fact>
    Public Sub PerConnectionRunnerCarriesIdentityInsertUntilOff()
        Dim file As String = Script("CREATE TABLE [C] ([Id] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [Nome] nvarchar(10))", "GO",
                                    "SET IDENTITY_INSERT [C] ON", "GO", "INSERT INTO [C] ([Id], [Nome]) VALUES (1, 'uno')", "GO",
                                    "SET IDENTITY_INSERT [C] OFF", "GO", "INSERT INTO [C] ([Id], [Nome]) VALUES (2, 'due')", "GO")
        ' Each batch runs on its own connection, so the ON is carried and replayed before later
        ' batches until the OFF clears it. The first insert succeeds; the insert after the OFF
        ' fails, and it is the only error.
        Assert.False(DBHelper.ExecuteScriptStepByStep(scripts, file))
        Dim errors As String = IO.File.ReadAllText("LogErroriEsecuzioneScript.txt")
        Assert.Equal(1, Occurrences(errors, "** ERRORE"))
        Assert.Contains("Cannot insert explicit value for identity column in table 'C' when IDENTITY_INSERT is set to OFF.", errors)
        Assert.Contains("'due'", errors)
        Assert.Equal("1", Scalar("SCRIPTS", "SELECT COUNT(*) FROM [C]"))
    End Sub

    <Fact>
    Public Sub SingleConnectionRunnerThrowsBeforeAnyLogWhenTheConnectionFails()
        Dim file As String = Script("SELECT 1", "GO")
        ' The log is deleted first, so the check below shows that this run did not create it.
        IO.File.Delete("LogErroriEsecuzioneScript.txt")
        Dim missing As String = DBHelper.GetConnectionString(Server, "NONESISTE", DBHelper.autenticationTypes.windows, "", "")
        ' The connection to the missing database is opened before any batch runs or anything is
        ' logged, so the SqlException reaches the caller.
        Assert.Throws(Of SqlException)(Function() DBHelper.ExecuteScriptStepByStepSingleConnection(missing, file))
        Assert.False(IO.File.Exists("LogErroriEsecuzioneScript.txt"))
    End Sub

    <Fact>
    Public Sub SettingsReadBackReplaceAndDefaultToEmpty()
        ' The settings file is named after the second argument plus .xml and lives in the startup
        ' folder; deleting it makes the test start with no settings.
        IO.File.Delete(Path.Combine(Application.StartupPath, "ImpostazioniProva.xml"))
        Dim settings As New ClassAppSettings(ClassAppSettings.TipoFileSetting.AppSettingFile, "ImpostazioniProva")
        settings.SaveSetting("Server", "uno")
        Assert.Equal("uno", settings.GetSetting("Server"))
        settings.SaveSetting("Server", "due")
        ' A new instance reads the value back from the file, so SaveSetting writes it to disk and
        ' does not only keep it in memory.
        Assert.Equal("due", New ClassAppSettings(ClassAppSettings.TipoFileSetting.AppSettingFile, "ImpostazioniProva").GetSetting("Server"))
        ' Saving an existing name replaces its entry rather than adding a second one.
        Assert.Equal(1, Occurrences(IO.File.ReadAllText(Path.Combine(Application.StartupPath, "ImpostazioniProva.xml")), "name=""Server"""))
        ' An unknown name gives an empty string, not Nothing and not an exception.
        Assert.Equal("", settings.GetSetting("Manca"))
    End Sub

End Class
