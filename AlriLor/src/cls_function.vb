Imports System.Xml
Imports ZalviVo

''' <summary>
''' A function that a skin element runs: a module method ("module.method") or a method of a screen
''' control ("screen.&lt;screen&gt;.&lt;control&gt;.&lt;method&gt;"), with its parameter formula and
''' the conditions under which it runs. Condition sources and the {module.property} (or
''' {screen.screen.control.property}) sources of the parameter are bound, so the function always
''' knows their current values.
''' </summary>
Public Class cls_function
    Implements i_bindable_target

    Public name As String
    Public param_formule As String = ""
    Public param2_formule As String = ""
    Public [event] As cls_enumeration.enum_function_event = cls_enumeration.enum_function_event.validate
    Public conditions As New col_condition
    Private xml_dir As String = ""
    Private Shared id_sequence As Integer = 0
    Private id As Integer

    Private _h_sources As New col_source
    Public Property h_sources() As col_source Implements i_bindable_target.h_sources
        Get
            Return _h_sources
        End Get
        Set(ByVal Value As col_source)
            _h_sources = Value
        End Set
    End Property

    Public Sub New()
        id = id_sequence
        id_sequence += 1
    End Sub

    ''' <summary>
    ''' The parameter formula with $mypath replaced by the skin file's folder and each bound
    ''' {module.property} by its value. Other placeholders ({param}, {value}, {list_item_x}) are
    ''' left for the caller.
    ''' </summary>
    Public Function get_param_value() As String
        If IsNothing(param_formule) Then Return ""
        Dim l_value As String = param_formule.Replace("$mypath", xml_dir)
        For Each l_source As cls_source In h_sources
            If Not IsNothing(l_source.value) Then l_value = l_value.Replace("{" & l_source.name & "}", l_source.value.ToString)
        Next
        Return l_value
    End Function

    ''' <summary>
    ''' Reads &lt;function value="module.method" param="..." param2="..."&gt;, with optional &lt;condition
    ''' expression equal reverse/&gt; children (directly or inside &lt;conditions&gt;), as controls
    ''' read theirs.
    ''' </summary>
    Public Shared Function create_from_node(ByVal e_node As XmlNode, ByVal e_dir As String) As cls_function
        Dim l_function As New cls_function
        l_function.xml_dir = e_dir
        If Not IsNothing(e_node.Attributes("value")) Then l_function.name = e_node.Attributes("value").Value
        If Not IsNothing(e_node.Attributes("param")) Then l_function.param_formule = e_node.Attributes("param").Value
        If Not IsNothing(e_node.Attributes("param2")) Then l_function.param2_formule = e_node.Attributes("param2").Value
        l_function.add_sources(l_function.param_formule)
        For Each l_child As XmlNode In e_node.SelectNodes("condition|conditions/condition")
            Dim l_condition As New cls_condition(l_child.Attributes("expression").Value, l_child.Attributes("equal").Value)
            If Not IsNothing(l_child.Attributes("reverse")) Then l_condition.reverse = (l_child.Attributes("reverse").Value = "1")
            l_function.conditions.add(l_condition)
            l_function.add_sources(l_condition.expression)
        Next
        If l_function.h_sources.Count > 0 Then
            cls_binder.bind_control_to_src(l_function)
            cls_navigator.bind_controls_to_screen_source(l_function)
        End If
        Return l_function
    End Function

    Private Sub add_sources(ByVal e_text As String)
        For Each l_match As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(e_text, "{([^}]*\.[^}]*)}")
            If Not h_sources.Contains(l_match.Groups(1).Value) Then h_sources.add(l_match.Groups(1).Value, Nothing)
        Next
    End Sub

    Public Sub update_my_information(ByVal e_name As String, ByRef e_value As Object) Implements i_bindable_target.update_my_information
        If Not h_sources.Contains(e_name) Then Exit Sub
        h_sources.item(e_name).value = e_value
        conditions.condition_is_satisfied = conditions.evaluate_conditions(h_sources)
    End Sub

    Public Function get_bind_parameters() As DomotixTools.col_sh_data Implements i_bindable_target.get_bind_parameters
        Return New DomotixTools.col_sh_data
    End Function

    Public ReadOnly Property target_id() As Integer Implements i_bindable_target.target_id
        Get
            Return id
        End Get
    End Property
End Class

Public Class col_function
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_function
        Get
            Return CType(Me.InnerList(e_index), cls_function)
        End Get
        Set(ByVal Value As cls_function)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_function As cls_function)
        Me.InnerList.Add(e_function)
    End Sub
End Class
