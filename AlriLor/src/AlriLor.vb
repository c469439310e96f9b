Imports ZalviVo
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties

Public Class cls_dialog_image_selector
    Inherits cls_dialog_base

    Public message As cls_property_string

    Public WithEvents image_selector_explorer As cls_property_explorer

    Public obj_explorer As cls_disk_explorer
    Public return_value As String = ""

    Public Sub New()
        MyBase.New("dialog_image_selector")

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        ' image_selector_explorer is only created in declare_properties, so declare_properties
        ' must already have run when this is called.
        DirectCast(image_selector_explorer, cls_property).declare_methods(e_methods)

        e_methods.add("validate", AddressOf validate, "valider", "chemin de l'image")
        e_methods.add("cancel", AddressOf cancel, "annuler", "Aucun")

    End Sub


    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        ' e_param is taken as the chosen image path.
        return_value = e_param.ToString
        has_finish = True
    End Sub


    Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        ' An empty return_value tells the caller that nothing was chosen.
        return_value = ""
        has_finish = True
    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)

        ' Allowed extensions are separated by semicolons. The root folders are sorted only after
        ' every source has been added.
        obj_explorer = New cls_disk_explorer("jpeg;jpg;img;gif;png;bmp;tiff")
        obj_explorer.add_amovible_drives()
        obj_explorer.add_cdrom()
        obj_explorer.add_desktop()
        obj_explorer.add_my_documents()
        obj_explorer.add_network_drives()
        obj_explorer.add_partitions()
        obj_explorer.root_folders.sort()


        message = New cls_property_string("message", module_name)
        image_selector_explorer = New cls_property_explorer("image_selector_explorer", module_name, obj_explorer)

        e_properties.add(message)
        e_properties.add(image_selector_explorer)

    End Sub

End Class


Public Class cls_dialog_info
    Inherits cls_dialog_base

    Public message As cls_property_string

    Public Sub New()
        MyBase.New("dialog_info")

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        e_methods.add("validate", AddressOf validate, "valider", "Aucun")

    End Sub


    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        has_finish = True
    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)

        message = New cls_property_string("message", module_name)

        e_properties.add(message)

    End Sub

End Class

Public Class cls_dialog_keyboard
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public value As cls_property_string

    Private last_button As String
    Private last_button_pos As Integer
    Private last_button_time As Long

    Dim t_keys As New Hashtable
    Public Sub New()
        MyBase.New("dialog_keyboard")

        ' Each key ends with its own digit, so cycling through a key reaches the digit last. Key
        ' "1" starts with a space.
        t_keys.Add("1", " .,;:/1")
        t_keys.Add("2", "abc2")
        t_keys.Add("3", "def3")
        t_keys.Add("4", "ghi4")
        t_keys.Add("5", "jkl5")
        t_keys.Add("6", "mno6")
        t_keys.Add("7", "pqrs7")
        t_keys.Add("8", "tuv8")
        t_keys.Add("9", "wxyz9")
        t_keys.Add("0", ".?!-@_0")

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        e_methods.add("validate", AddressOf validate, "valider la saisie", "Aucun")
        e_methods.add("cancel", AddressOf cancel, "annuler", "Aucun")

        e_methods.add("do_number", AddressOf do_number, "simuler un chiffre", "nombre")
        e_methods.add("delete", AddressOf delete, "supprime le dernier caractere", "Aucun")
        e_methods.add("add_char", AddressOf add_char, "ajouter une lettre", "lettre à ajouter")
        e_methods.add("paste", AddressOf paste, "Coller le contenu du presse papier", "Aucun")

    End Sub


    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        has_finish = True
    End Sub


    Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Cancel clears the text so the caller sees an empty value. Validate keeps whatever was
        ' typed.
        value.value = ""
        has_finish = True
    End Sub

    Private Sub paste(ByVal e_param As Object, ByVal e_param2 As Object)
        value.value = My.Computer.Clipboard.GetText
    End Sub

    Private Sub do_number(ByVal e_param As Object, ByVal e_param2 As Object)

        If IsNothing(e_param) = True OrElse e_param.ToString = "" Then Exit Sub


        ' Milliseconds since the previous press. On the very first press last_button is still
        ' empty, so the new-character branch runs whatever this value is.
        Dim loc_time As Integer = Environment.TickCount - last_button_time

        ' The time is stored on every press, so the 1000 ms window always counts from the latest
        ' tap, even when the key changed.
        last_button_time = Environment.TickCount


        ' Multi-tap rule: the same key pressed again within 1000 ms cycles through its letters.
        ' For example, pressing "2" three times quickly gives "c", a fourth tap gives "2", and a
        ' fifth wraps back to "a". A different key, or a slower tap, starts a new character.
        If last_button <> "" And loc_time < 1000 Then

            If e_param.ToString = last_button Then

                last_button_pos = last_button_pos + 1
                ' Past the last letter of the key, go back to the first one.
                If last_button_pos > t_keys.Item(e_param).ToString.Length - 1 Then 'si on a atteint la derniere position du tableau

                    last_button_pos = 0
                End If

                ' Removes the character the previous tap of this key produced, so repeated taps
                ' replace one letter instead of appending. This assumes the text still ends with
                ' that character, which is why delete ends the cycle.
                value.value = value.value.Substring(0, value.value.Length - 1)
                value.value &= t_keys.Item(e_param).ToString(last_button_pos)
            Else
                last_button_pos = 0
                value.value &= t_keys.Item(e_param).ToString(last_button_pos)
            End If

        Else
            last_button_pos = 0
            value.value &= t_keys.Item(e_param).ToString(last_button_pos)

        End If


        ' Kept so the next tap can tell whether the same key was pressed again.
        last_button = e_param.ToString

    End Sub

    Private Sub add_char(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Backspace (code 8) goes to delete. Any other text is appended as it is, and e_param must
        ' not be empty.
        If Asc(e_param.ToString) = 8 Then ' back space char
            delete(Nothing, Nothing)
        Else
            value.value &= e_param.ToString
        End If
    End Sub

    Private Sub delete(ByVal e_param As Object, ByVal e_param2 As Object)
        ' With one character or none left, the result is an empty string, so Substring never gets
        ' a negative length.
        If value.value.Length > 1 Then
            value.value = value.value.Substring(0, value.value.Length - 1)
        Else
            value.value = ""
        End If
        last_button = ""
    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)


        message = New cls_property_string("message", module_name)
        value = New cls_property_string("value", module_name)

        e_properties.add(message)
        e_properties.add(value)

    End Sub

End Class

Public Class cls_dialog_numeric
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public min As cls_property_integer
    Public max As cls_property_integer
    Public value As cls_property_integer
    Public purcent_value As cls_property_integer
    Public unity As cls_property_string
    Public [step] As cls_property_integer

    ''' <summary>
    ''' Stays -1 until validate copies the current value.
    ''' </summary>
    Public return_value As Integer = -1


    Public Sub New()
        MyBase.New("dialog_numeric")

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        e_methods.add("validate", AddressOf validate, "valider la sélection", "Aucun")
        e_methods.add("set_purcent_value", AddressOf set_purcent_value, "définir la valeur en %", "%")
        e_methods.add("increase_value", AddressOf increase_value, "augmenter la valeur", "Aucun")
        e_methods.add("decrease_value", AddressOf decrease_value, "diminuer la valeur", "Aucun")
        e_methods.add("add_number", AddressOf add_number, "ajouter un chiffre", "chiffre")
        e_methods.add("delete", AddressOf delete, "supprimer le dernier chiffre", "Aucun")

    End Sub


    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)

        return_value = value.value


        has_finish = True
    End Sub

    Private Sub set_purcent_value(ByVal e_param As Object, ByVal e_param2 As Object)


        ' Maps a percentage into min..max. For example, min 10, max 50 and 25 % gives 10 + 40 *
        ' 0.25 = 20. The / operator divides as Double.
        value.value = min.value + ((max.value - min.value) * (CInt(e_param) / 100))

        purcent_value.value = e_param

    End Sub

    Private Sub increase_value(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The step is applied only while value is still below max.
        If value.value < max.value Then
            value.value = Math.Min(value.value + [step].value, max.value)

        End If

        ' Percentage of the range after the step. For example, min 0, max 200 and value 50 gives
        ' 25.
        purcent_value.value = ((value.value - min.value) / (max.value - min.value)) * 100

    End Sub

    Private Sub decrease_value(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The step is applied only while value is still above min.
        If value.value > min.value Then
            value.value = Math.Max(value.value - [step].value, min.value)

        End If

        purcent_value.value = ((value.value - min.value) / (max.value - min.value)) * 100
    End Sub

    Private Sub add_number(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim loc_nb As String
        Dim loc_asc As Integer

        ' Asc reads only the first character and needs a non-empty string. Code 8 is backspace.
        loc_asc = Asc(e_param.ToString)

        If loc_asc = 8 Then ' back space char
            delete(Nothing, Nothing)
            Exit Sub

        End If

        loc_nb = value.value.ToString

        ' A lone "0" is replaced rather than extended, so typing 7 gives 7 and not 07.
        If loc_nb = "0" Then
            loc_nb = e_param.ToString
        Else

            loc_nb = loc_nb & e_param.ToString
        End If

        ' The new text is kept only if it still parses as a number that fits an Integer. Otherwise
        ' the value is left unchanged.
        If IsNumeric(loc_nb) = True AndAlso Math.Abs(CDbl(loc_nb)) <= Integer.MaxValue Then
            value.value = loc_nb
        End If



    End Sub

    Private Sub delete(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim loc_nb As String

        loc_nb = value.value.ToString

        ' Dropping the last digit turns 123 into 12. A single digit falls back to 0 instead of an
        ' empty value.
        If loc_nb.Length > 1 Then
            loc_nb = loc_nb.Substring(0, loc_nb.Length - 1)

            value.value = loc_nb
        Else
            value.value = 0
        End If

    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)

        message = New cls_property_string("message", module_name)
        min = New cls_property_integer("min", module_name)
        max = New cls_property_integer("max", module_name)
        value = New cls_property_integer("value", module_name)
        unity = New cls_property_string("unity", module_name)
        purcent_value = New cls_property_integer("purcent_value", module_name)
        [step] = New cls_property_integer("step", module_name)

        e_properties.add(message)
        e_properties.add(min)
        e_properties.add(max)
        e_properties.add(value)
        e_properties.add(unity)
        e_properties.add(purcent_value)
        e_properties.add([step])

    End Sub

End Class

Public Class cls_dialog_selector
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public list As cls_property_list

    Public return_value As ArrayList

    Public Sub New()
        MyBase.New("dialog_selector")

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        e_methods.add("validate", AddressOf validate, "valider la sélection", "Aucun")
        e_methods.add("toggle_selected_item", AddressOf toggle_selected_item, "cocher ou decocher l'element courant", "Aucun")
        e_methods.add("select_all", AddressOf select_all, "Tout sélectionner", "Aucun")
        e_methods.add("unselect_all", AddressOf unselect_all, "Tout déselectionner", "Aucun")

    End Sub

    'permet à l'utilisateur de soumettre la liste des objets selectionnés
    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim loc_itm As cls_listview_data

        ' A new list is built on each validate. With nothing checked, the result is an empty list
        ' rather than Nothing.
        return_value = New ArrayList

        For Each loc_itm In list.value

            ' Only items flagged "1" are returned, and their text is returned rather than the
            ' item.
            If loc_itm.t_info.Item("list_item_checked").ToString = "1" Then
                return_value.Add(loc_itm.t_info.Item("list_item_text"))
            End If

        Next

        has_finish = True
    End Sub


    Private Sub select_all(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim loc_itm As cls_listview_data

        For Each loc_itm In list.value

            loc_itm.t_info.Item("list_item_checked") = "1"
        Next

        ' The flags are changed in the data only, so the display is refreshed after the loop.
        list.update_your_target()

    End Sub

    Private Sub unselect_all(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim loc_itm As cls_listview_data

        For Each loc_itm In list.value

            loc_itm.t_info.Item("list_item_checked") = "0"
        Next

        list.update_your_target()

    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)

        message = New cls_property_string("message", module_name)
        list = New cls_property_list("list", module_name)

        e_properties.add(message)
        e_properties.add(list)

    End Sub

    'permet de selectionner ou de désélectionner un élement de la liste
    Private Sub toggle_selected_item(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Only "0" is treated as unchecked. Any other flag becomes "0".
        If list.value.get_current_item().t_info.Item("list_item_checked").ToString = "0" Then
            list.value.get_current_item().t_info.Item("list_item_checked") = "1"
        Else
            list.value.get_current_item().t_info.Item("list_item_checked") = "0"
        End If

        list.update_your_target()
    End Sub


    'setup issue list
    Public Sub create_list(ByVal e_choices As ArrayList, Optional ByVal e_selected_items As ArrayList = Nothing)
        ' on nettoie la liste
        list.clear(Nothing, Nothing)

        'on créé chaque element, et on le coche si il est selectionné
        Dim loc_i As Integer
        Dim loc_itm As cls_listview_data
        Dim loc_select As Boolean

        For loc_i = 0 To e_choices.Count - 1
            loc_itm = New cls_listview_data
            ' index records the position in e_choices.
            loc_itm.index = loc_i

            loc_itm.add_info("list_item_text", e_choices.Item(loc_i))

            'si le parametre "selected_item" est un tableau renseigné...
            loc_select = False
            ' Without e_selected_items, every item starts unchecked.
            If IsNothing(e_selected_items) = False Then


                'si chaque item du tableau de selection est identique à l'issue de la question
                'alors, on sélection la réponse correspondante de la liste
                Dim loc_selected_index As Integer
                For loc_selected_index = 0 To e_selected_items.Count - 1


                    ' Choices are matched by their ToString text. The loop stops at the first
                    ' match, so duplicates in e_selected_items have no further effect.
                    If e_selected_items.Item(loc_selected_index).ToString = e_choices.Item(loc_i).ToString Then
                        loc_select = True
                        Exit For
                    End If
                Next
            End If

            'informons simplement le template de gestion de la liste que cet element est checked
            loc_itm.add_info("list_item_checked", IIf(loc_select = True, "1", "0"))

            list.add_item(loc_itm, True)

        Next
    End Sub
End Class
