Namespace MimeLor
''' <summary>
''' Base for the control a source returns from get_control.
''' </summary>
Public Class uc_source_control

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.BackColor = Color.Black
    End Sub
End Class
End Namespace
