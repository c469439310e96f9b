Partial Public Class frm_splash
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents pict As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_splash))
        Me.pict = New System.Windows.Forms.PictureBox
        CType(Me.pict, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pict
        '
        Me.pict.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pict.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pict.Image = CType(resources.GetObject("pict.Image"), System.Drawing.Image)
        Me.pict.Location = New System.Drawing.Point(0, 0)
        Me.pict.Name = "pict"
        Me.pict.Size = New System.Drawing.Size(544, 200)
        Me.pict.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pict.TabIndex = 0
        Me.pict.TabStop = False
        '
        'frm_splash
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 200)
        Me.Controls.Add(Me.pict)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_splash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lorvelor - Démarrage"
        CType(Me.pict, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
