''' <summary>
''' Finestra di attesa mostrata da frmSetupServer durante la creazione di un database aziendale.
''' </summary>
Public Class frmShowMakeDB
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessaggio As System.Windows.Forms.Label

    Public Sub New()
        Me.lblMessaggio = New System.Windows.Forms.Label()
        Me.lblMessaggio.Dock = DockStyle.Fill
        Me.lblMessaggio.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(Me.lblMessaggio)
        Me.ClientSize = New System.Drawing.Size(460, 90)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Database installer COGE"
    End Sub

End Class
