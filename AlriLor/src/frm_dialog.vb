''' <summary>
''' Borderless form that shows the open dialog (cls_navigator.current_dialog) over the main
''' window; the navigator sizes and places it.
''' </summary>
Public Class frm_dialog
    Inherits frm_gdi_base

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.KeyPreview = True
        Me.BackColor = Color.Black
        Me.Text = "Domotix"
    End Sub

    Public Overrides Function get_associated_screen() As cls_screen
        Return cls_navigator.current_dialog
    End Function

    Protected Overrides Function get_origin() As Point
        If IsNothing(cls_navigator.current_dialog) Then Return Point.Empty
        Return cls_navigator.current_dialog.position
    End Function
End Class
