''' <summary>
''' Hosts whatever Windows Forms control is supplied as a bound value.
''' </summary>
Public Class cls_control_windows_misc : Inherits cls_control_windows


    Private ctrl As Windows.Forms.Control

    Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)

    End Sub
    Public Overrides Function get_control() As System.Windows.Forms.Control
        Return ctrl
    End Function

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
        ' Other values keep the previous control. A new control only takes this size and position
        ' on the next resize or move.
        If TypeOf e_value Is Windows.Forms.Control Then
            ctrl = CType(e_value, Windows.Forms.Control)
        End If
    End Sub
    Public Overrides Function get_xml_name() As String
        Return "???"
    End Function

    Public Overrides Sub do_ok()

    End Sub
End Class
