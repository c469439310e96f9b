' Runs the updater by showing its form modally and topmost until it closes.
Imports Microsoft.VisualBasic.ApplicationServices.ApplicationBase

Module cls_main
    <STAThread()> _
    Public Sub main(ByVal CmdArgs() As String)
        Dim frm As New frm_update
        frm.TopMost = True
        frm.ShowDialog()
    End Sub
End Module
