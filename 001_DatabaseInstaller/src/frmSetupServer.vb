''' <summary>
''' Drives a setup dialog that can install a local SQL Server Express instance, run an external
''' database configurator, and create new company databases (a COGE-type one named from two text
''' boxes and a CRM one). btnOk_Click is the single path through these steps, in a fixed order:
''' validate the inputs, optionally download and run the SQL Express installer, stop unless the
''' server step ended as Completed or NotRequired, then run the configurator, then create the
''' databases. Downloads go through DownloadAsyncrono into the Temp folder under the startup path,
''' where chkSetupExists can let an existing file be reused. The outcome of the server step is kept
''' in InstallationResult, and DialogResult is set to OK only after every chosen step has run.
''' </summary>
Public Class frmSetupServer

    ''' <summary>
    ''' Outcome of the SQL Express step; btnOk_Click assigns NotRequired, Completed,
    ''' NotCompletedRequireReboot and NotCompleted, and only Completed or NotRequired lets the later
    ''' steps run.
    ''' </summary>
    Public Enum SetupResult
        NotCompleted = 0
        NotRequired = 1
        Completed = 2
        CompletedRequireReboot = 3
        NotCompletedRequireReboot = 4
        NotRequiredRequirdOnlyDBDemo = 5
    End Enum
    ''' <summary>
    ''' Stays NotCompleted until btnOk_Click passes input validation, which first resets it to
    ''' NotRequired.
    ''' </summary>
    Public Property InstallationResult As SetupResult = SetupResult.NotCompleted
    ''' <summary>
    ''' Used only for the existence check before installing; the installer command lines and the
    ''' ".\SQLEXPRESS" server name passed to the database methods spell the same name separately.
    ''' </summary>
    Public Const SQLEXPRESS_STANDARD_INSTANCENAME = "SQLEXPRESS"

    ''' <summary>
    ''' Downloads a remote file into the Temp folder under the startup path, keeping the remote file
    ''' name, and returns the downloader's state. With showModal True, ShowDialog blocks until the
    ''' downloader window closes, so the returned state is the final one; with Show the state is
    ''' read right away. Each call in this class passes showModal and autoCloseAfterDownload as
    ''' True.
    ''' </summary>
    Private Function DownloadAsyncrono(ByVal nomeFileRemoto As String, _
                                           ByVal sovrascrivi As Boolean, _
                                           ByVal autoStart As Boolean, _
                                           ByVal autoRun As Boolean, _
                                           ByVal closeApplicationBeforeStart As Boolean, _
                              Optional ByVal titoloDownload As String = "", _
                              Optional ByVal autoRunParameters As String = "", _
                              Optional ByVal autoCloseAfterDownload As Boolean = False, _
                              Optional ByVal showModal As Boolean = False) As AsyncDownloader.downloadStates
      
        Dim objDownloader As AsyncDownloader
        Dim nomeFileLocale As String
        CursoreClessidra()
        ' Callers build this same path on their own to test for an existing file, so the two must
        ' stay in step or the reuse check will look at the wrong file.
        nomeFileLocale = PathCombine(Application.StartupPath, "Temp\" & System.IO.Path.GetFileName(nomeFileRemoto))

        ' The downloader receives this form as an argument along with the flags; the download is
        ' not started here, only the window is shown below.
        objDownloader = New AsyncDownloader(nomeFileRemoto, nomeFileLocale, sovrascrivi, _
                                            autoStart, autoRun, closeApplicationBeforeStart, _
                                            Me, titoloDownload, autoRunParameters, autoCloseAfterDownload)
        CursoreDefault()
        If showModal Then
            objDownloader.ShowDialog()
        Else
            objDownloader.Show()
        End If
        Return objDownloader.downloadState
    End Function

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' At least one of the four operations must be checked; otherwise nothing runs and the
        ' dialog stays open.
        If cbInstallaSql.Checked = False And cbConfigAuto.Checked = False And _
            cbCreaNuovaAziendaCOGE.Checked = False And cbCreaNuovaAziendaCRM.Checked = False Then
            Beep()
            MsgBox("Scegliere almeno un'operazione da eseguire.", MsgBoxStyle.Information, Me.Text)
            Return
        End If

        ' Only a lower bound is checked: "AB" is rejected, "ABC" passes; the value is upper-cased
        ' when the text box is validated.
        If cbCreaNuovaAziendaCOGE.Checked AndAlso Len(txtNomeDBP1.Text) < 3 Then
            Beep()
            MsgBox("Attenzione il codice dell'azienda deve essere di 3 caratteri, impossibile continuare.", MsgBoxStyle.Information, Me.Text)
            txtNomeDBP1.Focus()
            Return
        End If
        If cbCreaNuovaAziendaCRM.Checked AndAlso Len(txtNomeDBCRM.Text) = 0 Then
            Beep()
            MsgBox("Attenzione non è stato impostato il nome per il database per il CRM, impossibile continuare.", MsgBoxStyle.Information, Me.Text)
            txtNomeDBCRM.Focus()
            Return
        End If

        ' Reset before the server step so that, when SQL install is unchecked or the instance
        ' already exists, the check below still lets the later steps run.
        InstallationResult = SetupResult.NotRequired

        If cbInstallaSql.Checked Then
            ' An existing SQLEXPRESS instance is not treated as an error: the message is shown,
            ' the result stays NotRequired, and the configurator and database steps still run.
            If ExistSqlServerInstance(SQLEXPRESS_STANDARD_INSTANCENAME) Then
                Beep()
                MsgBox("L'istanza del gestore di database SQLEXPRESS è già esistente, impossibile reinstallarla.", MsgBoxStyle.Information, Me.Text)
            Else
                lblStato.Text = "Attendere: download di SQLEXPRESS in corso ..."
                ' Forces a repaint because the UI thread is about to be blocked by the download
                ' and the installer waits.
                lblStato.Parent.Update()
                Dim myProcess As System.Diagnostics.Process = Nothing
                Dim objResultDownload As AsyncDownloader.downloadStates = AsyncDownloader.downloadStates.nonDefinito
                Dim urlFileRemotoZip As String = ""
                ' The WMI OSArchitecture text is upper-cased and compared against both "64 BIT"
                ' and "64-BIT"; any other value, including an empty one, selects the 32-bit
                ' installer.
                Dim osArchitecture As String = getWMIInfo("OSArchitecture", "Win32_OperatingSystem").ToUpper()
                If osArchitecture = "64 BIT" OrElse osArchitecture = "64-BIT" Then
                    urlFileRemotoZip = "http://www.downloads.example/download/SQLEXPR_x64_ITA.exe"
                Else
                    urlFileRemotoZip = "http://www.downloads.example/download/SQLExpr32_x86_ita.exe"
                End If

                Dim percorsoFileLocaleSetup As String = PathCombine(Application.StartupPath, "Temp\" & System.IO.Path.GetFileName(urlFileRemotoZip))

                ' When chkSetupExists is checked and the file is already in Temp, the download is
                ' skipped and treated as completed; in every other case the installer is
                ' downloaded again, overwriting the existing file.
                If chkSetupExists.Checked Then
                    If IO.File.Exists(percorsoFileLocaleSetup) Then
                        objResultDownload = AsyncDownloader.downloadStates.downloadCompletato
                    Else
                        objResultDownload = DownloadAsyncrono(urlFileRemotoZip, True, True, False, False, , , True, True)
                    End If
                Else
                    objResultDownload = DownloadAsyncrono(urlFileRemotoZip, True, True, False, False, , , True, True)
                End If

                If objResultDownload = AsyncDownloader.downloadStates.downloadCompletato Then
                    CursoreClessidra()

                    Dim osVersion As String = GetOSVersion()
                    ' On WinXP or Win2003 the downloaded executable is run directly with the
                    ' installer arguments; on any other OS it is first extracted to
                    ' Temp\SqlExpressSetup and the extracted Setup.exe is run instead.
                    If osVersion = "WinXP" OrElse osVersion = "Win2003" Then
                        lblStato.Text = "Attendere: installazione di SQLEXPRESS in corso ..."
                        lblStato.Parent.Update()
                        If osArchitecture = "64 BIT" OrElse osArchitecture = "64-BIT" Then
                            myProcess = System.Diagnostics.Process.Start(percorsoFileLocaleSetup, "/qs /hideconsole /action=Install /features=SQL " _
                       & "/instancename=SQLEXPRESS /enableranu=1 /sqlsvcaccount=" & Chr(34) & "NT Authority\Network Service" & Chr(34) _
                       & " /AddCurrentUserAsSqlAdmin /skiprules=RebootRequiredCheck")
                        Else
                            myProcess = System.Diagnostics.Process.Start(percorsoFileLocaleSetup, "/qs /hideconsole /action=Install /features=SQL " _
                       & "/instancename=SQLEXPRESS /enableranu=1 /sqlsvcaccount=" & Chr(34) & "NT Authority\Network Service" & Chr(34) _
                       & " /AddCurrentUserAsSqlAdmin /skiprules=RebootRequiredCheck")
                        End If
                    Else
                        ' Built from the executing assembly's folder, while the extraction target
                        ' below is the relative "Temp\SqlExpressSetup".
                        Dim cartellaDecompressione As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\Temp\SqlExpressSetup"
                        Dim setupOrigin As String = cartellaDecompressione & "\Setup.exe"
                        ' Removes a Setup.exe left by an earlier extraction, so the one started
                        ' below is the file this extraction writes.
                        If System.IO.File.Exists(setupOrigin) Then IO.File.Delete(setupOrigin)
                        lblStato.Text = "Attendere: decompressione di SQLEXPRESS in corso ..."
                        lblStato.Parent.Update()
                        myProcess = System.Diagnostics.Process.Start(percorsoFileLocaleSetup, "/X:Temp\SqlExpressSetup /Q")
                        ' Blocks the UI thread until extraction ends, checking once per second;
                        ' the extractor must finish before its Setup.exe can be started.
                        Do While Not myProcess.WaitForExit(1000)
                            myProcess.Refresh()
                        Loop
                        myProcess.Dispose()
                        lblStato.Text = "Attendere: installazione di SQLEXPRESS in corso ..."
                        lblStato.Parent.Update()
                        If osArchitecture = "64 BIT" OrElse osArchitecture = "64-BIT" Then
                            myProcess = System.Diagnostics.Process.Start(setupOrigin, "/qs /hideconsole /action=Install /features=SQL " _
                        & "/instancename=SQLEXPRESS /enableranu=1 /sqlsvcaccount=" _
                        & Chr(34) & "NT Authority\Network Service" & Chr(34) _
                        & " /AddCurrentUserAsSqlAdmin /skiprules=RebootRequiredCheck")
                        Else
                            myProcess = System.Diagnostics.Process.Start(setupOrigin, "/qs /hideconsole /action=Install /features=SQL " _
                       & "/instancename=SQLEXPRESS /enableranu=1 /sqlsvcaccount=" _
                       & Chr(34) & "NT Authority\Network Service" & Chr(34) _
                       & " /AddCurrentUserAsSqlAdmin /skiprules=RebootRequiredCheck")
                        End If
                    End If

                    ' Both branches leave the running installer in myProcess; this loop waits for
                    ' it to exit so that ExitCode can be read.
                    Do While Not myProcess.WaitForExit(1000)
                        myProcess.Refresh()
                    Loop
                    Console.WriteLine("Process exited with {0}!", myProcess.ExitCode)
                    CursoreDefault()

                    lblStato.Text = ""
                    lblStato.Parent.Update()

                    ' Checked before the Select so that any exit code whose hex text ends in BC2
                    ' leads to the reboot message. For example, Hex(&HBC2) is "BC2", which matches
                    ' here.
                    If Strings.Right(Hex(myProcess.ExitCode), 3) = "BC2" Then
                        Beep()
                        MsgBox("Per proseguire con l'installazione è necessario riavviare il computer.", MsgBoxStyle.Information, Me.Text)
                        InstallationResult = SetupResult.NotCompletedRequireReboot
                    Else
                        ' Matched against the exact text returned by Hex, which has no prefix and
                        ' no leading zeros, so an exit code of 0 gives "0" and is reported as
                        ' success.
                        Select Case Hex(myProcess.ExitCode)
                            Case "0"
                                Beep()
                                MsgBox("Installazione di SqlExpress eseguita con successo.", MsgBoxStyle.Information, Me.Text)
                                InstallationResult = SetupResult.Completed
                            Case "0xBC2"
                                Beep()
                                MsgBox("Per concludere l'installazione è necessario riavviare il computer.", MsgBoxStyle.Information, Me.Text)
                                InstallationResult = SetupResult.NotCompletedRequireReboot
                            Case "0x8XXX0BC2"
                                Beep()
                                MsgBox("Per proseguire con l'installazione è necessario riavviare il computer.", MsgBoxStyle.Information, Me.Text)
                                InstallationResult = SetupResult.NotCompletedRequireReboot
                            Case "84C408"
                                Beep()
                                MsgBox("Attenzione è stata rilevata l'assenza del NET FRAMEWORK 3.5, provvedere ad installarlo.", MsgBoxStyle.Information, Me.Text)
                                InstallationResult = SetupResult.NotCompleted
                            Case "84C40010"
                                Beep()
                                MsgBox("Attenzione è stata rilevata l'assenza del WINDOWS INSTALLER 4.0, provvedere ad installarlo.", MsgBoxStyle.Information, Me.Text)
                                InstallationResult = SetupResult.NotCompleted
                            ' Any unlisted code is reported in hex and leaves the step
                            ' NotCompleted, which stops the later steps at the check below.
                            Case Else
                                Beep()
                                MsgBox("Installazione terminata con codice di errore: " & Hex(myProcess.ExitCode), MsgBoxStyle.Information, Me.Text)
                                InstallationResult = SetupResult.NotCompleted
                        End Select
                    End If
                    myProcess.Dispose()
                Else
                    ' After a failed or interrupted download, the reuse option is unchecked and
                    ' disabled, so every later attempt in this dialog downloads again; the method
                    ' returns with InstallationResult still NotRequired and the dialog left open.
                    chkSetupExists.Checked = False
                    chkSetupExists.Enabled = False
                    Beep()
                    MsgBox("Download interrotto.", MsgBoxStyle.Information, Me.Text)
                    Return
                End If
            End If
        End If

        ' Reboot-required and failed installs stop here, before the configurator or any database
        ' is created; the dialog stays open.
        If InstallationResult <> SetupResult.Completed And InstallationResult <> SetupResult.NotRequired Then
            Beep()
            MsgBox("Attenzione prima di proseguire con le operazioni successive occorre completare l'installazione del server di database", MsgBoxStyle.Information, Me.Text)
            Return
        End If

        If cbConfigAuto.Checked Then
            Dim myProcessDBConfigurator As System.Diagnostics.Process = Nothing
            ' Started by a relative file name and waited on until it exits, so the database steps
            ' below run only after the configurator has closed.
            myProcessDBConfigurator = System.Diagnostics.Process.Start("DatabaseConfigurator.exe")

            Do While Not myProcessDBConfigurator.WaitForExit(1000)
                myProcessDBConfigurator.Refresh()
            Loop
            myProcessDBConfigurator.Dispose()
        End If

        If cbCreaNuovaAziendaCOGE.Checked Then
            ' The database name is the prefix joined to the suffix with no separator, so "ABC" and
            ' "X" give "ABCX". It is created on the local SQLEXPRESS instance.
            MakeDBNuovaAziendaCOGE(".\SQLEXPRESS", txtNomeDBP1.Text & txtNomeDBP2.Text)
        End If
        ' Runs after the COGE database is created, if that was chosen; a failure in either method
        ' is only shown in a message box and does not stop this sequence.
        If cbCreaNuovaAziendaCRM.Checked Then
            MakeDBNuovaAziendaCRM(".\SQLEXPRESS", txtNomeDBCRM.Text)
        End If

        ' Reached even when a database method caught an error, so OK means that every chosen step
        ' was attempted, not that every one succeeded.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChiudi.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Same sequence as MakeDBNuovaAziendaCOGE but with the fixed name DIMARCHI; it sets no
    ''' DataBaseName on the helper before calling CreateDatabase.
    ''' </summary>
    Private Sub MakeDBDemo(ByVal serverName As String)
        Try
            Dim pathBackupDB As String
            ' This folder is passed to CreateDatabase and is created first if it does not exist.
            pathBackupDB = "C:\DBCOGE"
            If Not IO.Directory.Exists(pathBackupDB) Then
                IO.Directory.CreateDirectory(pathBackupDB)
            End If

            ' Connects to master with Windows authentication, so the existence check works before
            ' the target database exists.
            Dim ConnectionString As String = DBHelper.GetConnectionString(serverName, "master", DBHelper.autenticationTypes.windows, "", "")
            If DBHelper.ExistsDatabase(ConnectionString, "DIMARCHI") = False Then
                ' The progress form is shown modelessly and updated by hand while the UI thread
                ' does the work; Using disposes it even if a step throws.
                Using frmShow As New frmShowMakeDB
                frmShow.Show()

                frmShow.lblMessaggio.Text = "Creazione database azienda 'DIMARCHI' in corso ...."
                frmShow.lblMessaggio.Parent.Update()
                Dim objDBMake As New DBMakeHelper

                objDBMake.CreateDatabase(ConnectionString, pathBackupDB)
                frmShow.lblMessaggio.Parent.Update()

                DBHelper.SetInitCatalogInConnectionString(ConnectionString, "DIMARCHI")
                frmShow.lblMessaggio.Parent.Update()

                frmShow.lblMessaggio.Text = "Caricamento dati nell'azienda 'DIMARCHI' in corso ...."
                frmShow.lblMessaggio.Parent.Update()
                objDBMake.MakeDatabaseObjectsAndPutDataCOGE(ConnectionString)
                objDBMake = Nothing
                frmShow.Close()
                End Using
            Else
                Beep()
                MsgBox("Impossibile creare il database 'DIMARCHI' perchè è già esistente.", MsgBoxStyle.Information, "Metodo MakeDBDemo")
            End If

        Catch ex As Exception
            Beep()
            MsgBox(ex.Message, MsgBoxStyle.Information, "Metodo MakeDBDemo")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new COGE database named nomeDatabase on serverName if no database with that name
    ''' exists yet, then builds its objects and data. Any exception is caught and shown with the
    ''' method name as the title, so the caller always continues.
    ''' </summary>
    Private Sub MakeDBNuovaAziendaCOGE(ByVal serverName As String, ByVal nomeDatabase As String)
        Try
            Dim pathBackupDB As String
            pathBackupDB = "C:\DBCOGE"
            If Not IO.Directory.Exists(pathBackupDB) Then
                IO.Directory.CreateDirectory(pathBackupDB)
            End If

            ' The existence check runs against master; an existing database is never overwritten,
            ' and only a message is shown.
            Dim ConnectionString As String = DBHelper.GetConnectionString(serverName, "master", DBHelper.autenticationTypes.windows, "", "")
            If DBHelper.ExistsDatabase(ConnectionString, nomeDatabase) = False Then
                Using frmShow As New frmShowMakeDB
                frmShow.Show()

                frmShow.lblMessaggio.Text = "Creazione database azienda '" & nomeDatabase & "' in corso ...."
                frmShow.lblMessaggio.Parent.Update()
                Dim objDBMake As New DBMakeHelper
                ' Set before CreateDatabase so the helper works on this name.
                objDBMake.DataBaseName = nomeDatabase

                objDBMake.CreateDatabase(ConnectionString, pathBackupDB)
                frmShow.lblMessaggio.Parent.Update()

                ' Called with the new database name on the master connection string before the
                ' objects-and-data step receives that same string.
                DBHelper.SetInitCatalogInConnectionString(ConnectionString, nomeDatabase)
                frmShow.lblMessaggio.Parent.Update()

                frmShow.lblMessaggio.Parent.Update()
                objDBMake.MakeDatabaseObjectsAndPutDataCOGE(ConnectionString)
                objDBMake = Nothing
                frmShow.Close()
                End Using
            Else
                Beep()
                MsgBox("Impossibile creare il database '" & nomeDatabase & "' perchè è già esistente.", MsgBoxStyle.Information, "Metodo MakeDBNuovaAziendaCOGE")
            End If

        Catch ex As Exception
            Beep()
            MsgBox(ex.Message, MsgBoxStyle.Information, "Metodo MakeDBNuovaAziendaCOGE")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MakeDBNuovaAziendaCOGE for the CRM database, including the C:\DBCOGE folder,
    ''' differing only in the final call, which loads the CRM objects and data.
    ''' </summary>
    Private Sub MakeDBNuovaAziendaCRM(ByVal serverName As String, ByVal nomeDatabase As String)
        Try
            Dim pathBackupDB As String
            pathBackupDB = "C:\DBCOGE"
            If Not IO.Directory.Exists(pathBackupDB) Then
                IO.Directory.CreateDirectory(pathBackupDB)
            End If

            Dim ConnectionString As String = DBHelper.GetConnectionString(serverName, "master", DBHelper.autenticationTypes.windows, "", "")
            If DBHelper.ExistsDatabase(ConnectionString, nomeDatabase) = False Then
                Using frmShow As New frmShowMakeDB
                frmShow.Show()
                frmShow.lblMessaggio.Text = "Creazione database azienda '" & nomeDatabase & "' in corso ...."
                frmShow.lblMessaggio.Parent.Update()
                Dim objDBMake As New DBMakeHelper
                objDBMake.DataBaseName = nomeDatabase

                objDBMake.CreateDatabase(ConnectionString, pathBackupDB)
                frmShow.lblMessaggio.Parent.Update()

                DBHelper.SetInitCatalogInConnectionString(ConnectionString, nomeDatabase)
                frmShow.lblMessaggio.Parent.Update()

                frmShow.lblMessaggio.Parent.Update()
                ' The CRM counterpart of MakeDatabaseObjectsAndPutDataCOGE, given the connection
                ' string passed to SetInitCatalogInConnectionString just above.
                objDBMake.MakeDatabaseObjectsAndPutDataCRM(ConnectionString)
                objDBMake = Nothing
                frmShow.Close()
                End Using
            Else
                Beep()
                MsgBox("Impossibile creare il database '" & nomeDatabase & "' perchè è già esistente.", MsgBoxStyle.Information, "Metodo MakeDBNuovaAziendaCRM")
            End If

        Catch ex As Exception
            Beep()
            MsgBox(ex.Message, MsgBoxStyle.Information, "Metodo MakeDBNuovaAziendaCRM")
        End Try
    End Sub

    ''' <summary>
    ''' The suffix box stays locked until this button is pressed, so its default text is used unless
    ''' the user asks to change it.
    ''' </summary>
    Private Sub btnModificaSuffisso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificaSuffisso.Click
        txtNomeDBP2.Enabled = True
        txtNomeDBP2.Focus()
    End Sub

    Private Sub txtNomeDBP1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNomeDBP1.Validated
        ' Upper-cases the prefix once the box loses focus after validation; the three-character
        ' check in btnOk_Click runs on this text.
        txtNomeDBP1.Text = txtNomeDBP1.Text.ToUpper
    End Sub

    ''' <summary>
    ''' Checking the COGE option enables only the prefix and the suffix button; unchecking it also
    ''' locks the suffix box again, so the suffix must be unlocked anew next time.
    ''' </summary>
    Private Sub cbCreaNuovaAzienda_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCreaNuovaAziendaCOGE.CheckedChanged
        If cbCreaNuovaAziendaCOGE.Checked Then
            txtNomeDBP1.Enabled = True
            btnModificaSuffisso.Enabled = True
        Else
            txtNomeDBP1.Enabled = False
            txtNomeDBP2.Enabled = False
            btnModificaSuffisso.Enabled = False
        End If
    End Sub

    Private Sub llDocServer_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llDocServer.LinkClicked
        Dim percorso As String = "Istruzioni configurazione server per rete.pdf"
        ' The PDF is opened by a relative name through the shell only if
        ' CheckPresenzaReaderFilePDF returns True; otherwise nothing happens.
        If Not Win32API.CheckPresenzaReaderFilePDF(percorso) Then Return
        System.Diagnostics.Process.Start(percorso)
    End Sub

    Private Sub llDocClients_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llDocClients.LinkClicked
        Dim percorso As String = "Istruzioni configurazione clients.pdf"
        If Not Win32API.CheckPresenzaReaderFilePDF(percorso) Then Return
        System.Diagnostics.Process.Start(percorso)
    End Sub

    Private Sub llScaricaToad_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llScaricaToad.LinkClicked
        ScaricaToad()
    End Sub

    ''' <summary>
    ''' Follows the same download-or-reuse rule as the SQL Express step, then runs the downloaded
    ''' installer with no arguments and blocks until it exits. If the download does not complete,
    ''' nothing is installed.
    ''' </summary>
    Private Sub ScaricaToad()
        Dim myProcess As System.Diagnostics.Process = Nothing
        lblStato.Text = "Attendere: download di TOAD in corso ..."
        lblStato.Parent.Update()
        Dim objResultDownload As AsyncDownloader.downloadStates = AsyncDownloader.downloadStates.nonDefinito

        Dim urlFileRemotoZip As String = "http://www.downloads.example/cogenet/toadfree6.exe"
        Dim percorsoFileLocaleSetup As String = PathCombine(Application.StartupPath, "Temp\" & System.IO.Path.GetFileName(urlFileRemotoZip))

        If chkSetupExists.Checked Then
            If IO.File.Exists(percorsoFileLocaleSetup) Then
                objResultDownload = AsyncDownloader.downloadStates.downloadCompletato
            Else
                objResultDownload = DownloadAsyncrono(urlFileRemotoZip, True, True, False, False, , , True, True)
            End If
        Else
            objResultDownload = DownloadAsyncrono(urlFileRemotoZip, True, True, False, False, , , True, True)
        End If

        If objResultDownload = AsyncDownloader.downloadStates.downloadCompletato Then
            CursoreClessidra()

            lblStato.Text = "Attendere: installazione di TOAD in corso ..."
            lblStato.Parent.Update()

            ' Started without arguments, so the installer runs with its own interface, and the UI
            ' thread waits for it in the loop below.
            myProcess = System.Diagnostics.Process.Start(percorsoFileLocaleSetup)
            Do While Not myProcess.WaitForExit(1000)
                myProcess.Refresh()
            Loop

            CursoreDefault()
            lblStato.Text = ""
            lblStato.Parent.Update()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as ScaricaToad for a different installer: reuse the file in Temp when allowed,
    ''' otherwise download it, then run it and wait until it exits.
    ''' </summary>
    Private Sub ScaricaExpressProfiler()
        Dim myProcess As System.Diagnostics.Process = Nothing
        lblStato.Text = "Attendere: download di EXPRESS PROFILER in corso ..."
        lblStato.Parent.Update()
        Dim ObjResultDownload As AsyncDownloader.downloadStates = AsyncDownloader.downloadStates.nonDefinito

        Dim urlFileRemotoZip As String = "http://www.downloads.example/cogenet/setupexpressprofiler.exe"
        Dim percorsoFileLocaleSetup As String = PathCombine(Application.StartupPath, "Temp\" & System.IO.Path.GetFileName(urlFileRemotoZip))
        ' Shares chkSetupExists with the other download paths, so a failed SQL Express download
        ' that disabled the box also forces this file to be downloaded again.
        If chkSetupExists.Checked Then
            If IO.File.Exists(percorsoFileLocaleSetup) Then
                ObjResultDownload = AsyncDownloader.downloadStates.downloadCompletato
            Else
                ObjResultDownload = DownloadAsyncrono(urlFileRemotoZip, True, True, False, False, , , True, True)
            End If
        Else
            ObjResultDownload = DownloadAsyncrono(urlFileRemotoZip, True, True, False, False, , , True, True)
        End If

        If ObjResultDownload = AsyncDownloader.downloadStates.downloadCompletato Then
            CursoreClessidra()

            lblStato.Text = "Attendere: installazione di EXPRESS PROFILER in corso ..."
            lblStato.Parent.Update()

            myProcess = System.Diagnostics.Process.Start(percorsoFileLocaleSetup)
            Do While Not myProcess.WaitForExit(1000)
                myProcess.Refresh()
            Loop

            CursoreDefault()
            lblStato.Text = ""
            lblStato.Parent.Update()
        End If

    End Sub

    ''' <summary>
    ''' Enables the CRM name box only while the CRM option is checked; btnOk_Click rejects an empty
    ''' name when the option is on.
    ''' </summary>
    Private Sub cbCreaNuovaAziendaCRM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCreaNuovaAziendaCRM.CheckedChanged
        If cbCreaNuovaAziendaCRM.Checked Then
            txtNomeDBCRM.Enabled = True
        Else
            txtNomeDBCRM.Enabled = False
        End If
    End Sub

    Private Sub llScaricaExpressProfiler_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llScaricaExpressProfiler.LinkClicked
        ScaricaExpressProfiler()
    End Sub
End Class
