' Builds SQL Server connection strings, runs single statements and whole scripts, and manages
' databases and logins for the installer. The script runners read a file line by line and cut it
' into batches at lines that are exactly GO. They send each batch through ExecuteSQLStm and write
' failures, and on request row counts, to text logs in the current directory, which are then
' opened in notepad.exe. ExecuteSQLStm reports SQL errors in a ResultExecuteSQL instead of
' throwing, so callers inspect hasError and recordsAffected. The database-level helpers first
' switch the catalog to master with SetInitCatalogInConnectionString.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

''' <summary>
''' Every member is Shared and the class keeps no state between calls.
''' </summary>
Public Class DBHelper

#Region "Definizione generale delle costanti e delle classi"

    '*****************************************************************************************************************************************************
    'DEFINIZIONE DI COSTANTI, ENUMERATORI, CLASSI NECESSARIE PER IL FUNZIONAMENTO DELLA LIBRERIA
    '*****************************************************************************************************************************************************

    Public Enum autenticationTypes
        windows = 0
        sqlServer = 1
    End Enum

    ''' <summary>
    ''' Outcome of one non-query command. A new instance reads 0 rows, no error and an empty
    ''' message, so a failed command still shows recordsAffected = 0.
    ''' </summary>
    Public Class ResultExecuteSQL
        Dim _recordsAffected As Integer = 0
        Public Property recordsAffected As Integer
            Get
                Return _recordsAffected
            End Get
            Set(ByVal value As Integer)
                _recordsAffected = value
            End Set
        End Property
        Dim _hasError As Boolean = False
        Public Property hasError As Boolean
            Get
                Return _hasError
            End Get
            Set(ByVal value As Boolean)
                _hasError = value
            End Set
        End Property
        Dim _errorMessage As String = ""
        Public Property errorMessage As String
            Get
                Return _errorMessage
            End Get
            Set(ByVal value As String)
                _errorMessage = value
            End Set
        End Property
    End Class

#End Region

#Region "Funzioni pubbliche di interfaccia alla DBHelper"

    '*****************************************************************************************************************************************************
    'FUNZIONI PER LA DEFINIZIONE DELLA STRINGA DI CONNESSIONE
    '*****************************************************************************************************************************************************

    Public Shared Function GetDatabaseNameFromConnectionString(connectionString As String) As String
        ' Used to put the target database name into the log headers.
        Dim conBuilder As New SqlConnectionStringBuilder(connectionString)
        Return CStr(conBuilder("Initial Catalog"))
    End Function

    Public Shared Function GetConnectionString(serverName As String, databaseName As String, autenticationType As autenticationTypes, userName As String, password As String) As String
        Dim conBuilder As New SqlConnectionStringBuilder()

        conBuilder("Data Source") = serverName
        ' An empty name leaves Initial Catalog out, so the connection opens on the login's default
        ' database.
        If databaseName <> "" Then
            conBuilder("Initial Catalog") = databaseName
        End If

        ' Only the two enum values add authentication keywords. Any other value, which is possible
        ' when TestSQLConnection casts an integer, yields a string with neither Integrated
        ' Security nor credentials.
        Select Case autenticationType
            Case autenticationTypes.windows
                conBuilder("Integrated Security") = True
            Case autenticationTypes.sqlServer
                conBuilder("Integrated Security") = False
                conBuilder("User ID") = userName
                conBuilder("Password") = password
        End Select
        Return conBuilder.ConnectionString
    End Function

    ''' <summary>
    ''' Rewrites the caller's variable through ByRef and keeps every other keyword. Callers that
    ''' received their string ByVal only change their own local copy.
    ''' </summary>
    Public Shared Sub SetInitCatalogInConnectionString(ByRef connectionString As String, initCatalog As String)
        Dim conBuilder As New SqlConnectionStringBuilder()
        conBuilder.ConnectionString = connectionString
        conBuilder.InitialCatalog = initCatalog
        connectionString = conBuilder.ConnectionString
    End Sub

    '*****************************************************************************************************************************************************
    'FUNZIONI DI ESECUZIONE COMANDI SQL
    '*****************************************************************************************************************************************************
    Public Shared Function ExecuteSQLStm(connectionString As String, sqlStm As String) As ResultExecuteSQL

        Dim result As New ResultExecuteSQL()

        'apro una connessione ed eseguo il comando 
        Using dbCon As New SqlConnection(connectionString)
            ' Open is outside the Try, so a connection failure propagates as an exception instead
            ' of being reported in the result.
            dbCon.Open()

            Dim dbCmd As New SqlCommand(sqlStm, dbCon)
            ' Only SqlException becomes hasError; any other exception type thrown by the command
            ' propagates to the caller.
            Try
                ' ExecuteNonQuery gives -1 for statements that affect no rows, such as DDL, and
                ' DropDatabase relies on this.
                result.recordsAffected = dbCmd.ExecuteNonQuery
                result.hasError = False
                result.errorMessage = ""
            Catch ex As SqlException
                CursoreDefault()
                result.hasError = True
                result.errorMessage = ex.Message
            Finally
                dbCon.Close()
            End Try

        End Using

        Return result

    End Function

    ''' <summary>
    ''' Runs on a connection that the caller owns and has already opened. It is neither opened nor
    ''' closed here, so session settings carry over between calls.
    ''' </summary>
    Public Shared Function ExecuteSQLStm(sqlCon As SqlConnection, sqlStm As String) As ResultExecuteSQL

        Dim result As New ResultExecuteSQL()
        Dim dbCmd As New SqlCommand(sqlStm, sqlCon)
        Try
            result.recordsAffected = dbCmd.ExecuteNonQuery
            result.hasError = False
            result.errorMessage = ""
        Catch ex As SqlException
            CursoreDefault()
            result.hasError = True
            result.errorMessage = ex.Message
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Runs a script with a new connection for each batch and returns True only when no batch
    ''' failed. Each batch gets its own session, so a SET IDENTITY_INSERT ... ON left active by one
    ''' batch is re-issued at the head of the next one through GetLastIdentityInsertStatement.
    ''' </summary>
    Public Shared Function ExecuteScriptStepByStep(connectionString As String, fileNameScript As String, Optional ByVal lblMessages As Label = Nothing, Optional ByVal showReport As Boolean = False) As Boolean

        'Viene utilizzata una connessione per ogni comando
        Dim countCmdInError As Integer = 0
        Dim swLogOperazioni As StreamWriter = Nothing
        If showReport Then
            ' Both log files are overwritten on every run and are created in the current
            ' directory, not beside the script.
            swLogOperazioni = New StreamWriter(".\LogOperazioneEseguiteEsecuzioneScript.txt", False)
            swLogOperazioni.WriteLine(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - OPERAZIONI ESEGUITE CORRETTAMENTE SUL DATABASE " & UCase(GetDatabaseNameFromConnectionString(connectionString)))
            swLogOperazioni.WriteLine("")
        End If
        ' The error log is always created, even when nothing fails.
        Dim swLogErrori As New StreamWriter(".\LogErroriEsecuzioneScript.txt", False)
        swLogErrori.WriteLine(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - RISCONTRATI ERRORI DURANTE L'ELABORAZIONE DELLO SCRIPT " & UCase(GetDatabaseNameFromConnectionString(connectionString)))
        swLogErrori.WriteLine("")

        Dim sr As StreamReader = Nothing
        Dim sb As StringBuilder = Nothing
        Dim sLine As String = ""
        Dim previousIdentityInsertStatement As String = ""
        sr = New StreamReader(fileNameScript)
        Do

            sb = New StringBuilder()
            ' Collects lines until one equals exactly GO (case- and whitespace-sensitive) or the
            ' file ends. Each line is prefixed by CRLF, so a batch starts with a line break, and
            ' the GO line itself is never sent.
            Do
                sLine = sr.ReadLine
                If sLine = "GO" Or sLine Is Nothing Then
                    Exit Do
                Else
                    sb.Append(vbCrLf & sLine)
                End If
            Loop

            ' Consecutive GO lines, or a GO at the end of the file, leave an empty builder, which
            ' is skipped.
            If sb IsNot Nothing AndAlso sb.Length > 0 Then
                If lblMessages IsNot Nothing Then
                    ' Shows the first 65 characters with line breaks removed; Refresh forces the
                    ' repaint while this loop keeps the thread busy.
                    lblMessages.Text = Left(sb.ToString().Replace(System.Environment.NewLine, String.Empty), 65) & "..."
                    lblMessages.Refresh()
                End If
                Try
                    Dim result As ResultExecuteSQL
                    Dim batchStm As String = sb.ToString()
                    Dim sqlStm As String = batchStm
                    ' The carried SET IDENTITY_INSERT ... ON line is prepended only to the text
                    ' that is sent; the batch is logged and scanned without it.
                    If previousIdentityInsertStatement <> "" And sqlStm <> "" Then
                        sqlStm = previousIdentityInsertStatement & vbCrLf & sqlStm
                    End If
                    result = ExecuteSQLStm(connectionString, sqlStm)

                    ' The next carry is computed from the raw batch, so only what this batch
                    ' itself says keeps, replaces or clears it, whether or not the batch
                    ' succeeded.
                    previousIdentityInsertStatement = GetLastIdentityInsertStatement(batchStm, previousIdentityInsertStatement)

                    If result.hasError Then
                        swLogErrori.WriteLine("** ERRORE DURANTE L'ESECUZIONE DEL SEGUENTE BLOCCO DI COMANDI **" & vbCrLf & "MESSAGGIO DI ERRORE: " & result.errorMessage & sb.ToString & vbCrLf)
                        countCmdInError += 1
                    Else
                        ' With showReport on, only batches that changed at least one row are
                        ' written; batches returning -1 or 0 are left out of the report.
                        If showReport AndAlso result.recordsAffected > 0 Then swLogOperazioni.WriteLine("** OPERAZIONE ESEGUITA CORRETTAMENTE - INTERESSATI N. " & result.recordsAffected.ToString & " RECORDS **" & vbCrLf & sb.ToString & vbCrLf)
                    End If
                Catch ex As Exception
                    ' Catches failures that ExecuteSQLStm does not absorb, such as a connection
                    ' that cannot be opened. The failure is counted and the script continues with
                    ' the next batch.
                    swLogErrori.WriteLine("** ERRORE DURANTE L'ESECUZIONE DEL SEGUENTE BLOCCO DI COMANDI **" & vbCrLf & "MESSAGGIO DI ERRORE: " & ex.Message & sb.ToString & vbCrLf)
                    countCmdInError += 1
                End Try
            End If
        Loop Until sLine Is Nothing
        sr.Close()
        If showReport Then swLogOperazioni.Close()
        swLogErrori.Close()
        ' The error log is shown only when something failed, while the report is shown whenever it
        ' was requested.
        If countCmdInError > 0 Then Process.Start("notepad.exe", ".\LogErroriEsecuzioneScript.txt")
        If showReport Then Process.Start("notepad.exe", ".\LogOperazioneEseguiteEsecuzioneScript.txt")
        Return (countCmdInError = 0)
    End Function

    ''' <summary>
    ''' Uses the same batching and logging as ExecuteScriptStepByStep, but over one open connection.
    ''' Session state such as IDENTITY_INSERT therefore persists on its own and no prefix is
    ''' carried. A failure to open the connection propagates to the caller instead of being logged.
    ''' </summary>
    Public Shared Function ExecuteScriptStepByStepSingleConnection(connectionString As String, fileNameScript As String, Optional ByVal lblMessages As Label = Nothing, Optional ByVal showReport As Boolean = False) As Boolean
        'APRO UNA CONNESSIONE E LA UTILIZZO PER TUTTI I COMANDI
        Dim countCmdInError As Integer = 0
        Using sqlCon As New SqlConnection(connectionString)
            sqlCon.Open()

            Dim swLogOperazioni As StreamWriter = Nothing
            If showReport Then
                swLogOperazioni = New StreamWriter(".\LogOperazioneEseguiteEsecuzioneScript.txt", False)
                swLogOperazioni.WriteLine(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - OPERAZIONI ESEGUITE CORRETTAMENTE SUL DATABASE " & UCase(GetDatabaseNameFromConnectionString(connectionString)))
                swLogOperazioni.WriteLine("")
            End If
            Dim swLogErrori As New StreamWriter(".\LogErroriEsecuzioneScript.txt", False)
            swLogErrori.WriteLine(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - RISCONTRATI ERRORI DURANTE L'ELABORAZIONE DELLO SCRIPT " & UCase(GetDatabaseNameFromConnectionString(connectionString)))
            swLogErrori.WriteLine("")

            Dim sr As StreamReader = Nothing
            Dim sb As StringBuilder = Nothing
            Dim sLine As String = ""
            Dim previousIdentityInsertStatement As String = ""
            sr = New StreamReader(fileNameScript)
            Do

                sb = New StringBuilder()
                Do
                    sLine = sr.ReadLine
                    If sLine = "GO" Or sLine Is Nothing Then
                        Exit Do
                    Else
                        sb.Append(vbCrLf & sLine)
                    End If
                Loop

                If sb IsNot Nothing AndAlso sb.Length > 0 Then
                    If lblMessages IsNot Nothing Then
                        lblMessages.Text = Left(sb.ToString().Replace(System.Environment.NewLine, String.Empty), 65) & "..."
                        lblMessages.Refresh()
                    End If
                    Try
                        Dim result As ResultExecuteSQL
                        result = ExecuteSQLStm(sqlCon, sb.ToString())
                        If result.hasError Then
                            swLogErrori.WriteLine("** ERRORE DURANTE L'ESECUZIONE DEL SEGUENTE BLOCCO DI COMANDI **" & vbCrLf & "MESSAGGIO DI ERRORE: " & result.errorMessage & sb.ToString & vbCrLf)
                            countCmdInError += 1
                        Else
                            If showReport AndAlso result.recordsAffected > 0 Then swLogOperazioni.WriteLine("** OPERAZIONE ESEGUITA CORRETTAMENTE - INTERESSATI N. " & result.recordsAffected.ToString & " RECORDS **" & vbCrLf & sb.ToString & vbCrLf)
                        End If
                    Catch ex As Exception
                        swLogErrori.WriteLine("** ERRORE DURANTE L'ESECUZIONE DEL SEGUENTE BLOCCO DI COMANDI **" & vbCrLf & "MESSAGGIO DI ERRORE: " & ex.Message & sb.ToString & vbCrLf)
                        countCmdInError += 1
                    End Try
                End If
            Loop Until sLine Is Nothing
            sr.Close()
            If showReport Then swLogOperazioni.Close()
            swLogErrori.Close()
            If countCmdInError > 0 Then Process.Start("notepad.exe", ".\LogErroriEsecuzioneScript.txt")
            If showReport Then Process.Start("notepad.exe", ".\LogOperazioneEseguiteEsecuzioneScript.txt")
            sqlCon.Close()
        End Using
        Return (countCmdInError = 0)
    End Function

    ''' <summary>
    ''' Returns the IDENTITY_INSERT state to carry after a batch: the last SET IDENTITY_INSERT line
    ''' if it ends in ON, an empty string if it ends in OFF, and previousIdentityInsertStatement
    ''' unchanged if the batch has no such statement. Example: for CRLF &amp; "SET IDENTITY_INSERT
    ''' [T] ON" &amp; CRLF &amp; "INSERT ...", the match is at 2 and the line break at 28. Mid takes
    ''' the 26 characters of that line, ON is found at 24 and OFF at -1, so the whole line is
    ''' returned.
    ''' </summary>
    Public Shared Function GetLastIdentityInsertStatement(ByVal sqlstm As String, previousIdentityInsertStatement As String) As String
        Dim identityInsertStatement As String = ""
        ' Upper-casing makes the search case-insensitive, and the offsets are the same in both
        ' strings.
        Dim indexOfSetIdentityInsert As Integer = sqlstm.ToUpper().LastIndexOf("SET IDENTITY_INSERT")
        identityInsertStatement = previousIdentityInsertStatement
        If indexOfSetIdentityInsert <> -1 Then
            Dim indexOfEndLine As Integer = sqlstm.IndexOf(vbCrLf, indexOfSetIdentityInsert)
            Dim lastLineOfSqlstm As String = ""
            ' With no CRLF after it, the statement is on the last line of the batch and runs to
            ' the end of the text.
            If indexOfEndLine > 0 Then
                ' Mid is 1-based, hence the +1 on the 0-based index.
                lastLineOfSqlstm = Mid(sqlstm, indexOfSetIdentityInsert + 1, indexOfEndLine - indexOfSetIdentityInsert)
            Else
                lastLineOfSqlstm = Mid(sqlstm, indexOfSetIdentityInsert + 1)
            End If
            Dim indexOfEndON As Integer = lastLineOfSqlstm.ToUpper().LastIndexOf("ON")
            Dim indexOfEndOFF As Integer = lastLineOfSqlstm.ToUpper().LastIndexOf("OFF")
            ' Whichever of ON and OFF appears last in that line decides the result. The ON result
            ' is cut right after ON (index + 2), which drops any trailing text such as a
            ' semicolon.
            If indexOfEndON > 0 And indexOfEndON > indexOfEndOFF Then
                identityInsertStatement = Mid(lastLineOfSqlstm, 1, indexOfEndON + 2)
            ElseIf indexOfEndOFF > 0 And indexOfEndOFF > indexOfEndON Then
                identityInsertStatement = ""
            End If
        End If
        Return identityInsertStatement
    End Function

    '*****************************************************************************************************************************************************
    'FUNZIONI PER GESTIRE I DATABASE
    '*****************************************************************************************************************************************************
    Public Shared Function ExistsDatabase(connectionString As String, databaseName As String) As Boolean
        ' Compares every name in master.sys.databases case-insensitively after trimming and stops
        ' at the first match. The switch to master changes only this method's copy of the string.
        Dim trovato As Boolean = False
        SetInitCatalogInConnectionString(connectionString, "Master")
        Dim sqlstm As String = "SELECT name FROM master.sys.databases"
        Dim dbCon As New SqlConnection(connectionString)
        dbCon.Open()

        Dim dbCmd As New SqlCommand()
        dbCmd.Connection = dbCon
        dbCmd.CommandType = CommandType.Text
        dbCmd.CommandText = sqlstm

        Dim reader As SqlDataReader = dbCmd.ExecuteReader()
        Do While True
            Try
                If (reader.Read()) Then
                    If reader.GetString(0).ToUpper().Trim() = databaseName.ToUpper().Trim() Then
                        trovato = True
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Catch ex As Exception
                ' A read error is shown in a message box and ends the scan; because a match exits
                ' at once, the result here is False.
                MsgBox(ex.Message, MsgBoxStyle.Information, "Metodo DBHelper.GetDatabasesList")
                Exit Do
            End Try

        Loop
        dbCon.Close()
        Return trovato
    End Function

    ''' <summary>
    ''' Opens a connection built from the given parts and queries sys.Tables, so success needs a
    ''' reachable server, valid credentials and access to the chosen database. The outcome text is
    ''' always written to connectionMessage, and silent=False also shows it in a dialog. Any
    ''' exception, including one from Open, makes the method return False.
    ''' </summary>
    Public Shared Function TestSQLConnection(serverName As String, databaseName As String, autenticationType As Integer, userName As String, password As String, ByRef connectionMessage As String, Optional ByVal silent As Boolean = True) As Boolean

        CursoreClessidra()
        'Test se il server sia attivo e user e password siano corretti
        Dim connectionString As String = GetConnectionString(serverName, databaseName, CType(autenticationType, autenticationTypes), userName, password)
        Try
            Using dbCon As New SqlConnection(connectionString)
            dbCon.Open()

            Dim sqlstm = "SELECT * from sys.Tables"
            Dim dbCmd As New SqlCommand(sqlstm, dbCon)
            dbCmd.ExecuteNonQuery()
            CursoreDefault()

            connectionMessage = "Connessione eseguita con successo."
            If Not silent Then MessageBox.Show(connectionMessage, "Test di connessione", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Using
            Return True
        Catch ex As Exception
            CursoreDefault()
            connectionMessage = "Test di connessione fallito." & vbCrLf & ex.Message
            If Not silent Then MessageBox.Show(connectionMessage, "Test di connessione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Connects to master because SQL Server cannot drop the database a connection is currently
    ''' using. Closing brackets are doubled so the name stays a single identifier.
    ''' </summary>
    Public Shared Function DropDatabase(connectionString As String, databaseName As String) As Boolean
        SetInitCatalogInConnectionString(connectionString, "Master")
        Dim sqlstm As String = ""
        sqlstm = "DROP DATABASE [" & Replace(databaseName, "]", "]]") & "] "
        ' DROP DATABASE affects no rows, so success shows as -1. A failed command leaves
        ' recordsAffected at 0 and gives False.
        If (DBHelper.ExecuteSQLStm(connectionString, sqlstm).recordsAffected) = -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ensures a SQL login exists and grants it the sysadmin and securityadmin server roles. It
    ''' then recreates a user for that login in the connection's current database as db_owner, so
    ''' the connection string must already target that database. The result of each step is
    ''' discarded, so one failing step does not stop the later ones.
    ''' </summary>
    Public Shared Sub MapLoginToDatabaseUser(connectionString As String, sqlLoginName As String, sqlLoginPassword As String)
        Dim sqlstm As String = ""
        ' The name and password go into N'...' literals with quotes doubled, and the name goes
        ' into [...] identifiers with closing brackets doubled.
        Dim loginLiteral As String = Replace(sqlLoginName, "'", "''")
        Dim loginIdentifier As String = Replace(sqlLoginName, "]", "]]")
        Dim passwordLiteral As String = Replace(sqlLoginPassword, "'", "''")

        ' An existing login is left as it is, including its password.
        sqlstm = "IF NOT EXISTS(SELECT name FROM master.dbo.syslogins WHERE name = N'" & loginLiteral & "') " & _
                 "BEGIN   CREATE LOGIN [" & loginIdentifier & "]   WITH PASSWORD = N'" & passwordLiteral & "',   DEFAULT_DATABASE = Master,   CHECK_POLICY = OFF,   CHECK_EXPIRATION = OFF END"
        ExecuteSQLStm(connectionString, sqlstm)

        sqlstm = "EXEC master..sp_addsrvrolemember @loginame = N'" & loginLiteral & "', @rolename = N'sysadmin'"
        ExecuteSQLStm(connectionString, sqlstm)

        sqlstm = "EXEC master..sp_addsrvrolemember @loginame = N'" & loginLiteral & "', @rolename = N'securityadmin'"
        ExecuteSQLStm(connectionString, sqlstm)

        ' Dropping first replaces any existing user of that name with one bound to this login.
        sqlstm = "IF  EXISTS (SELECT * FROM sys.database_principals WHERE name = N'" & loginLiteral & "')" & _
                 "DROP USER [" & loginIdentifier & "]"
        ExecuteSQLStm(connectionString, sqlstm)

        sqlstm = "CREATE USER [" & loginIdentifier & "] FOR LOGIN [" & loginIdentifier & "]"
        ExecuteSQLStm(connectionString, sqlstm)

        sqlstm = "EXEC sp_addrolemember N'db_owner', N'" & loginLiteral & "'"
        ExecuteSQLStm(connectionString, sqlstm)

    End Sub

#End Region

End Class
