''' <summary>
''' Shown while Domotix unloads its modules.
''' </summary>
Public Class frm_end
    Inherits Form

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Me.Size = New Size(400, 80)
        Me.BackColor = Color.Black
        Dim l_label As New Label
        l_label.Dock = DockStyle.Fill
        l_label.ForeColor = Color.White
        l_label.TextAlign = ContentAlignment.MiddleCenter
        l_label.Text = "Fermeture de Domotix..."
        Me.Controls.Add(l_label)
    End Sub
End Class
