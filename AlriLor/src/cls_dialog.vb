Option Strict On
Option Explicit On


Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Partial Public Class cls_dialog
Implements i_dialog, IDisposable

#Region "DÈclaration des dialogues"

    ''' <summary>
    ''' One instance of each dialog is shared by every cls_dialog. Each constructor call replaces
    ''' all sixteen, and every show_ method reuses them, so their state carries over from one call
    ''' to the next.
    ''' </summary>
    Private Shared yes_no As cls_dialog_yes_no
    Private Shared wait As cls_dialog_wait
    Private Shared choice As cls_dialog_choice
    Private Shared numeric As cls_dialog_numeric
    Private Shared info As cls_dialog_info
    Private Shared keyboard As cls_dialog_keyboard
    Private Shared alert As cls_dialog_alert
    Private Shared [date] As cls_dialog_date
    Private Shared hour As cls_dialog_hour
    Private Shared selector As cls_dialog_selector
    Private Shared directory_selector As cls_dialog_directory_selector
    Private Shared file_selector As cls_dialog_file_selector
    Private Shared image_selector As cls_dialog_image_selector
    Private Shared shortcut As cls_dialog_shortcut
    Private Shared sorter As cls_dialog_sorter
    Private Shared image_searcher As cls_dialog_image_searcher

    ''' <summary>
    ''' Used only by show_sound.
    ''' </summary>
    Private main_form As frm_main

    'variable qui indique si la boite de dialogue d'attente est ouverte
    Private dlg_wait_is_open As Boolean = False

    ''' <summary>
    ''' Released in Dispose; nothing in this class starts it.
    ''' </summary>
    Private tim_alert As Threading.Timer

    Private timerDelegate As Threading.TimerCallback = AddressOf tim_Tick
    Private Delegate Sub dlg_alert()
    Private handler As dlg_alert

    Public Sub New(ByVal e_form As frm_main)
        main_form = e_form

        yes_no = New cls_dialog_yes_no
        wait = New cls_dialog_wait
        choice = New cls_dialog_choice
        numeric = New cls_dialog_numeric
        info = New cls_dialog_info
        keyboard = New cls_dialog_keyboard
        alert = New cls_dialog_alert
        [date] = New cls_dialog_date
        hour = New cls_dialog_hour
        selector = New cls_dialog_selector
        directory_selector = New cls_dialog_directory_selector
        file_selector = New cls_dialog_file_selector
        image_selector = New cls_dialog_image_selector
        shortcut = New cls_dialog_shortcut
        sorter = New cls_dialog_sorter
        image_searcher = New cls_dialog_image_searcher
    End Sub

    ''' <summary>
    ''' Registers each shared dialog with the binder under a module name. The open_dialog calls
    ''' below use these names followed by "**". Must run after the constructor, since it passes the
    ''' shared instances.
    ''' </summary>
    Public Sub declare_dialogs()
        ' The parentheses make VB pass the instance by value, so even a ByRef parameter in
        ' add_module cannot replace the shared field.
        cls_binder.add_module("dialog_yes_no", GetType(cls_dialog_yes_no), (yes_no), False)
        cls_binder.add_module("dialog_wait", GetType(cls_dialog_wait), (wait), False)
        cls_binder.add_module("dialog_choice", GetType(cls_dialog_choice), (choice), False)
        cls_binder.add_module("dialog_numeric", GetType(cls_dialog_numeric), (numeric), False)
        cls_binder.add_module("dialog_info", GetType(cls_dialog_info), (info), False)
        cls_binder.add_module("dialog_keyboard", GetType(cls_dialog_keyboard), (keyboard), False)
        cls_binder.add_module("dialog_alert", GetType(cls_dialog_alert), (alert), False)
        cls_binder.add_module("dialog_date", GetType(cls_dialog_date), ([date]), False)
        cls_binder.add_module("dialog_hour", GetType(cls_dialog_hour), (hour), False)
        cls_binder.add_module("dialog_selector", GetType(cls_dialog_selector), (selector), False)
        cls_binder.add_module("dialog_directory_selector", GetType(cls_dialog_directory_selector), (directory_selector), False)
        cls_binder.add_module("dialog_file_selector", GetType(cls_dialog_file_selector), (file_selector), False)
        cls_binder.add_module("dialog_image_selector", GetType(cls_dialog_image_selector), (image_selector), False)
        cls_binder.add_module("dialog_shortcut", GetType(cls_dialog_shortcut), (shortcut), False)
        cls_binder.add_module("dialog_sorter", GetType(cls_dialog_sorter), (sorter), False)
        cls_binder.add_module("dialog_image_searcher", GetType(cls_dialog_image_searcher), (image_searcher), False)
    End Sub

#End Region

#Region "MÈthodes d'ouverture des dialogues"

    'MÈthode d'ouverture de la boite de dialogue yes/no
    'OUT : Boolean -> true si l'utilisateur a sÈlectionner oui
    Public Function show_yes_no(ByVal e_msg As String) As Boolean Implements i_dialog.show_yes_no
        'MÈmorisation du message
        yes_no.message.value = e_msg
        ' Reset before opening. The wait loop below ends only when the dialog sets has_finish to
        ' True, so a True left from the last answer would make it return at once.
        yes_no.has_finish = False
        'Ouverture de la boite de dialogue
        cls_navigator.open_dialog("dialog_yes_no**", Nothing)
        'Attends que l'utilisateur ait terminer
        Do Until yes_no.has_finish = True
            ' DoEvents keeps the UI thread handling input while this method blocks its caller.
            ' Other handlers, including another show_ call, can run inside this loop. There is no
            ' timeout: only the dialog setting has_finish ends it.
            Application.DoEvents()
        Loop
        'Fermeture de la boite de dialogue
        cls_navigator.close_dialog(Nothing, Nothing)
        'Retour de la variable residante 
        Return yes_no.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue d'attente
    'Fonctionne par ouverture fermeture de boite de dialogue afin d'afficher 
    'une boite de dialogue sur un thread secondaire
    'Nécessite la boucle Do Until Loop afin de forcer l'actualisation de l'ÈcÚran
    Public Sub show_wait(ByVal e_msg As String) Implements i_dialog.show_wait
        ' The message is updated even when the dialog is already open, so repeated calls only
        ' change the text.
        wait.message.value = e_msg
        wait.has_finish = False
        'Si la boite de dialogue n'est pas dÈjà ouverte
        If dlg_wait_is_open = False Then
            'On ouvre la boite de dialogue
            cls_navigator.open_dialog("dialog_wait", Nothing)
        Else
            'Sinon on force l'actualisation du dialogue 
            Application.DoEvents()
        End If
        'On mÈmorise l'affichage de la boite de dialogue
        dlg_wait_is_open = True
    End Sub

    'Cette mÈthode permet de fermer la boite de dialogue tamporaire
    Public Sub close_wait() Implements i_dialog.close_wait
        'Si la boite de dialogue n'est pas ouverte, on quitte la methode
        If dlg_wait_is_open = False Then Exit Sub
        ' Reached only while the wait dialog is flagged open. Extra close_wait calls return above
        ' without closing anything.
        cls_navigator.close_dialog(Nothing, Nothing)
        'On mÈmorise que la boite est femrmÈe
        dlg_wait_is_open = False
    End Sub

    'MÈthode d'ouverture de la boite de dialogue  choice
    'IN : e_choices -> Les diffÈrents choix proposÈs
    'OUT : Integer -> l'index du choix sÈlectionner
    Public Function show_choice(ByVal e_msg As String, ByVal e_choices As ArrayList) As Integer Implements i_dialog.show_choice
        choice.has_finish = False
        ' Cleared first so items from a previous call do not stay in the shared list.
        choice.list.clear(Nothing, Nothing)
        Dim ListViewItem As cls_listview_data
        Dim i As Integer
        ' e_choices must not be Nothing, because Count is read without a check. Each item keeps
        ' its position in e_choices as its index.
        For i = 0 To e_choices.Count - 1
            ListViewItem = New cls_listview_data()
            ListViewItem.index = i
            ListViewItem.add_info("list_item_text", e_choices(i))
            choice.list.add_item(ListViewItem, True)
        Next
        'Positionne par dÈfaut sur le premier item
        choice.list.value.selected_index = 0
        choice.message.value = e_msg
        choice.has_finish = False
        'Ouverture de la boite de dialogue
        cls_navigator.open_dialog("dialog_choice**", Nothing)
        'Attends que l'utilisateur ait terminer
        Do Until choice.has_finish = True
            Application.DoEvents()
        Loop
        'Fermeture de la boite de dialogue
        cls_navigator.close_dialog(Nothing, Nothing)
        'Retour de la variable residante 
        Return choice.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue numeric
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message prÈsentÈ ‡ l'utilisateur qui 
    '         l'aidera ‡ faire son choix numÈrique ?
    ' e_min : VALEUR MINIMUM
    '         Quel est chiffre minimum que l'utilisateur
    '         peut rentrÈ ?
    ' e_max : VALEUR MAXIMUM
    '         Quel est chiffre maximum que l'utilisateur
    '         peut rentrÈ ?
    ' e_default_value : VALEUR PAR DEFAUT
    '         Quel chiffre faut-il renseigner par dÈfaut dans
    '         le champs ? 
    ' e_unity : UNITE
    '         Quel unitÈ faut-il rajouter derriËre le chiffre
    'OUT : Integer -> le chiffre saisie par l'utilisateur
    Public Function show_numeric(ByVal e_msg As String, ByVal e_min As Integer, ByVal e_max As Integer, _
                           ByVal e_default_value As Integer, ByVal e_unity As String, ByVal e_step As Integer) As Integer Implements i_dialog.show_numeric
        numeric.message.value = e_msg
        numeric.has_finish = False
        numeric.min.value = e_min
        numeric.max.value = e_max
        numeric.value.value = e_default_value
        numeric.unity.value = e_unity
        ' Position of the default within the range as a percentage. For example, min 10, max 30
        ' and default 15 give (15 - 10) / 20 * 100 = 25. A default outside the range gives a value
        ' below 0 or above 100. e_max must differ from e_min, otherwise the division yields NaN or
        ' infinity and CInt throws OverflowException.
        numeric.purcent_value.value = CInt((e_default_value - e_min) / (e_max - e_min) * 100)
        numeric.step.value = e_step

        cls_navigator.open_dialog("dialog_numeric**", Nothing)

        Do Until numeric.has_finish = True
            Application.DoEvents()
        Loop

        cls_navigator.close_dialog(Nothing, Nothing)

        Return numeric.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue d'information
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est l'information que l'on veut donner
    '         ‡ l'utilisateur ?
    Public Sub show_info(ByVal e_msg As String) Implements i_dialog.show_info
        ' Nothing is returned, but the call still blocks until the dialog sets has_finish.
        info.message.value = e_msg
        info.has_finish = False
        cls_navigator.open_dialog("dialog_info**", Nothing)
        Do Until info.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
    End Sub

    'MÈthode d'ouverture de la boite de dialogue keyboard
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_keyboard(ByVal e_msg As String, ByVal e_default_value As String) As String Implements i_dialog.show_keyboard
        keyboard.message.value = e_msg
        keyboard.has_finish = False
        ' This same property is read back as the result, so it also carries the default into the
        ' dialog.
        keyboard.value.value = e_default_value
        cls_navigator.open_dialog("dialog_keyboard**", Nothing)
        keyboard.has_finish = False
        Do Until keyboard.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        Return keyboard.value.value
    End Function

    'MÈthode d'ouverture de la boite de dialogue date
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    Public Function show_date(ByVal e_msg As String, ByVal e_default_value As Date) As Date Implements i_dialog.show_date
        [date].value.value = e_default_value
        [date].message.value = e_msg
        [date].has_finish = False
        ' Must follow setting value so the list opens on the default date. A default outside the
        ' 100-day window leaves the previous selection in place.
        [date].update_selected_index_from_value()
        cls_navigator.open_dialog("dialog_date**", Nothing)
        [date].has_finish = False
        Do Until [date].has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        ' After cancel this is Nothing, the default Date, not a chosen date.
        Return [date].value.value
    End Function

    'MÈthode d'ouverture de la boite de dialogue date
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    Public Function show_hour(ByVal e_msg As String, ByVal e_default_value As Date) As Date Implements i_dialog.show_hour
        hour.value.value = e_default_value
        hour.message.value = e_msg
        hour.has_finish = False
        ' Must follow setting value so the lists open on the default hour and minute.
        hour.update_selected_index_from_value()
        cls_navigator.open_dialog("dialog_hour**", Nothing)
        hour.has_finish = False
        Do Until hour.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        ' Only Hour and Minute are meaningful. The date part is today, or Date.MinValue after cancel.
        Return hour.value.value
    End Function

    'MÈthode d'ouverture de la boite de dialogue selector
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_selector(ByVal e_msg As String, ByVal e_choices As ArrayList, _
                                    Optional ByVal e_selected_items As ArrayList = Nothing) As ArrayList Implements i_dialog.show_selector
        ' A Nothing list returns Nothing without opening the dialog.
        If IsNothing(e_choices) Then Return Nothing
        selector.has_finish = False
        ' e_selected_items is Nothing when the caller omits it.
        selector.create_list(e_choices, e_selected_items)
        selector.message.value = e_msg
        selector.has_finish = False
        cls_navigator.open_dialog("dialog_selector**", Nothing)
        Do Until selector.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        Return selector.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue selector
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_directory_selector(ByVal e_msg As String) As String Implements i_dialog.show_directory_selector
        directory_selector.message.value = e_msg
        directory_selector.has_finish = False
        cls_navigator.open_dialog("dialog_directory_selector**", Nothing)
        Do Until directory_selector.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        ' An empty string means the dialog was cancelled.
        Return directory_selector.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue selector
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_file_selector(ByVal e_msg As String) As String Implements i_dialog.show_file_selector
        file_selector.message.value = e_msg
        file_selector.has_finish = False
        cls_navigator.open_dialog("dialog_file_selector**", Nothing)
        Do Until file_selector.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        ' An empty string means the dialog was cancelled.
        Return file_selector.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue image_selector
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_image_selector(ByVal e_msg As String) As String Implements i_dialog.show_image_selector
        image_selector.message.value = e_msg
        image_selector.has_finish = False
        cls_navigator.open_dialog("dialog_image_selector**", Nothing)
        Do Until image_selector.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        Return image_selector.return_value
    End Function

    'MÈthode d'ouverture de la boite de dialogue shortcut
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_shortcut(ByVal e_msg As String, ByVal e_default_shortcut As String) As String Implements i_dialog.show_shortcut
        shortcut.message.value = e_msg
        shortcut.has_finish = False
        cls_navigator.open_dialog("dialog_shortcut**", Nothing)
        ' The lists open on the default's modifier (a leading +, ^ or %) and key, else on Aucun and
        ' the first key, not on the previous call's choice.
        Dim l_modifier As Integer = If(e_default_shortcut = "", -1, "+^%".IndexOf(e_default_shortcut.Chars(0)))
        shortcut.list_keys.value.selected_index = 0
        shortcut.list_keys.select_from_criteria("list_item_value=" & e_default_shortcut.Substring(If(l_modifier > -1, 1, 0)), Nothing)
        cls_navigator.execute_screen_function("screen.dialog_shortcut.option.select_index", CStr(l_modifier + 1), "")
        cls_navigator.execute_screen_function("screen.dialog_shortcut.keys.select_index", CStr(shortcut.list_keys.value.selected_index), "")
        Do Until shortcut.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        Return shortcut.return_value
    End Function

    Public Sub show_sound() Implements i_dialog.show_sound
        main_form.show_sound()
    End Sub

    'MÈthode d'ouverture de la boite de dialogue sorter
    'Ces paramËtres sont les suivants :
    ' e_msg : QUESTION
    '         Quel est le message affichÈ ‡ 
    '         l'utilisateur ?
    'OUT : String : Le texte saisi par l'utilisateur
    Public Function show_sorter(ByVal e_msg As String, ByVal e_values As ArrayList) As ArrayList Implements i_dialog.show_sorter
        ' A Nothing list returns Nothing without opening the dialog.
        If IsNothing(e_values) Then Return Nothing
        sorter.has_finish = False
        sorter.create_list(e_values)
        sorter.message.value = e_msg
        sorter.has_finish = False
        cls_navigator.open_dialog("dialog_sorter**", Nothing)
        Do Until sorter.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        Return sorter.return_value
    End Function

    Public Function show_image_searcher(ByVal e_msg As String, ByVal e_keyword As String) As Image Implements i_dialog.show_image_searcher
        image_searcher.has_finish = False
        image_searcher.message.value = e_msg
        image_searcher.has_finish = False
        '******* Affichage de la recherche

        show_wait(DomotixTools.cls_translation.get_translation("presentation", "searching_images"))
        ' The wait dialog stays up while the search runs and is closed before the result dialog
        ' opens.
        image_searcher.search(e_keyword)
        close_wait()
        cls_navigator.open_dialog("dialog_image_searcher**", Nothing)
        Do Until image_searcher.has_finish = True
            Application.DoEvents()
        Loop
        cls_navigator.close_dialog(Nothing, Nothing)
        '******** Téléchargement de l'image
        image_searcher.return_value = Nothing
        ' An empty URL means nothing was picked. Nothing is then returned without a download.
        If image_searcher.return_value_url <> "" Then
            show_wait("Téléchargement de l'image en cours...")
            image_searcher.return_value = DomotixTools.cls_http.instance().get_picture(image_searcher.return_value_url, True)
            close_wait()
            ' A failed download is reported to the user, and Nothing is returned.
            If IsNothing(image_searcher.return_value) Then
                show_info("Impossible de télécharger l'image")
            End If
        End If
        Return image_searcher.return_value
    End Function

#End Region

#Region "Destructeur"

    ''' <summary>
    ''' Keeps the timer from being released twice.
    ''' </summary>
    Private disposedValue As Boolean = False        ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Only the timer is released. The shared dialogs are not disposed here and stay in use.
        If Not Me.disposedValue Then
            If Not IsNothing(tim_alert) Then
                tim_alert.Dispose()
                tim_alert = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Ce code est ajouté par Visual Basic pour permettre l'implémentation correcte du modèle pouvant être supprimé.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Placez le code de nettoyage dans la fonction Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' No finalizer work remains once Dispose has run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
