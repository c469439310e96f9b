Partial Public Class frm_main
    Inherits frm_gdi_base

    Friend WithEvents Uc_alert As AlriLor.uc_alert
    Friend WithEvents Uc_sound As AlriLor.uc_sound
    Public WithEvents Uc_osd As AlriLor.uc_osd

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frm_main))
        Me.Uc_alert = New AlriLor.uc_alert
        Me.Uc_sound = New AlriLor.uc_sound
        Me.Uc_osd = New AlriLor.uc_osd
        Me.SuspendLayout()
        '
        'Uc_alert
        '
        Me.Uc_alert.Location = New System.Drawing.Point(728, 648)
        Me.Uc_alert.Name = "Uc_alert"
        Me.Uc_alert.Size = New System.Drawing.Size(344, 120)
        Me.Uc_alert.TabIndex = 0
        Me.Uc_alert.TabStop = False
        Me.Uc_alert.Tag = "special"
        Me.Uc_alert.Visible = False
        '
        'Uc_sound
        '
        Me.Uc_sound.Location = New System.Drawing.Point(374, 333)
        Me.Uc_sound.Name = "Uc_sound"
        Me.Uc_sound.Size = New System.Drawing.Size(344, 120)
        Me.Uc_sound.TabIndex = 1
        Me.Uc_sound.TabStop = False
        Me.Uc_sound.Tag = "special"
        Me.Uc_sound.Visible = False
        '
        'Uc_osd
        '
        Me.Uc_osd.Location = New System.Drawing.Point(374, 333)
        Me.Uc_osd.Name = "Uc_osd"
        Me.Uc_osd.Size = New System.Drawing.Size(344, 120)
        Me.Uc_osd.TabIndex = 1
        Me.Uc_osd.TabStop = False
        Me.Uc_osd.Tag = "special"
        Me.Uc_osd.Visible = False
        '
        'frm_main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Blue
        Me.ClientSize = New System.Drawing.Size(1092, 786)
        Me.Controls.Add(Me.Uc_sound)
        Me.Controls.Add(Me.Uc_alert)
        Me.Controls.Add(Me.Uc_osd)
        Me.KeyPreview = True
        Me.Name = "frm_main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Domotix"
        Me.ResumeLayout(False)

    End Sub

End Class
