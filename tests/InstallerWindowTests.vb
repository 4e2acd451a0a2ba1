' The installer's window: its start, the checks of OK, and the operations that OK runs.
Imports System.IO
Imports System.Threading

Public Class InstallerWindowTests

    ''' <summary>
    ''' The message expected once for each company that OK creates, so creating both companies
    ''' expects it twice.
    ''' </summary>
    Private Const Done As String = "Creazione azienda completata senza errori."

    <Fact>
    Public Sub StartShowsTheWindowAndChiudiClosesIt()
        Dim shown As frmSetupServer = Nothing
        Dim wasVisible As Boolean = False
        ' Forms open before the start are remembered so that an installer window already open from
        ' another test is not taken for the one that Main shows.
        Dim before As List(Of frmSetupServer) = Application.OpenForms.OfType(Of frmSetupServer)().ToList()
        Run(AddressOf FunzioniComuni.Main,
            Sub()
                ' The callback can run more than once; after the window is found, later calls do
                ' nothing.
                If shown IsNot Nothing Then Return
                shown = Application.OpenForms.OfType(Of frmSetupServer)().Except(before).FirstOrDefault()
                If shown Is Nothing Then Return
                wasVisible = shown.Visible
                ' Pressing Chiudi inside the callback lets Run return; the window must then be
                ' hidden with DialogResult Cancel.
                Find(Of Button)(shown, "btnChiudi").PerformClick()
            End Sub)
        Assert.True(wasVisible)
        Assert.Equal(DialogResult.Cancel, shown.DialogResult)
        Assert.False(shown.Visible)
    End Sub

    <Fact>
    Public Sub OkChecksTheChoicesBeforeRunning()
        Dim form As frmSetupServer = ShownInstaller()
        Dim ok As Button = Find(Of Button)(form, "btnOk")
        ' With nothing checked, OK stops at the first check and shows only this message.
        Assert.Equal({"Scegliere almeno un'operazione da eseguire."}, Run(AddressOf ok.PerformClick))
        Find(Of CheckBox)(form, "cbCreaNuovaAziendaCOGE").Checked = True
        Find(Of TextBox)(form, "txtNomeDBP1").Text = "ab"
        ' A two-letter code such as "ab" fails the three-character rule for the COGE code.
        Assert.Equal({"Attenzione il codice dell'azienda deve essere di 3 caratteri, impossibile continuare."}, Run(AddressOf ok.PerformClick))
        ' COGE is unchecked so that the next press reaches the CRM check, whose database name is
        ' still empty.
        Find(Of CheckBox)(form, "cbCreaNuovaAziendaCOGE").Checked = False
        Find(Of CheckBox)(form, "cbCreaNuovaAziendaCRM").Checked = True
        Assert.Equal({"Attenzione non è stato impostato il nome per il database per il CRM, impossibile continuare."}, Run(AddressOf ok.PerformClick))
        ' A refused OK leaves DialogResult at None, so the window stays open.
        Assert.Equal(DialogResult.None, form.DialogResult)
        form.Close()
    End Sub

    <Fact>
    Public Sub ModificaSuffissoEnablesTheSuffixAndLeavingTheCodeUppercasesIt()
        Dim form As frmSetupServer = ShownInstaller()
        Find(Of CheckBox)(form, "cbCreaNuovaAziendaCOGE").Checked = True
        Dim code As TextBox = Find(Of TextBox)(form, "txtNomeDBP1")
        Dim suffix As TextBox = Find(Of TextBox)(form, "txtNomeDBP2")
        ' The suffix can only be typed after btnModificaSuffisso is pressed.
        Assert.False(suffix.Enabled)
        Find(Of Button)(form, "btnModificaSuffisso").PerformClick()
        Assert.True(suffix.Enabled)
        MoveTo(code)
        code.Text = "abc"
        ' Moving focus away from the code is what uppercases it, so "abc" becomes "ABC".
        MoveTo(suffix)
        Assert.Equal("ABC", code.Text)
        form.Close()
    End Sub

    ''' <summary>
    ''' Chooses COGE with code and suffix, and CRM with its name, where given, then presses OK.
    ''' </summary>
    Private Function PressOk(form As frmSetupServer, Optional code As String = Nothing, Optional suffix As String = Nothing, Optional crm As String = Nothing) As List(Of String)
        If code IsNot Nothing Then
            Find(Of CheckBox)(form, "cbCreaNuovaAziendaCOGE").Checked = True
            ' Focus goes to the code before the text is set so that moving to OK afterwards leaves
            ' the field and uppercases it.
            MoveTo(Find(Of TextBox)(form, "txtNomeDBP1"))
            Find(Of TextBox)(form, "txtNomeDBP1").Text = code
            ' The suffix box is enabled before its text is set.
            Find(Of Button)(form, "btnModificaSuffisso").PerformClick()
            Find(Of TextBox)(form, "txtNomeDBP2").Text = suffix
        End If
        If crm IsNot Nothing Then
            Find(Of CheckBox)(form, "cbCreaNuovaAziendaCRM").Checked = True
            Find(Of TextBox)(form, "txtNomeDBCRM").Text = crm
        End If
        ' Focus moves to OK before the click so that the fields' leave handlers run first; the
        ' messages collected by Run are returned.
        MoveTo(Find(Of Button)(form, "btnOk"))
        Return Run(AddressOf Find(Of Button)(form, "btnOk").PerformClick)
    End Function

    <Fact>
    Public Sub OkCreatesTheCogeCompany()
        ' The database name is the uppercased code followed by the suffix, "abc" plus "ARCHI"
        ' giving ABCARCHI; it is dropped first so the test can run again.
        DropIfExists("ABCARCHI")
        Dim form As frmSetupServer = ShownInstaller()
        Assert.Equal({Done}, PressOk(form, code:="abc", suffix:="ARCHI"))
        Assert.Equal(DialogResult.OK, form.DialogResult)
        Assert.Contains("ABCARCHI", Databases())
        ' Seven accounts and three causals are the rows the new COGE database is expected to hold.
        Assert.Equal("7", Scalar("ABCARCHI", "SELECT COUNT(*) FROM [PianoDeiConti]"))
        Assert.Equal("3", Scalar("ABCARCHI", "SELECT COUNT(*) FROM [CausaliContabili]"))
        Dim message As String = ""
        Assert.True(DBHelper.TestSQLConnection(Server, "ABCARCHI", DBHelper.autenticationTypes.sqlServer, "fennonor", "<SQL_LOGIN_PASSWORD>", message), message)
        form.Close()
    End Sub

    <Fact>
    Public Sub OkCreatesTheCrmCompany()
        DropIfExists("CRMPROVA")
        ' The login mapped to the database is the one that Impostazioni.xml names (a new one: an
        ' existing login keeps its password).
        Dim login As String = "crm" & Guid.NewGuid().ToString("N")
        ' The login is saved before the window is shown, and the Finally puts back fennonor even
        ' if the assert fails.
        Dim settings As New ClassAppSettings(ClassAppSettings.TipoFileSetting.AppSettingFile, "Impostazioni")
        settings.SaveSetting("LoginSql", login)
        Dim form As frmSetupServer = ShownInstaller()
        Try
            Assert.Equal({Done}, PressOk(form, crm:="CRMPROVA"))
        Finally
            settings.SaveSetting("LoginSql", "fennonor")
        End Try
        Assert.Equal(DialogResult.OK, form.DialogResult)
        Assert.Equal("4", Scalar("CRMPROVA", "SELECT COUNT(*) FROM [TipiAttivita]"))
        Dim message As String = ""
        ' The connection uses the new login, which shows that it was created and mapped to
        ' CRMPROVA.
        Assert.True(DBHelper.TestSQLConnection(Server, "CRMPROVA", DBHelper.autenticationTypes.sqlServer, login, "<SQL_LOGIN_PASSWORD>", message), message)
        form.Close()
    End Sub

    <Fact>
    Public Sub OkCreatesBothCompaniesAtOnce()
        DropIfExists("XYZSEDE", "CRMSEDE")
        Dim form As frmSetupServer = ShownInstaller()
        ' Both operations run from one press, giving one Done message for each company.
        Assert.Equal({Done, Done}, PressOk(form, code:="XYZ", suffix:="SEDE", crm:="CRMSEDE"))
        Assert.Equal("7", Scalar("XYZSEDE", "SELECT COUNT(*) FROM [PianoDeiConti]"))
        Assert.Equal("4", Scalar("CRMSEDE", "SELECT COUNT(*) FROM [TipiAttivita]"))
        form.Close()
    End Sub

    <Fact>
    Public Sub OkRefusesADatabaseThatExists()
        DropIfExists("ESISTENTE")
        ' The database is made beforehand without the window, so the name is already taken when OK
        ' runs.
        Call New DBMakeHelper With {.DataBaseName = "ESISTENTE"}.CreateDatabase(Master(), Path.GetTempPath())
        Dim form As frmSetupServer = ShownInstaller()
        Assert.Equal({"Impossibile creare il database 'ESISTENTE' perchè è già esistente."}, PressOk(form, crm:="ESISTENTE"))
        ' No tables come back, so the refused operation left the existing database untouched.
        Assert.Null(Scalar("ESISTENTE", "SELECT * from sys.Tables"))
        form.Close()
    End Sub

    <Fact>
    Public Sub OkRefusesToReinstallAnExistingInstanceAndGoesOn()
        DropIfExists("CRMISTANZA")
        Dim form As frmSetupServer = ShownInstaller()
        Find(Of CheckBox)(form, "cbInstallaSql").Checked = True
        ' The instance message comes first, and the CRM company is still created afterwards.
        Assert.Equal({"L'istanza del gestore di database SQLEXPRESS è già esistente, impossibile reinstallarla.", Done}, PressOk(form, crm:="CRMISTANZA"))
        Assert.Contains("CRMISTANZA", Databases())
        form.Close()
    End Sub

    <Fact>
    Public Sub OkStartsTheConfiguratorAndWaitsUntilItCloses()
        Dim form As frmSetupServer = ShownInstaller()
        Find(Of CheckBox)(form, "cbConfigAuto").Checked = True
        Dim windowSeen As Boolean = False
        ' PressOk does not return until the configurator exits, so this thread looks for its
        ' window every 200 ms for up to 60 seconds and then kills the process; pkill runs even if
        ' the window never appeared, and windowSeen then fails the test.
        Dim closer As New Thread(Sub()
                                     Dim limit As Date = Date.Now.AddSeconds(60)
                                     While Not windowSeen AndAlso Date.Now < limit
                                         Dim xwininfo As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                                         windowSeen = Process.Start(xwininfo).StandardOutput.ReadToEnd().Contains("""Database Configurator""")
                                         Thread.Sleep(200)
                                     End While
                                     Process.Start("pkill", "-f DatabaseConfigurator.exe").WaitForExit()
                                 End Sub)
        closer.Start()
        ' Only the configurator was chosen, so no message is expected.
        Assert.Empty(PressOk(form))
        closer.Join()
        Assert.True(windowSeen)
        Assert.Equal(DialogResult.OK, form.DialogResult)
        form.Close()
    End Sub

    ''' <summary>
    ''' Lists every database name on the server through the master connection, for the checks that a
    ''' company database exists.
    ''' </summary>
    Private Function Databases() As List(Of String)
        Dim names As New List(Of String)
        Using con As New Data.SqlClient.SqlConnection(Master())
            con.Open()
            Using reader As Data.SqlClient.SqlDataReader = New Data.SqlClient.SqlCommand("SELECT name FROM master.sys.databases", con).ExecuteReader()
                While reader.Read()
                    names.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Return names
    End Function

End Class
