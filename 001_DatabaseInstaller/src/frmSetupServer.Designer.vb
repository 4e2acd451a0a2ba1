<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetupServer
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla negli editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetupServer))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblNomeDBCRM = New System.Windows.Forms.Label
        Me.txtNomeDBCRM = New System.Windows.Forms.TextBox
        Me.cbCreaNuovaAziendaCRM = New System.Windows.Forms.CheckBox
        Me.cbConfigAuto = New System.Windows.Forms.CheckBox
        Me.btnModificaSuffisso = New System.Windows.Forms.Button
        Me.txtNomeDBP2 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtNomeDBP1 = New System.Windows.Forms.TextBox
        Me.cbCreaNuovaAziendaCOGE = New System.Windows.Forms.CheckBox
        Me.cbInstallaSql = New System.Windows.Forms.CheckBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnChiudi = New System.Windows.Forms.Button
        Me.chkSetupExists = New System.Windows.Forms.CheckBox
        Me.lblStato = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.llDocServer = New System.Windows.Forms.LinkLabel
        Me.llDocClients = New System.Windows.Forms.LinkLabel
        Me.llScaricaToad = New System.Windows.Forms.LinkLabel
        Me.Label3 = New System.Windows.Forms.Label
        Me.llScaricaExpressProfiler = New System.Windows.Forms.LinkLabel
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblNomeDBCRM)
        Me.GroupBox1.Controls.Add(Me.txtNomeDBCRM)
        Me.GroupBox1.Controls.Add(Me.cbCreaNuovaAziendaCRM)
        Me.GroupBox1.Controls.Add(Me.cbConfigAuto)
        Me.GroupBox1.Controls.Add(Me.btnModificaSuffisso)
        Me.GroupBox1.Controls.Add(Me.txtNomeDBP2)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtNomeDBP1)
        Me.GroupBox1.Controls.Add(Me.cbCreaNuovaAziendaCOGE)
        Me.GroupBox1.Controls.Add(Me.cbInstallaSql)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(283, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(493, 260)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Scelta delle operazioni da eseguire"
        '
        'lblNomeDBCRM
        '
        Me.lblNomeDBCRM.AutoSize = True
        Me.lblNomeDBCRM.Location = New System.Drawing.Point(15, 229)
        Me.lblNomeDBCRM.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNomeDBCRM.Name = "lblNomeDBCRM"
        Me.lblNomeDBCRM.Size = New System.Drawing.Size(212, 15)
        Me.lblNomeDBCRM.TabIndex = 8
        Me.lblNomeDBCRM.Text = "Nome database nuova azienda CRM:"
        '
        'txtNomeDBCRM
        '
        Me.txtNomeDBCRM.Enabled = False
        Me.txtNomeDBCRM.Location = New System.Drawing.Point(243, 226)
        Me.txtNomeDBCRM.Margin = New System.Windows.Forms.Padding(2)
        Me.txtNomeDBCRM.MaxLength = 15
        Me.txtNomeDBCRM.Name = "txtNomeDBCRM"
        Me.txtNomeDBCRM.Size = New System.Drawing.Size(153, 21)
        Me.txtNomeDBCRM.TabIndex = 9
        '
        'cbCreaNuovaAziendaCRM
        '
        Me.cbCreaNuovaAziendaCRM.Location = New System.Drawing.Point(16, 192)
        Me.cbCreaNuovaAziendaCRM.Margin = New System.Windows.Forms.Padding(2)
        Me.cbCreaNuovaAziendaCRM.Name = "cbCreaNuovaAziendaCRM"
        Me.cbCreaNuovaAziendaCRM.Size = New System.Drawing.Size(373, 28)
        Me.cbCreaNuovaAziendaCRM.TabIndex = 7
        Me.cbCreaNuovaAziendaCRM.Text = "Creazione del database per una nuova azienda CRM vuota"
        Me.cbCreaNuovaAziendaCRM.UseVisualStyleBackColor = True
        '
        'cbConfigAuto
        '
        Me.cbConfigAuto.Location = New System.Drawing.Point(16, 79)
        Me.cbConfigAuto.Margin = New System.Windows.Forms.Padding(2)
        Me.cbConfigAuto.Name = "cbConfigAuto"
        Me.cbConfigAuto.Size = New System.Drawing.Size(398, 37)
        Me.cbConfigAuto.TabIndex = 1
        Me.cbConfigAuto.Text = "Strumento di configurazione SQL EXPRESS per l'utilizzo del software in rete (non n" & _
            "ecessario per postazioni autonome)"
        Me.cbConfigAuto.UseVisualStyleBackColor = True
        '
        'btnModificaSuffisso
        '
        Me.btnModificaSuffisso.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.7!)
        Me.btnModificaSuffisso.Location = New System.Drawing.Point(346, 159)
        Me.btnModificaSuffisso.Margin = New System.Windows.Forms.Padding(2)
        Me.btnModificaSuffisso.Name = "btnModificaSuffisso"
        Me.btnModificaSuffisso.Size = New System.Drawing.Size(97, 21)
        Me.btnModificaSuffisso.TabIndex = 6
        Me.btnModificaSuffisso.Text = "Modifica suffisso"
        Me.btnModificaSuffisso.UseVisualStyleBackColor = True
        '
        'txtNomeDBP2
        '
        Me.txtNomeDBP2.Enabled = False
        Me.txtNomeDBP2.Location = New System.Drawing.Point(278, 159)
        Me.txtNomeDBP2.Margin = New System.Windows.Forms.Padding(2)
        Me.txtNomeDBP2.MaxLength = 30
        Me.txtNomeDBP2.Name = "txtNomeDBP2"
        Me.txtNomeDBP2.Size = New System.Drawing.Size(45, 21)
        Me.txtNomeDBP2.TabIndex = 5
        Me.txtNomeDBP2.Text = "ARCHI"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 162)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(218, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Nome database nuova azienda COGE:"
        '
        'txtNomeDBP1
        '
        Me.txtNomeDBP1.Enabled = False
        Me.txtNomeDBP1.Location = New System.Drawing.Point(243, 159)
        Me.txtNomeDBP1.Margin = New System.Windows.Forms.Padding(2)
        Me.txtNomeDBP1.MaxLength = 3
        Me.txtNomeDBP1.Name = "txtNomeDBP1"
        Me.txtNomeDBP1.Size = New System.Drawing.Size(32, 21)
        Me.txtNomeDBP1.TabIndex = 4
        '
        'cbCreaNuovaAziendaCOGE
        '
        Me.cbCreaNuovaAziendaCOGE.Location = New System.Drawing.Point(16, 126)
        Me.cbCreaNuovaAziendaCOGE.Margin = New System.Windows.Forms.Padding(2)
        Me.cbCreaNuovaAziendaCOGE.Name = "cbCreaNuovaAziendaCOGE"
        Me.cbCreaNuovaAziendaCOGE.Size = New System.Drawing.Size(398, 28)
        Me.cbCreaNuovaAziendaCOGE.TabIndex = 2
        Me.cbCreaNuovaAziendaCOGE.Text = "Creazione del database per una nuova azienda COGE vuota"
        Me.cbCreaNuovaAziendaCOGE.UseVisualStyleBackColor = True
        '
        'cbInstallaSql
        '
        Me.cbInstallaSql.Location = New System.Drawing.Point(16, 20)
        Me.cbInstallaSql.Margin = New System.Windows.Forms.Padding(2)
        Me.cbInstallaSql.Name = "cbInstallaSql"
        Me.cbInstallaSql.Size = New System.Drawing.Size(415, 54)
        Me.cbInstallaSql.TabIndex = 0
        Me.cbInstallaSql.Text = "Installazione del server di database SQL EXPRESS (da eseguire su computers server " & _
            "e postazioni autonome)"
        Me.cbInstallaSql.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(697, 412)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(81, 37)
        Me.btnOk.TabIndex = 5
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnChiudi
        '
        Me.btnChiudi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChiudi.Location = New System.Drawing.Point(607, 412)
        Me.btnChiudi.Name = "btnChiudi"
        Me.btnChiudi.Size = New System.Drawing.Size(81, 37)
        Me.btnChiudi.TabIndex = 4
        Me.btnChiudi.Text = "Chiudi"
        Me.btnChiudi.UseVisualStyleBackColor = True
        '
        'chkSetupExists
        '
        Me.chkSetupExists.AutoSize = True
        Me.chkSetupExists.Checked = True
        Me.chkSetupExists.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetupExists.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetupExists.Location = New System.Drawing.Point(299, 279)
        Me.chkSetupExists.Name = "chkSetupExists"
        Me.chkSetupExists.Size = New System.Drawing.Size(347, 19)
        Me.chkSetupExists.TabIndex = 1
        Me.chkSetupExists.Text = "Se il file di Setup è già esistente non rieseguire il download"
        Me.chkSetupExists.UseVisualStyleBackColor = True
        '
        'lblStato
        '
        Me.lblStato.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStato.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStato.Location = New System.Drawing.Point(283, 471)
        Me.lblStato.Name = "lblStato"
        Me.lblStato.Size = New System.Drawing.Size(495, 30)
        Me.lblStato.TabIndex = 8
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(258, 511)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(280, 453)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Attività corrente"
        '
        'llDocServer
        '
        Me.llDocServer.AutoSize = True
        Me.llDocServer.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.llDocServer.Location = New System.Drawing.Point(280, 360)
        Me.llDocServer.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.llDocServer.Name = "llDocServer"
        Me.llDocServer.Size = New System.Drawing.Size(261, 13)
        Me.llDocServer.TabIndex = 11
        Me.llDocServer.TabStop = True
        Me.llDocServer.Text = "Istruzioni configurazione server e postazioni autonome"
        '
        'llDocClients
        '
        Me.llDocClients.AutoSize = True
        Me.llDocClients.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.llDocClients.Location = New System.Drawing.Point(280, 386)
        Me.llDocClients.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.llDocClients.Name = "llDocClients"
        Me.llDocClients.Size = New System.Drawing.Size(153, 13)
        Me.llDocClients.TabIndex = 12
        Me.llDocClients.TabStop = True
        Me.llDocClients.Text = "Istruzioni configurazione clients"
        '
        'llScaricaToad
        '
        Me.llScaricaToad.AutoSize = True
        Me.llScaricaToad.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.llScaricaToad.Location = New System.Drawing.Point(280, 309)
        Me.llScaricaToad.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.llScaricaToad.Name = "llScaricaToad"
        Me.llScaricaToad.Size = New System.Drawing.Size(394, 13)
        Me.llScaricaToad.TabIndex = 13
        Me.llScaricaToad.TabStop = True
        Me.llScaricaToad.Text = "Scarica ed installa TOAD per i backup e la manutenzione degli archivi SQL Server"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Red
        Me.Label3.Location = New System.Drawing.Point(281, 412)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 46)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'llScaricaExpressProfiler
        '
        Me.llScaricaExpressProfiler.AutoSize = True
        Me.llScaricaExpressProfiler.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.llScaricaExpressProfiler.Location = New System.Drawing.Point(280, 335)
        Me.llScaricaExpressProfiler.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.llScaricaExpressProfiler.Name = "llScaricaExpressProfiler"
        Me.llScaricaExpressProfiler.Size = New System.Drawing.Size(440, 13)
        Me.llScaricaExpressProfiler.TabIndex = 15
        Me.llScaricaExpressProfiler.TabStop = True
        Me.llScaricaExpressProfiler.Text = "Scarica EXPRESS PROFILER per il monitoraggio delle prestazioni dei database SQL S" & _
            "erver"
        '
        'frmSetupServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(788, 512)
        Me.Controls.Add(Me.llScaricaExpressProfiler)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.llScaricaToad)
        Me.Controls.Add(Me.llDocClients)
        Me.Controls.Add(Me.llDocServer)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblStato)
        Me.Controls.Add(Me.chkSetupExists)
        Me.Controls.Add(Me.btnChiudi)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetupServer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database installer COGE"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnChiudi As System.Windows.Forms.Button
    Friend WithEvents chkSetupExists As System.Windows.Forms.CheckBox
    Friend WithEvents lblStato As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbCreaNuovaAziendaCOGE As System.Windows.Forms.CheckBox
    Friend WithEvents cbInstallaSql As System.Windows.Forms.CheckBox
    Friend WithEvents btnModificaSuffisso As System.Windows.Forms.Button
    Friend WithEvents txtNomeDBP2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNomeDBP1 As System.Windows.Forms.TextBox
    Friend WithEvents cbConfigAuto As System.Windows.Forms.CheckBox
    Friend WithEvents llDocServer As System.Windows.Forms.LinkLabel
    Friend WithEvents llDocClients As System.Windows.Forms.LinkLabel
    Friend WithEvents llScaricaToad As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblNomeDBCRM As System.Windows.Forms.Label
    Friend WithEvents txtNomeDBCRM As System.Windows.Forms.TextBox
    Friend WithEvents cbCreaNuovaAziendaCRM As System.Windows.Forms.CheckBox
    Friend WithEvents llScaricaExpressProfiler As System.Windows.Forms.LinkLabel
End Class
