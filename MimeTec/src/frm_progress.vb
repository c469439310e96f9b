''' <summary>
''' Progress dialog: callers set the title and explanation with init, push percentages with
''' set_progress, and poll canceled to detect the user's cancel request.
''' </summary>
Public Class frm_progress
    Public canceled As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Overloads Sub init(ByVal e_title As String, ByVal e_explanation As String)
        Me.Text = e_title
        Label1.Text = e_explanation
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only raises the flag, which nothing here resets; the form stays open until the caller
        ' reacts.
        Me.canceled = True
    End Sub

    Public Overloads Sub set_progress(ByVal e_progress As Integer)
        ' Values outside the progress bar's Minimum to Maximum range make this setter throw.
        Me.ProgressBar1.Value = e_progress
        Me.Label2.Text = e_progress & " %"
    End Sub
End Class
