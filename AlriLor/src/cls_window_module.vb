Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

''' <summary>
''' Module "window": the main window's full screen, for the skin and the other modules.
''' </summary>
Public Class cls_window_module
    Inherits cls_module

    Private main_form As frm_main

    Public Sub New(ByVal e_form As frm_main)
        MyBase.New("window", "", "")
        main_form = e_form
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("set_fullscreen", AddressOf set_fullscreen, "Passer en plein écran", "Aucun")
        e_methods.add("set_normal", AddressOf set_normal, "Quitter le plein écran", "Aucun")
        e_methods.add("toggle_fullscreen", AddressOf toggle_fullscreen, "Passer en plein écran ou le quitter", "Aucun")
    End Sub

    Public Sub set_fullscreen(ByVal e_param As Object, ByVal e_param2 As Object)
        main_form.set_fullscreen()
    End Sub

    Public Sub set_normal(ByVal e_param As Object, ByVal e_param2 As Object)
        main_form.set_normal()
    End Sub

    Public Sub toggle_fullscreen(ByVal e_param As Object, ByVal e_param2 As Object)
        If main_form.is_fullscreen Then
            main_form.set_normal()
        Else
            main_form.set_fullscreen()
        End If
    End Sub
End Class
