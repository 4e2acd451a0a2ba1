<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatabaseConfigurator
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatabaseConfigurator))
        Me.btnCreaRegoleFirewall = New System.Windows.Forms.Button
        Me.btnCambiaModalitàAutenticazione = New System.Windows.Forms.Button
        Me.cmdRestartService = New System.Windows.Forms.Button
        Me.btnProtocolloTCP = New System.Windows.Forms.Button
        Me.btnStartSqlBrowser = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.llDocClients = New System.Windows.Forms.LinkLabel
        Me.llDocServer = New System.Windows.Forms.LinkLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCreaRegoleFirewall
        '
        Me.btnCreaRegoleFirewall.Image = CType(resources.GetObject("btnCreaRegoleFirewall.Image"), System.Drawing.Image)
        Me.btnCreaRegoleFirewall.Location = New System.Drawing.Point(12, 224)
        Me.btnCreaRegoleFirewall.Name = "btnCreaRegoleFirewall"
        Me.btnCreaRegoleFirewall.Size = New System.Drawing.Size(530, 57)
        Me.btnCreaRegoleFirewall.TabIndex = 3
        Me.btnCreaRegoleFirewall.Text = "(Step 4) Aggiungi al firewall le regole necessarie per SQL Server"
        Me.btnCreaRegoleFirewall.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCreaRegoleFirewall.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCreaRegoleFirewall.UseVisualStyleBackColor = True
        '
        'btnCambiaModalitàAutenticazione
        '
        Me.btnCambiaModalitàAutenticazione.Image = CType(resources.GetObject("btnCambiaModalitàAutenticazione.Image"), System.Drawing.Image)
        Me.btnCambiaModalitàAutenticazione.Location = New System.Drawing.Point(12, 39)
        Me.btnCambiaModalitàAutenticazione.Name = "btnCambiaModalitàAutenticazione"
        Me.btnCambiaModalitàAutenticazione.Size = New System.Drawing.Size(530, 57)
        Me.btnCambiaModalitàAutenticazione.TabIndex = 0
        Me.btnCambiaModalitàAutenticazione.Text = "(Step 1) Attiva la modalità di autenticazione mista su SQL Server"
        Me.btnCambiaModalitàAutenticazione.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCambiaModalitàAutenticazione.UseVisualStyleBackColor = True
        '
        'cmdRestartService
        '
        Me.cmdRestartService.Image = CType(resources.GetObject("cmdRestartService.Image"), System.Drawing.Image)
        Me.cmdRestartService.Location = New System.Drawing.Point(12, 287)
        Me.cmdRestartService.Name = "cmdRestartService"
        Me.cmdRestartService.Size = New System.Drawing.Size(530, 54)
        Me.cmdRestartService.TabIndex = 4
        Me.cmdRestartService.Text = "(Step 5) Riavvia il servizio SQL SERVER per attivare le modifiche sopra"
        Me.cmdRestartService.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRestartService.UseVisualStyleBackColor = True
        '
        'btnProtocolloTCP
        '
        Me.btnProtocolloTCP.Image = CType(resources.GetObject("btnProtocolloTCP.Image"), System.Drawing.Image)
        Me.btnProtocolloTCP.Location = New System.Drawing.Point(12, 102)
        Me.btnProtocolloTCP.Name = "btnProtocolloTCP"
        Me.btnProtocolloTCP.Size = New System.Drawing.Size(530, 55)
        Me.btnProtocolloTCP.TabIndex = 1
        Me.btnProtocolloTCP.Text = "(Step 2) Attiva per SQL Server il protocollo TCP/IP (porta 1433)"
        Me.btnProtocolloTCP.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnProtocolloTCP.UseVisualStyleBackColor = True
        '
        'btnStartSqlBrowser
        '
        Me.btnStartSqlBrowser.Image = CType(resources.GetObject("btnStartSqlBrowser.Image"), System.Drawing.Image)
        Me.btnStartSqlBrowser.Location = New System.Drawing.Point(12, 163)
        Me.btnStartSqlBrowser.Name = "btnStartSqlBrowser"
        Me.btnStartSqlBrowser.Size = New System.Drawing.Size(530, 55)
        Me.btnStartSqlBrowser.TabIndex = 2
        Me.btnStartSqlBrowser.Text = "(Step 3) Imposta il servizio SQL Browser con avvio automatico ed avvialo"
        Me.btnStartSqlBrowser.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnStartSqlBrowser.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(412, 18)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Operazioni da eseguire sequenzialmente sul SERVER"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 429)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(254, 18)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Operazioni da eseguire sui client"
        '
        'llDocClients
        '
        Me.llDocClients.AutoSize = True
        Me.llDocClients.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.llDocClients.Location = New System.Drawing.Point(58, 472)
        Me.llDocClients.Name = "llDocClients"
        Me.llDocClients.Size = New System.Drawing.Size(230, 17)
        Me.llDocClients.TabIndex = 6
        Me.llDocClients.TabStop = True
        Me.llDocClients.Text = "Istruzioni per configurazione clients"
        '
        'llDocServer
        '
        Me.llDocServer.AutoSize = True
        Me.llDocServer.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.llDocServer.Location = New System.Drawing.Point(58, 382)
        Me.llDocServer.Name = "llDocServer"
        Me.llDocServer.Size = New System.Drawing.Size(377, 17)
        Me.llDocServer.TabIndex = 5
        Me.llDocServer.TabStop = True
        Me.llDocServer.Text = "Istruzioni per configurazione server e postazioni autonome"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(15, 375)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(37, 34)
        Me.PictureBox1.TabIndex = 15
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(15, 465)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(37, 34)
        Me.PictureBox2.TabIndex = 16
        Me.PictureBox2.TabStop = False
        '
        'frmDatabaseConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 522)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.llDocClients)
        Me.Controls.Add(Me.llDocServer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStartSqlBrowser)
        Me.Controls.Add(Me.btnProtocolloTCP)
        Me.Controls.Add(Me.cmdRestartService)
        Me.Controls.Add(Me.btnCambiaModalitàAutenticazione)
        Me.Controls.Add(Me.btnCreaRegoleFirewall)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDatabaseConfigurator"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database Configurator"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCreaRegoleFirewall As System.Windows.Forms.Button
    Friend WithEvents btnCambiaModalitàAutenticazione As System.Windows.Forms.Button
    Friend WithEvents cmdRestartService As System.Windows.Forms.Button
    Friend WithEvents btnProtocolloTCP As System.Windows.Forms.Button
    Friend WithEvents btnStartSqlBrowser As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents llDocClients As System.Windows.Forms.LinkLabel
    Friend WithEvents llDocServer As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox

End Class
