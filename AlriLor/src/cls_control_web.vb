Imports PeldaVan
Imports ZalviVo
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties
Imports DomotixTools

''' <summary>
''' Hosts a PeldaVan.ctrl_web. Each bound value is a cls_web_data page to open, and url,
''' title and status_text follow the browser.
''' </summary>
Public Class cls_control_web
    Inherits cls_control_windows

    Public url As cls_property_string
    Public title As cls_property_string
    Public status_text As cls_property_string

    Private WithEvents ctrl_web As PeldaVan.ctrl_web
    Private current_page As cls_web_data

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)

        MyBase.New(e_parent_name, e_name, e_screen)
        If IsNothing(ctrl_web) Then
            ctrl_web = New PeldaVan.ctrl_web
        End If
        ' These two events are wired by hand. The popup confirmation is wired through the Handles
        ' clause.
        AddHandler ctrl_web.evt_page_has_change, AddressOf ctrl_web_evt_page_has_change
        AddHandler ctrl_web.evt_status_text_change, AddressOf ctrl_web_evt_status_text_change
    End Sub

    Public Overrides Function get_control() As System.Windows.Forms.Control
        Return ctrl_web
    End Function

    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("screen." & parent_name & "." & Me.name & ".goto", AddressOf [goto], "Aller à l'url spécifiée", "url")
        e_methods.add("screen." & parent_name & "." & Me.name & ".back", AddressOf back, "page précédente", "Aucun")
        e_methods.add("screen." & parent_name & "." & Me.name & ".forward", AddressOf forward, "page suivante", "Aucun")
        e_methods.add("screen." & parent_name & "." & Me.name & ".write", AddressOf write, "écrire dans le champs sélectionné", "Aucun")
        e_methods.add("screen." & parent_name & "." & Me.name & ".scroll_up", AddressOf scroll_up, "défilement vers le haut", "Aucun")
        e_methods.add("screen." & parent_name & "." & Me.name & ".scroll_down", AddressOf scroll_down, "défilement vers le bas", "Aucun")
        e_methods.add("screen." & parent_name & "." & Me.name & ".click_center", AddressOf click_center, "clic au milieu de l'écran", "Aucun")
    End Sub

    Public Sub click_center(ByVal e_param As Object, ByVal e_param2 As Object)
        ctrl_web.click_center()
    End Sub

    Public Sub [goto](ByVal e_param As Object, ByVal e_param2 As Object)
        ' e_param carries the URL and must not be Nothing.
        ctrl_web.[goto](e_param.ToString)
    End Sub

    Public Sub back(ByVal e_param As Object, ByVal e_param2 As Object)
        ctrl_web.back()
    End Sub

    Public Sub forward(ByVal e_param As Object, ByVal e_param2 As Object)
        ctrl_web.forward()
    End Sub

    Public Sub write(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Asks for text on the on-screen keyboard, starting empty, then writes it into the field
        ' that has focus in the page.
        Dim str_txt As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("presentation", "write_text"), "")
        ctrl_web.write(str_txt)
    End Sub

    Public Sub scroll_up(ByVal e_param As Object, ByVal e_param2 As Object)
        ctrl_web.scroll_up()
    End Sub

    Public Sub scroll_down(ByVal e_param As Object, ByVal e_param2 As Object)
        ctrl_web.scroll_down()
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        url = New cls_property_string("url", "screen." & parent_name & "." & name)
        e_properties.add(url)
        title = New cls_property_string("title", "screen." & parent_name & "." & name)
        e_properties.add(title)
        status_text = New cls_property_string("status_text", "screen." & parent_name & "." & name)
        e_properties.add(status_text)
    End Sub

    Private Sub ctrl_web_evt_page_has_change(ByVal e_url As String)
        ' url and title always follow the browser. The page object is only updated after a bound
        ' page has arrived.
        url.value = ctrl_web.get_current_url()
        title.value = ctrl_web.get_current_page_title()

        If Not IsNothing(current_page) Then
            current_page.url = url.value
            current_page.title = title.value
        End If
    End Sub

    Private Sub ctrl_web_evt_status_text_change(ByVal e_msg As String)
        status_text.value = e_msg
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        ' The bound value must be a cls_web_data. Every update navigates, even when the URL is
        ' unchanged.
        current_page = CType(e_value, cls_web_data)

        ctrl_web.[goto](current_page.url)
    End Sub

    ''' <summary>
    ''' Shared handler. The yes/no answer decides whether navigation to the new window goes ahead.
    ''' </summary>
    Private Shared Sub ctrl_web_evt_confirm_open_popup(ByRef e_result As Boolean) Handles ctrl_web.evt_confirm_open_popup
        e_result = cls_binder.dialog_manager.show_yes_no("Le navigateur essaye d'ouvrir une nouvelle fenetre. Souhaitez vous naviguer vers cette nouvelle page ?")
    End Sub

    Public Overrides Function get_xml_name() As String
        Return "web_ctrl"
    End Function

    Public Overrides Sub do_ok()

    End Sub
End Class
