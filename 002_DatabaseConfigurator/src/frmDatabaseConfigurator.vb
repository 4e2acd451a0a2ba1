' Configures the local SQL Server Express installation for network use from a single form, with
' one handler per task. Firewall rules and service restarts run batch files found next to the
' executable, launched elevated. Login mode is switched to mixed through SMO, with a registry
' write as the fallback, and the handler always finishes by calling the restart handler directly
' so the change is applied. TCP/IP is enabled on port 1433 through the WMI-based SMO classes, the
' SQL Browser service is set to start automatically and then started, and two links open PDF
' instructions. Each handler catches its own exceptions and reports them in a message box.
Imports System.ServiceProcess
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo.Wmi
Imports System.Management

Public Class frmDatabaseConfigurator

    ''' <summary>
    ''' The "runas" verb only works with UseShellExecute set to True, so Windows asks for elevation
    ''' before running the batch file. If the user refuses the prompt, Process.Start throws and the
    ''' Catch shows the message.
    ''' </summary>
    Private Sub btnCreaRegoleFirewall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreaRegoleFirewall.Click
        Try
            Dim proc As New ProcessStartInfo
            'Impostiamo l'uso di Shell per avviare l'applicazione cosi come richiesto dall'utente 
            proc.UseShellExecute = True
            'Avviamente verrà visualzzato il prompt dei comandi
            proc.FileName = Application.StartupPath + "\" + "AggiungiRegoleFirewall.bat"
            proc.WorkingDirectory = ""
            proc.Verb = "runas"
            Process.Start(proc)

        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Information, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' Used only when the SMO attempt fails. It writes straight into the registry key of one
    ''' hard-coded instance name, so any other instance folder is left untouched. Writing under
    ''' HKEY_LOCAL_MACHINE needs administrator rights, and a failure is reported rather than
    ''' rethrown.
    ''' </summary>
    Private Sub CambiaLoginModeDaRegistry()
        Try
            Dim NomeIstanza As String = "MSSQL10.SQLEXPRESS"
            ' The value 2 is what the following message reports as mixed authentication. The
            ' server only reads it on start-up, which is why the caller restarts the service
            ' afterwards.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Microsoft SQL Server\" & NomeIstanza & "\MSSQLServer", "LoginMode", 2)
            Beep()
            MsgBox("Modalità di autenticazione mista impostata correttamente", MsgBoxStyle.Information, Me.Text)
        Catch ex As Exception
            Beep()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' SMO connects to the SQLEXPRESS named instance on this machine. Any exception, such as a
    ''' connection or permission error, falls through to the registry fallback.
    ''' </summary>
    Private Sub btnCambiaModalitàAutenticazione_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCambiaModalitàAutenticazione.Click
        Try
            Dim mySrv As Server = New Server(My.Computer.Name & "\SQLEXPRESS")
            mySrv.Settings.LoginMode = ServerLoginMode.Mixed
            ' Alter sends the changed setting to the server. The message then reads LoginMode
            ' back, so it shows the mode the server now holds.
            mySrv.Alter()
            Beep()
            MsgBox("Modalità di autenticazione impostata, ora la modalità di autenticazione è : " & GetDesAutenticazione(mySrv.Settings.LoginMode), MsgBoxStyle.Information, Me.Text)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Information, Me.Text)
            MsgBox("In alternativa all'operazione precedente si procederà alla modifica della modalità di login agendo sul registry", MsgBoxStyle.Information, Me.Text)
            CambiaLoginModeDaRegistry()
        End Try
        ' This sits outside the Try, so the restart runs even when both the SMO attempt and the
        ' registry attempt have failed.
        MsgBox("SQL Server verrà riavviato automaticamente per attivare le modifiche.", MsgBoxStyle.Information, Me.Text)
        ' The click handler is called directly with a Nothing event argument, which is harmless
        ' because the handler ignores both parameters.
        cmdRestartService_Click(cmdRestartService, Nothing)
    End Sub
    ''' <summary>
    ''' The SMO login-mode enum is passed in as an Integer. Example: Mixed gives "Mixed Mode"; any
    ''' other value, such as Unknown, gives "Non definito".
    ''' </summary>
    Private Function GetDesAutenticazione(ByVal autenticazione As Integer) As String
        ' The Integer is compared against the enum members, so values outside Normal, Integrated
        ' and Mixed fall to Case Else.
        Select Case autenticazione
            Case ServerLoginMode.Normal
                Return "Normale"
            Case ServerLoginMode.Integrated
                Return "Integrated"
            Case ServerLoginMode.Mixed
                Return "Mixed Mode"
            Case Else
                Return "Non definito"
        End Select

    End Function
    ''' <summary>
    ''' Uses the same elevated shell launch as the firewall handler. It returns as soon as the batch
    ''' file starts and does not wait for the restart to finish.
    ''' </summary>
    Private Sub cmdRestartService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRestartService.Click
        Try
            Dim proc As New ProcessStartInfo
            'Impostiamo l'uso di Shell per avviare l'applicazione cosi come richiesto dall'utente 
            proc.UseShellExecute = True
            'Avviamente verrà visualzzato il prompt dei comandi
            proc.FileName = Application.StartupPath + "\" + "RiavviaSqlServer.bat"
            proc.WorkingDirectory = ""
            proc.Verb = "runas"
            Process.Start(proc)

        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Information, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' Every instance on the machine that has a "Tcp" protocol is changed, and one success message
    ''' appears per instance. An exception on any instance stops the loop, but instances already
    ''' altered keep their new settings.
    ''' </summary>
    Private Sub btnProtocolloTCP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProtocolloTCP.Click
        Try
            Dim server As New Microsoft.SqlServer.Management.Smo.Wmi.ManagedComputer(My.Computer.Name)
            server.ConnectionSettings.ProviderArchitecture = ProviderArchitecture.Use64bit

            Dim instance As ServerInstance
            For Each instance In server.ServerInstances

                Dim prot As ServerProtocol
                For Each prot In instance.ServerProtocols

                    If prot.Name = "Tcp" Then

                        '' Impostiamo la porta 1433 per tutti gli indirizzi IP attivi
                        prot.IPAddresses("IP1").IPAddressProperties("TcpPort").Value = "1433"
                        prot.IPAddresses("IPAll").IPAddressProperties("TcpPort").Value = "1433"

                        '' Attiviamo il protocollo TCP/IP
                        prot.IsEnabled = True
                        ' Alter saves the port and the enabled flag together. This handler does
                        ' not restart the service itself.
                        prot.Alter()

                        MsgBox("Attivazione del protocollo TCP/IP eseguita con successo, impostata la porta 1433", MsgBoxStyle.Information, Me.Text)
                    End If

                Next

            Next
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Information, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' Shows each instance name found through the 64-bit WMI provider in a separate message box.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim server As New Microsoft.SqlServer.Management.Smo.Wmi.ManagedComputer(My.Computer.Name)
            server.ConnectionSettings.ProviderArchitecture = ProviderArchitecture.Use64bit

            Dim instance As ServerInstance
            For Each instance In server.ServerInstances
                MsgBox(instance.Name)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The two Try blocks are independent, so a failure while changing the start mode does not stop
    ''' the attempt to start the service.
    ''' </summary>
    Private Sub btnStartSqlBrowser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStartSqlBrowser.Click
        Try
            ' retrieve an instance of the service on the local machine

            Dim objService As ManagementObject = _
                 New ManagementObject("\\.\root\cimv2:Win32_Service.Name='SQLBrowser'")

            ' check to see if the service is configured to start automatically 
            If objService("StartMode").ToString = "Disabled" Or objService("StartMode").ToString = "Manual" Then

                ' create new input parameters and initialize them 
                ' to the input parameters of the change method 
                ' of the WMI service class 
                Dim objNewMode As ManagementBaseObject = objService.GetMethodParameters("ChangeStartMode")
                objNewMode("StartMode") = "Automatic"

                ' execute the method and obtain the return values. 
                Dim objOutParams As ManagementBaseObject = _
                    objService.InvokeMethod("ChangeStartMode", objNewMode, Nothing)

                ' check for success 
                Dim iRC As Integer
                ' ChangeStartMode reports success as 0. A non-zero code is thrown so it reaches
                ' the same Catch and is shown to the user.
                iRC = Convert.ToInt32(objOutParams("returnValue"))
                If iRC <> 0 Then
                    Throw New Exception("ChangeStartMode method error code " & iRC)
                Else
                    MsgBox("Modificata la modalità di avvio del servizio 'SQL BROWSER' in automatico", MsgBoxStyle.Information, Me.Text)
                End If
            Else
                MsgBox("'SQLBrowser' è già configurato per l'avvio automatico.", MsgBoxStyle.Information, Me.Text)
            End If
        Catch ex As Exception
            Beep()
            MsgBox(ex.Message, MsgBoxStyle.Information, Me.Text)
        End Try
        Try
            Dim srvcControllers As ServiceProcess.ServiceController() = Nothing
            Dim servizio As ServiceProcess.ServiceController = Nothing
            Dim counter As Integer = 0
            ' All services are scanned instead of opening SQLBrowser by name, so if the service is
            ' absent no message appears at all.
            srvcControllers = ServiceProcess.ServiceController.GetServices() 'Get a list of the services
            For Each servizio In srvcControllers
                If servizio.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                    If servizio.ServiceName = "SQLBrowser" Then
                        servizio.Start()
                        ' WaitForStatus has no timeout here, so the form stays blocked until the
                        ' service reports Running.
                        servizio.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running)
                        counter += 1
                    End If
                Else
                    If servizio.ServiceName = "SQLBrowser" Then
                        Beep()
                        MsgBox("Il servizio SQLBrowser è già attivo.", MsgBoxStyle.Information, Me.Text)
                    End If
                End If
            Next
            ' The counter is only incremented when this handler actually started the service, so
            ' no "started" message appears when it was already running.
            If counter > 0 Then
                MsgBox("Avviato il servizio SQL BROWSER", MsgBoxStyle.Information, Me.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' The relative file name is resolved against the current working directory. The helper decides
    ''' whether to go on, and Process.Start opens the PDF with its associated application.
    ''' </summary>
    Private Sub llDocServer_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llDocServer.LinkClicked
        Dim path As String = "Istruzioni configurazione server per rete.pdf"
        If Win32API.CheckPresenzaReaderFilePDF(path) = False Then Exit Sub
        Process.Start(path)
    End Sub
    ''' <summary>
    ''' Works like the server documentation link, but opens the client instructions file.
    ''' </summary>
    Private Sub llDocClients_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llDocClients.LinkClicked
        Dim path As String = "Istruzioni configurazione clients.pdf"
        If Win32API.CheckPresenzaReaderFilePDF(path) = False Then Exit Sub
        Process.Start(path)
    End Sub
End Class
