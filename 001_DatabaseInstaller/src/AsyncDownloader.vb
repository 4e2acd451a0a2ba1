Imports System.Net
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

'Consente la richiesta di scaricare un file e, se viene conosciuto calcola la percentuale della barra
'di avanzamento ad ogni iterazione del ciclo di download
Public Class AsyncDownloader
    ''' <summary>
    ''' Local target path; its setter may change the requested name, so read it back rather than
    ''' reusing the value passed in.
    ''' </summary>
    Private _nomeFileRemoto As String = ""
    Private _nomeFileLocale As String = ""
    Private _autoStart As Boolean = False
    Private _autorun As Boolean = False
    Private _autorunParameter As String = ""
    Private _autoCloseAfterDownload As Boolean = False
    Private _overrideLocalFile As Boolean = False
    Private _closeApplicationBeforeStart As Boolean = False
    Private _titoloDownload As String = ""
    ''' <summary>
    ''' Recreated on every start so that completion and progress handlers from an earlier run stay
    ''' with the disposed instance.
    ''' </summary>
    Private client As WebClient = Nothing
    Public Enum downloadStates

        nonDefinito
        downloadInProgresso
        downloadCompletato
        downloadBloccato
    End Enum

    ''' <summary>
    ''' Drives the completion handler and FormClosing; StopDownload sets downloadBloccato before
    ''' cancelling so that a cancelled run is reported as interrupted.
    ''' </summary>
    Private _downloadState As downloadStates = downloadStates.nonDefinito
    Public Property downloadState() As downloadStates
        Get
            Return _downloadState
        End Get
        Set(ByVal Value As downloadStates)
            _downloadState = Value
        End Set
    End Property

    Public Property TitoloDownload As String
        Get
            Return _titoloDownload
        End Get

        Set(ByVal Value As String)
            _titoloDownload = Value
        End Set
    End Property
    Public Property AutoRunParameter As String
        Get
            Return _autorunParameter
        End Get

        Set(ByVal Value As String)
            _autorunParameter = Value
        End Set
    End Property
    Public Property CloseApplicationBeforeStart As Boolean
        Get
            Return _closeApplicationBeforeStart
        End Get

        Set(ByVal Value As Boolean)
            _closeApplicationBeforeStart = Value
        End Set
    End Property

    Public Property AutoStart As Boolean
        Get
            Return _autoStart
        End Get

        Set(ByVal Value As Boolean)
            _autoStart = Value
        End Set
    End Property

    Public Property AutoRun As Boolean
        Get
            Return _autorun
        End Get

        Set(ByVal Value As Boolean)
            _autorun = Value
        End Set

    End Property


    Public Property AutoCloseAfterDownload As Boolean
        Get
            Return _autoCloseAfterDownload
        End Get

        Set(ByVal Value As Boolean)
            _autoCloseAfterDownload = Value
        End Set

    End Property

    Public Property OverrideLocalFile As Boolean
        Get
            Return _overrideLocalFile
        End Get

        Set(ByVal Value As Boolean)
            _overrideLocalFile = Value
        End Set

    End Property


    Public Property NomeFileRemoto As String
        Get
            Return _nomeFileRemoto
        End Get

        Set(ByVal Value As String)
            _nomeFileRemoto = Value
        End Set
    End Property

    Public Property NomeFileLocale As String
        Get
            Return _nomeFileLocale
        End Get

        Set(ByVal Value As String)
            ' The target directory is created first, so the download never fails on a missing
            ' folder.
            Dim directory As String = Path.GetDirectoryName(Value)
            IOHelper.PathHelper.ForceExistsPath(directory)
            ' This reads _overrideLocalFile, so OverrideLocalFile must be set before this
            ' property; the constructor keeps that order. With override on, the file at the path
            ' held before this assignment is deleted and the new name is kept as given.
            If _overrideLocalFile Then
                If File.Exists(_nomeFileLocale) Then
                    File.Delete(_nomeFileLocale)
                End If
                _nomeFileLocale = Value
            Else
                ' Without override, PathHelper picks the name to use when the requested file
                ' already exists, and that result becomes the stored path.
                _nomeFileLocale = IOHelper.PathHelper.GetFileNameVerifingIfExists(Value)
            End If
            ' Writes to a designer label, so this setter works only after InitializeComponent has
            ' run.
            lblNomeFile.Text = Path.GetFileName(_nomeFileLocale)

        End Set

    End Property

    ''' <summary>
    ''' Returns False after telling the user why, and the download is then not started. The in-use
    ''' check runs only when overwriting, because otherwise the local name was already resolved by
    ''' the NomeFileLocale setter.
    ''' </summary>
    Private Function CheckRules() As Boolean

        If Not IOHelper.PathHelper.WebFileExists(_nomeFileRemoto) Then

            Beep()
            MsgBox(String.Format("Impossibile localizzare il file remoto '{0}', verificare che la connessione internet è attiva e che il nome del file richiesto è corretto.", _nomeFileRemoto),
                   vbOKOnly + vbInformation, "Download interrotto")
            Return False

        End If

        If _overrideLocalFile Then
            If IOHelper.PathHelper.IsFileInUse(_nomeFileLocale) Then
                Beep()
                MsgBox(String.Format("Impossibile sovrascrivere il file {0} perchè è in uso.", _nomeFileLocale),
                  vbOKOnly + vbInformation, "Download interrotto")
                Return False

            End If

        End If

        Return True

    End Function
    Private Sub UpdateTitolo(percentualeDownload As Integer)
        ' Shows progress in the caption, for example "38% di setup.exe completato.".
        Me.Text = String.Format("{0}% di {1} completato.", percentualeDownload, Path.GetFileName(_nomeFileLocale))
    End Sub


    ''' <summary>
    ''' Aligns the form near the parent's top-right corner: parent Top 100, Left 100 and Width 800
    ''' with this form 300 wide gives Top 150 and Left 100 + 800 - 300 - 40 = 560. Any failure, such
    ''' as a null parent, is only shown to the user.
    ''' </summary>
    Private Sub PosizionaForm(ParentForm As Form)

        Try
            Me.Top = ParentForm.Top + 50

            Me.Left = ParentForm.Left + ParentForm.Width - Me.Width - 40
        Catch ex As Exception
            MsgBox(ex.Message, vbInformation, Me.Text)
        End Try

    End Sub
    Private Sub CloseAndStartProcess()
        Beep()
        MsgBox("Attenzione: per proseguire con l'operazione l'applicazione CogeNET sarà chiusa automaticamente.", vbInformation, TitoloDownload)
        ' Loops from the last index down, because closing a form removes it from OpenForms and a
        ' forward loop would skip entries.
        For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1

            Application.OpenForms(i).Close()
        Next

        Application.Exit()

        ' The local file is started after the forms are closed and Exit has been requested.
        System.Diagnostics.Process.Start(Me.NomeFileLocale)

    End Sub


    Private Sub btnEsegui_Click(sender As Object, e As EventArgs) Handles btnEsegui.Click


        If Me.CloseApplicationBeforeStart Then
            CloseAndStartProcess()

        Else

            System.Diagnostics.Process.Start(Me.NomeFileLocale)
        End If

    End Sub

    Private Sub btnApriCartella_Click(sender As Object, e As EventArgs) Handles btnApriCartella.Click
        System.Diagnostics.Process.Start("explorer.exe", Path.GetDirectoryName(Me.NomeFileLocale))
    End Sub

    Private Sub btnStartDownload_Click(sender As Object, e As EventArgs) Handles btnStartDownload.Click

        ' State changes to downloadInProgresso only after the checks pass, so a refused start
        ' leaves the previous state.
        If Not CheckRules() Then
            Return
        End If
        Me.downloadState = downloadStates.downloadInProgresso

        If client IsNot Nothing Then client.Dispose()
        client = New WebClient
        client.Headers.Add(HttpRequestHeader.UserAgent, "Mozilla/5.0 (Windows NT 10.0; Win64; x64; rv:90.0) Gecko/20100101 Firefox/90.0")

        AddHandler client.DownloadProgressChanged, AddressOf client_ProgressChanged
        AddHandler client.DownloadFileCompleted, AddressOf client_DownloadCompleted
        ' Runs in the background; progress and the final outcome arrive only through the two
        ' handlers added above.
        client.DownloadFileAsync(New Uri(Me.NomeFileRemoto), Me.NomeFileLocale)

        ' The start button stays disabled until client_DownloadCompleted enables it again,
        ' whatever the outcome.
        Me.btnStartDownload.Text = "Download in esecuzione"
        Me.btnStartDownload.Enabled = False
        Me.btnEsegui.Visible = False
        Me.btnApriCartella.Visible = False

    End Sub
    Private Shared Function modernWebClient() As WebClient
        Dim webClient As New WebClient()
        webClient.Headers.Add(HttpRequestHeader.UserAgent,
        "Mozilla/5.0 (Windows NT 10.0; Win64; x64; rv:90.0) Gecko/20100101 Firefox/90.0")
        Return webClient
    End Function
    Private Sub client_ProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
        ' Leaves downloadBloccato alone, so a late progress event cannot undo a stop request.
        If Me.downloadState <> downloadStates.downloadBloccato Then Me.downloadState = downloadStates.downloadInProgresso


        Dim bytesIn As Double = e.BytesReceived
        Dim totalBytes As Double = e.TotalBytesToReceive
        ' A non-positive total means the server sent no size, so no percentage can be computed and
        ' the bar is left unchanged.
        If totalBytes <= 0 Then Return
        Dim percentage As Double = bytesIn / totalBytes * 100
        Dim percentualeA As Integer = CInt(Math.Truncate(percentage))

        ' Only even percentages refresh the bar and caption: 3,800 of 10,000 bytes gives 38 and
        ' updates, while 3,700 gives 37 and is skipped.
        Dim pariDispari As Integer = percentualeA Mod 2
        Select Case pariDispari
            Case 0

                Me.pbStandard.Value = percentualeA
                UpdateTitolo(percentualeA)
            Case Else


        End Select

    End Sub
    Private Sub client_DownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Both errors and CancelAsync end here; a cancel arrives already marked downloadBloccato
        ' by StopDownload.
        If e.Error IsNot Nothing Then Me.downloadState = downloadStates.downloadBloccato

        If Me.downloadState <> downloadStates.downloadBloccato Then

            Me.downloadState = downloadStates.downloadCompletato

            ' Closing here returns before the completion message and before the start button is
            ' reset.
            If Me.AutoCloseAfterDownload Then
                Me.Close()
                Return

            Else

                If Me.AutoRun Then
                    If Me.CloseApplicationBeforeStart Then

                        CloseAndStartProcess()
                        Return
                    Else
                        ' An empty parameter starts the file with no arguments.
                        If _autorunParameter <> "" Then

                            System.Diagnostics.Process.Start(NomeFileLocale, _autorunParameter)
                        Else
                            System.Diagnostics.Process.Start(NomeFileLocale)
                        End If

                        ' This branch is reached only when AutoCloseAfterDownload is False, so
                        ' after the file is launched the form always closes.
                        If Not Me.AutoCloseAfterDownload Then
                            Me.Close()
                            Return
                        End If
                    End If
                End If

            End If

        End If

        ' Reached for an interrupted download, or for a completed one that was neither auto-closed
        ' nor auto-run.
        If Me.downloadState = downloadStates.downloadBloccato Then

            MsgBox(String.Format("Download del file '{0}' interrotto.", Me.lblNomeFile.Text), vbOKOnly + vbInformation, Me.Text)
            ' Resets the bar and caption so that a new attempt starts from 0%.
            Me.pbStandard.Value = 0
            UpdateTitolo(0)


        Else

            Me.btnEsegui.Visible = True
            Me.btnApriCartella.Visible = True
            MsgBox(String.Format("Download del file '{0}' completato.", Me.lblNomeFile.Text), vbOKOnly + vbInformation, Me.Text)
        End If

        Me.btnStartDownload.Text = "Inizia il download"
        Me.btnStartDownload.Enabled = True

    End Sub

    ''' <summary>
    ''' The order of the assignments matters: OverrideLocalFile must precede NomeFileLocale, whose
    ''' setter reads it and writes a label created by InitializeComponent.
    ''' </summary>
    Public Sub New(nomeFileRemoto As String,
                   nomeFileLocale As String,
                   overrideFileLocale As Boolean,
                   autoStart As Boolean,
                   autoRun As Boolean,
                   closeApplicationBeforeStart As Boolean,
                   ownerForm As Form,
                   Optional titoloDownload As String = "",
                   Optional autoRunParameter As String = "",
                   Optional autoCloseAfterDownload As Boolean = False
                   )

        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()
        Me.OverrideLocalFile = overrideFileLocale

        Me.AutoStart = autoStart
        Me.AutoRun = autoRun
        Me.AutoRunParameter = autoRunParameter
        Me.AutoCloseAfterDownload = autoCloseAfterDownload
        Me.CloseApplicationBeforeStart = closeApplicationBeforeStart

        Me.NomeFileRemoto = nomeFileRemoto
        Me.NomeFileLocale = nomeFileLocale

        Me.TitoloDownload = titoloDownload
        If titoloDownload <> "" Then Me.lblTitoloDownload.Text = titoloDownload

        Me.ShowInTaskbar = True
        Me.TopMost = True
        ' Manual start position lets PosizionaForm's coordinates take effect.
        Me.StartPosition = FormStartPosition.Manual
        Me.btnEsegui.Visible = False
        Me.btnApriCartella.Visible = False
        PosizionaForm(ownerForm)

        ' These ServicePointManager settings are process-wide, so they also affect every other
        ' HTTPS request the application makes afterwards.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate

    End Sub
    Private Shared Function ValidateServerCertificate(
        ByVal sender As Object,
        ByVal certificate As X509Certificate,
        ByVal chain As X509Chain,
        ByVal sslPolicyErrors As SslPolicyErrors
    ) As Boolean
        ' Accepts a server certificate only when the platform reported no policy errors; any chain
        ' or name mismatch fails the request.
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    Private Sub AsyncDownloader_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub AsyncDownloader_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Stops the transfer when the form closes mid-download; completed or interrupted states
        ' need nothing.
        If downloadState = downloadStates.downloadInProgresso Then

            StopDownload()

        End If


    End Sub

    Private Sub AsyncDownloader_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateTitolo(0)
        ' AutoStart reuses the button handler, including CheckRules, with null sender and
        ' arguments.
        If Me.AutoStart Then btnStartDownload_Click(Nothing, Nothing)

    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        StopDownload()

    End Sub

    ''' <summary>
    ''' Does nothing before the first start. Otherwise it marks the state before cancelling, so the
    ''' completion handler treats the cancel as an interruption.
    ''' </summary>
    Public Sub StopDownload()
        If client IsNot Nothing Then
            downloadState = downloadStates.downloadBloccato
            client.CancelAsync()
        End If

    End Sub
End Class
