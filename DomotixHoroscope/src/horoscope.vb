' Downloads a reading for each zodiac sign from a web page, splits it into headed sections with
' two regular expressions, and publishes the results through the module's list property. When its
' properties are declared, the module starts a background thread. That thread fills the list with
' one row per sign name, has the grabber fetch every sign into a hashtable keyed by the same
' names, and then attaches each sign's text to its row.
Imports System.Threading
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties

Public Class cls_enum_signe

    ''' <summary>
    ''' The member names are used as text: lowered, they form each page address, and they are also
    ''' the hashtable keys and the list rows' text.
    ''' </summary>
    Public Enum enum_signe
        Belier
        Taureau
        Gemeaux
        Cancer
        Lion
        Vierge
        Balance
        Scorpion
        Sagittaire
        Capricorne
        Poissons
        Verseau
    End Enum
End Class

Public Class cls_horoscope_data
    Public description As ArrayList
    Public signe As String

    Sub New()
        description = New ArrayList
    End Sub

    ''' <summary>
    ''' Joins the sections in list order as heading, line break, body, then a blank line; an empty
    ''' list gives an empty string.
    ''' </summary>
    Public Function description_tostring() As String
        description_tostring = ""
        For x As Integer = 0 To description.Count - 1
            Dim rubrique As cls_rubrique
            rubrique = CType(description.Item(x), cls_rubrique)
            description_tostring &= rubrique.name & vbCrLf & _
                                    rubrique.description & vbCrLf & _
                                    vbCrLf
        Next
    End Function
End Class


Public Class cls_rubrique
    Public name As String
    Public description As String
    Sub New(ByVal e_name As String, ByVal e_description As String)
        name = e_name
        description = e_description
    End Sub
End Class

Public Class cls_horoscope_grabber
    Public horoscopes As Hashtable            'par signe

    Sub New()
        horoscopes = New Hashtable
    End Sub

    Public Function get_horoscope_for_signe(ByVal signe As String) As cls_horoscope_data
        Dim s_html_code As String
        Dim reg_data As Text.RegularExpressions.Regex
        Dim reg_match As Text.RegularExpressions.Match
        Dim int_pos As Integer

        get_horoscope_for_signe = New cls_horoscope_data
        get_horoscope_for_signe.signe = signe
        'récupération de l'horoscope:
        s_html_code = DomotixTools.cls_http.instance.get_url("http://www.horoscope.fr/horoscopes/horoscope_" & signe.ToLower & ".html")

        ' Each match yields one section whose heading is the second group, decoded and trimmed;
        ' its body stays empty until the second pass fills it.
        reg_data = New Text.RegularExpressions.Regex("<td><span class=""hororub""><font color=""#000000""><img src=""([^""]*)""  alt="""">([^<]+)</font></span>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If reg_data.IsMatch(s_html_code) Then
            For Each reg_match In reg_data.Matches(s_html_code)
                get_horoscope_for_signe.description.Add(New cls_rubrique(DomotixTools.cls_http.replace_html_entities(reg_match.Groups(2).Value).Trim, ""))
            Next
        End If

        ' Bodies are assigned by position to the headings found above, in the same order; a body
        ' past the last heading gets a section of its own with no heading.
        reg_data = New Text.RegularExpressions.Regex("<td><span class=""horo4""><font color=""#000000"">([^<]+)</font></span>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If reg_data.IsMatch(s_html_code) Then
            For Each reg_match In reg_data.Matches(s_html_code)
                ' int_pos starts at zero. Example: 3 headings and 4 bodies give bodies 0 to 2 to
                ' the headings and add a fourth unnamed section; 3 headings and 2 bodies leave the
                ' third section's body empty.
                If int_pos = get_horoscope_for_signe.description.Count Then get_horoscope_for_signe.description.Add(New cls_rubrique("", ""))
                CType(get_horoscope_for_signe.description.Item(int_pos), cls_rubrique).description = DomotixTools.cls_http.replace_html_entities(reg_match.Groups(1).Value)
                int_pos += 1
            Next
        End If
    End Function

    Public Sub get_all_horoscope()
        Dim signe As String
        For Each signe In [Enum].GetNames(GetType(cls_enum_signe.enum_signe))
            ' Hashtable.Add throws on an existing key, so this can run only once per grabber
            ' instance; get_data creates a fresh grabber before calling it.
            horoscopes.Add(signe, get_horoscope_for_signe(signe))
        Next
    End Sub
End Class

Public Class horoscope
    Inherits ZalviVo.DomotixModules.cls_module
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("horoscope", e_module_directory, e_pref_directory)
    End Sub

#Region " propriétés "
    Public list_signe As cls_property_list

    Public obj_grabber As cls_horoscope_grabber
    Public is_downloading As cls_property_boolean

#End Region

#Region " overrided methodes "

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)

    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        'list des signes
        list_signe = New cls_property_list("list_signe", module_name)
        e_properties.add(list_signe)

        is_downloading = New cls_property_boolean("is_downloading", module_name) : is_downloading.value = False
        e_properties.add(is_downloading)

        ' The thread is started only after both properties exist, because get_data writes
        ' is_downloading and fills list_signe straight away; as a background thread it does not
        ' keep the process alive.
        Dim th As New Thread(AddressOf get_data)
        th.Name = "thread_horoscope"
        th.IsBackground = True
        th.Start()
    End Sub

    Public Overrides Sub create_objects()
    End Sub
#End Region

#Region " procedures locales "
    'procédure qui va remplir la listview avec tous les signes
    Private Sub fill_signe_list()
        ' Clearing first keeps exactly one row per sign if the list is rebuilt.
        list_signe.clear()

        For Each signe As String In [Enum].GetNames(GetType(cls_enum_signe.enum_signe))
            Dim t_row As New ZalviVo.DomotixProperties.cls_listview_data
            t_row.t_info.Add("list_item_text", signe)
            list_signe.add_item(t_row, False)
        Next
        list_signe.update_your_target()
    End Sub

    'procedure que l'on file dans un thread séparé et qui va se charger de récupérer l'horoscope
    Private Sub get_data()
        ' is_downloading stays true from before the list is filled until every description has
        ' been attached and pushed.
        is_downloading.value = True
        fill_signe_list()
        obj_grabber = New cls_horoscope_grabber
        obj_grabber.get_all_horoscope()
        'on rempli la listview
        Dim t_listview_data As cls_listview_data
        Dim c_signe As cls_horoscope_data
        For Each t_listview_data In list_signe.value
            ' The row text is an enum name, the same key get_all_horoscope stored, so each row
            ' finds its sign.
            c_signe = CType(obj_grabber.horoscopes.Item(t_listview_data.t_info.Item("list_item_text").ToString), cls_horoscope_data)
            t_listview_data.t_info.Add("list_item_description", c_signe.description_tostring)
        Next
        ' This second refresh pushes the descriptions; the one in fill_signe_list only showed the
        ' names.
        list_signe.update_your_target()
        is_downloading.value = False
    End Sub

#End Region

End Class
