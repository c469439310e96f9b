' Contract for objects that receive bound values: named updates, sources, bind parameters and an
' identifier.
Imports DomotixTools

Public Interface i_bindable_target

    Property h_sources() As ZalviVo.col_source
    Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
    Function get_bind_parameters() As col_sh_data
    ReadOnly Property target_id() As Integer
End Interface
