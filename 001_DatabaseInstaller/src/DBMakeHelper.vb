''' <summary>
''' Creates a company database and fills it from script files for two application areas, using
''' DBHelper for every SQL call. DataBaseName must be set first, because CreateDatabase names the
''' database and its files after it and the two Make methods switch the connection's catalog to it.
''' A typical order is CreateDatabase, then one Make method. That method runs the object script with
''' one connection per batch, then the data script on one connection, then maps the configured SQL
''' login.
''' </summary>
Public Class DBMakeHelper

    ''' <summary>
    ''' Places DataBaseName.mdf and DataBaseName_log.ldf in pathDataFile; the data file starts at 6
    ''' MB, the log at 3 MB, and both grow by 10%. The DBHelper result is ignored, so a failure is
    ''' not reported here.
    ''' </summary>
    Public Sub CreateDatabase(_connectionString As String, pathDataFile As String)

        Dim dataFileName As String = ""
        Dim sizeDataFile As String = ""

        dataFileName = _DataBaseName & "_dat"
        Dim FullDBPathNameMDF As String = PathCombine(pathDataFile, _DataBaseName & ".mdf")
        sizeDataFile = "10%"

        Dim LogFileName As String = ""
        Dim sizeLogFile As String = ""

        LogFileName = _DataBaseName & "_log"
        Dim FullDBPathNameLDF As String = PathCombine(pathDataFile, _DataBaseName & "_log" & ".ldf")
        sizeLogFile = "10%"

        Dim sqlstm As String = " CREATE DATABASE [" & Replace(_DataBaseName, "]", "]]") & "]" &
                               " ON PRIMARY " &
                               " (NAME = [" & Replace(dataFileName, "]", "]]") & "], " &
                               " FILENAME = '" & Replace(FullDBPathNameMDF, "'", "''") & "', " &
                               " SIZE = 6MB, FILEGROWTH =" & sizeDataFile & ") " &
                               " LOG ON (NAME =[" & Replace(LogFileName, "]", "]]") & "], " &
                               " FILENAME = '" & Replace(FullDBPathNameLDF, "'", "''") & "', " &
                               " SIZE = 3MB, " &
                               " FILEGROWTH =" & sizeLogFile & ") "

        DBHelper.ExecuteSQLStm(_connectionString, sqlstm)

    End Sub

    Public Sub MakeDatabaseObjectsAndPutDataCOGE(_connectionString As String)
        Dim result1 As Boolean = True
        Dim result2 As Boolean = True
        ' _connectionString is ByVal, so the catalog switch only affects this call's copy.
        DBHelper.SetInitCatalogInConnectionString(_connectionString, _DataBaseName)
        result1 = DBHelper.ExecuteScriptStepByStep(_connectionString, ".\ScriptCreaOggettiCoge.sql")
        result2 = DBHelper.ExecuteScriptStepByStepSingleConnection(_connectionString, ".\ScriptInserisciDatiBaseCoge.sql")
        DBHelper.MapLoginToDatabaseUser(_connectionString, impostazioni.GetSetting("LoginSql"), impostazioni.GetSetting("PasswordLoginSql"))
        ' The message appears only when both scripts ran without a failed batch; failures were
        ' already shown through the error log. The login mapping runs either way.
        If (result1 And result2) Then
            Beep()
            MsgBox("Creazione azienda completata senza errori.", MsgBoxStyle.Information, "Metodo MakeDatabaseAndPutDataCOGE()")
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as the COGE method, with the CRM scripts.
    ''' </summary>
    Public Sub MakeDatabaseObjectsAndPutDataCRM(_connectionString As String)
        Dim result1 As Boolean = True
        Dim result2 As Boolean = True
        DBHelper.SetInitCatalogInConnectionString(_connectionString, _DataBaseName)
        result1 = DBHelper.ExecuteScriptStepByStep(_connectionString, ".\ScriptCreaOggettiCRM.sql")
        result2 = DBHelper.ExecuteScriptStepByStepSingleConnection(_connectionString, ".\ScriptInserisciDatiBaseCRM.sql")
        DBHelper.MapLoginToDatabaseUser(_connectionString, impostazioni.GetSetting("LoginSql"), impostazioni.GetSetting("PasswordLoginSql"))
        If (result1 And result2) Then
            Beep()
            MsgBox("Creazione azienda completata senza errori.", MsgBoxStyle.Information, "Metodo MakeDatabaseAndPutDataCRM()")
        End If
    End Sub

    ' The SQL login that the company database is mapped to is read from Impostazioni.xml beside the exe.
    Dim impostazioni As New ClassAppSettings(ClassAppSettings.TipoFileSetting.AppSettingFile, "Impostazioni")

    Dim _DataBaseName As String = ""
    Public Property DataBaseName As String
        Get
            Return _DataBaseName
        End Get
        Set(ByVal value As String)
            _DataBaseName = value
        End Set
    End Property

End Class
