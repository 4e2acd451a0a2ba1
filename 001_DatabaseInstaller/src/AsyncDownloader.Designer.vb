<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AsyncDownloader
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AsyncDownloader))
        Me.pbStandard = New System.Windows.Forms.ProgressBar()
        Me.btnStartDownload = New System.Windows.Forms.Button()
        Me.lblNomeFile = New System.Windows.Forms.Label()
        Me.btnApriCartella = New System.Windows.Forms.Button()
        Me.btnEsegui = New System.Windows.Forms.Button()
        Me.lblTitoloDownload = New System.Windows.Forms.Label()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'pbStandard
        '
        Me.pbStandard.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbStandard.Location = New System.Drawing.Point(13, 68)
        Me.pbStandard.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pbStandard.Name = "pbStandard"
        Me.pbStandard.Size = New System.Drawing.Size(611, 25)
        Me.pbStandard.TabIndex = 0
        '
        'btnStartDownload
        '
        Me.btnStartDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartDownload.Location = New System.Drawing.Point(443, 101)
        Me.btnStartDownload.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnStartDownload.Name = "btnStartDownload"
        Me.btnStartDownload.Size = New System.Drawing.Size(184, 36)
        Me.btnStartDownload.TabIndex = 1
        Me.btnStartDownload.Text = "Inizia il download"
        Me.btnStartDownload.UseVisualStyleBackColor = True
        '
        'lblNomeFile
        '
        Me.lblNomeFile.AutoSize = True
        Me.lblNomeFile.Location = New System.Drawing.Point(16, 38)
        Me.lblNomeFile.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNomeFile.Name = "lblNomeFile"
        Me.lblNomeFile.Size = New System.Drawing.Size(67, 17)
        Me.lblNomeFile.TabIndex = 2
        Me.lblNomeFile.Text = "NomeFile"
        '
        'btnApriCartella
        '
        Me.btnApriCartella.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApriCartella.Location = New System.Drawing.Point(115, 101)
        Me.btnApriCartella.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnApriCartella.Name = "btnApriCartella"
        Me.btnApriCartella.Size = New System.Drawing.Size(145, 36)
        Me.btnApriCartella.TabIndex = 3
        Me.btnApriCartella.Text = "Apri la cartella"
        Me.btnApriCartella.UseVisualStyleBackColor = True
        '
        'btnEsegui
        '
        Me.btnEsegui.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEsegui.Location = New System.Drawing.Point(16, 101)
        Me.btnEsegui.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnEsegui.Name = "btnEsegui"
        Me.btnEsegui.Size = New System.Drawing.Size(91, 36)
        Me.btnEsegui.TabIndex = 4
        Me.btnEsegui.Text = "Esegui"
        Me.btnEsegui.UseVisualStyleBackColor = True
        '
        'lblTitoloDownload
        '
        Me.lblTitoloDownload.AutoSize = True
        Me.lblTitoloDownload.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitoloDownload.ForeColor = System.Drawing.Color.Black
        Me.lblTitoloDownload.Location = New System.Drawing.Point(16, 11)
        Me.lblTitoloDownload.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitoloDownload.Name = "lblTitoloDownload"
        Me.lblTitoloDownload.Size = New System.Drawing.Size(115, 18)
        Me.lblTitoloDownload.TabIndex = 5
        Me.lblTitoloDownload.Text = "Download file:"
        '
        'btnStop
        '
        Me.btnStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStop.Location = New System.Drawing.Point(309, 101)
        Me.btnStop.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(125, 36)
        Me.btnStop.TabIndex = 6
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'AsyncDownloader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 156)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.lblTitoloDownload)
        Me.Controls.Add(Me.btnEsegui)
        Me.Controls.Add(Me.btnApriCartella)
        Me.Controls.Add(Me.lblNomeFile)
        Me.Controls.Add(Me.btnStartDownload)
        Me.Controls.Add(Me.pbStandard)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "AsyncDownloader"
        Me.Text = "Coge downloader"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbStandard As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStartDownload As System.Windows.Forms.Button
    Friend WithEvents lblNomeFile As System.Windows.Forms.Label
    Friend WithEvents btnApriCartella As System.Windows.Forms.Button
    Friend WithEvents btnEsegui As System.Windows.Forms.Button
    Friend WithEvents lblTitoloDownload As System.Windows.Forms.Label
    Friend WithEvents btnStop As System.Windows.Forms.Button
End Class
