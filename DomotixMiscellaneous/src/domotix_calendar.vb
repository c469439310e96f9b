' Exposes a calendar as bound properties: a 42-day month grid with appointment counts, the
' appointments of one date, and one selected appointment. It also registers named methods that
' move between months and add, edit or delete appointments kept in rdv.xml in the preference
' directory. Navigation only changes current_month and current_year and then rebuilds the grid
' through update_month_list. Every edit reads the appointment number from the hashtable filled by
' set_current_rdv, so an appointment must be made current first. A one-minute timer compares
' notification times with the clock and shows an alert when one is due.
Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports DomotixTools


Public Class domotix_calendar
    Inherits cls_module

    ''' <summary>
    ''' Year and month of the displayed grid. They are changed only by the navigation methods and
    ''' read by update_month_list.
    ''' </summary>
    Private current_year As cls_property_integer
    Private current_month As cls_property_integer
    Private current_month_name As cls_property_string
    Private lst_month As cls_property_list

    ''' <summary>
    ''' Holds the appointments of the single date last passed to update_rdv_list.
    ''' </summary>
    Private lst_rdv As cls_property_list
    Private obj_calendar As cls_calendar_data
    ''' <summary>
    ''' The selected appointment as a Hashtable built by set_current_rdv. Each update method takes
    ''' its "cal_num" entry to know which row to change.
    ''' </summary>
    Private current_rdv As cls_property_hashtable
    ''' <summary>
    ''' Always counts appointments on today's date, not on the displayed month or a selected day, so
    ''' it is refreshed after every add, delete or date change.
    ''' </summary>
    Private current_day_rdv_count As cls_property_integer
    ''' <summary>
    ''' Kept in a field so the timer stays referenced for the module's lifetime.
    ''' </summary>
    Private tim As Threading.Timer

    Public sub new(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.new("domotix_calendar", e_module_directory, e_pref_directory)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        ' Each entry gives the name used to call the method, a delegate taking two Object
        ' arguments, and French texts for the description and the expected parameter. The
        ' parameter arrives in e_param as a date or an appointment number.
        e_methods.add("next_month", AddressOf next_month, "mois suivant", "Aucun")
        e_methods.add("next_year", AddressOf next_year, "année suivant", "Aucun")
        e_methods.add("previous_month", AddressOf previous_month, "mois précédent", "Aucun")
        e_methods.add("previous_year", AddressOf previous_year, "année précédent", "Aucun")
        e_methods.add("add_rdv", AddressOf add_rdv, "Ajouter un rdv", "Date du rdv")
        e_methods.add("update_current_rdv_category", AddressOf update_current_rdv_category, "Modifier la catégorie du rdv  courant", "Aucun")
        e_methods.add("update_current_rdv_date", AddressOf update_current_rdv_date, "Modifier la  date du rdv  courant", "Aucun")
        e_methods.add("update_current_rdv_hour", AddressOf update_current_rdv_hour, "Modifier l'heure du rdv  courant", "Aucun")
        e_methods.add("update_current_rdv_subject", AddressOf update_current_rdv_subject, "Modifier le sujet du rdv  courant", "Aucun")
        e_methods.add("update_current_rdv_notification", AddressOf update_current_rdv_notification, "Activer ou désactier la notification du rdv  courant", "Aucun")
        e_methods.add("update_current_rdv_notification_value", AddressOf update_current_rdv_notification_value, "Définir les unités pour la notification", "Aucun")
        e_methods.add("update_current_rdv_notification_range", AddressOf update_current_rdv_notification_range, "Définir la mesure pour la notification", "Aucun")
        e_methods.add("update_rdv_list", AddressOf update_rdv_list, "met a jour la liste des rdv pour une date", "Date")
        ' AddressOf resolves to the set_current_rdv overload with two Object parameters, because
        ' that is the one matching the delegate signature.
        e_methods.add("set_current_rdv", AddressOf set_current_rdv, "Définit le rdv courant", "Numéro du rdv")
        e_methods.add("delete_day", AddressOf delete_day, "Supprime les rdv pour un jour", "Date du jour")
        e_methods.add("delete_rdv", AddressOf delete_rdv, "Supprime un rdv", "Numéro du rdv")
        e_methods.add("update_month_list", AddressOf update_month_list, "Mettre à jour la liste pour le mois", "Aucun")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        current_year = New cls_property_integer("current_year", module_name)
        current_month = New cls_property_integer("current_month", module_name)
        current_month_name = New cls_property_string("current_month_name", module_name)
        lst_month = New cls_property_list("lst_month", module_name)

        ' The comma-separated text lists the grid's row field names.
        current_rdv = New cls_property_hashtable("current_rdv", module_name, "list_item_rdv_count,list_item_is_holiday,list_item_is_today,list_item_date,list_item_is_current_month,list_item_day")
        lst_rdv = New cls_property_list("lst_rdv", module_name)
        current_day_rdv_count = New cls_property_integer("current_day_rdv_count", module_name)

        e_properties.add(current_year)
        e_properties.add(current_month)
        e_properties.add(current_month_name)
        e_properties.add(lst_month)
        e_properties.add(current_rdv)
        e_properties.add(lst_rdv)
        e_properties.add(current_day_rdv_count)

        ' The calendar starts on today's month. obj_calendar is assigned only in create_objects,
        ' so that method must have run before this one.
        current_year.value = Date.Now.Year
        current_month.value = Date.Now.Month
        current_month_name.value = MonthName(Date.Now.Month)
        current_day_rdv_count.value = obj_calendar.get_date_rdv_count(Date.Now.Date)

        ' Builds the first grid right away, so lst_month already has rows before any navigation
        ' method is called.
        update_month_list(Nothing, Nothing)
    End Sub

    'cette procedure alimente la liste lst_month avec le modele du mois courant
    '(avec les jours des mois voisins pour completer les semaines)
    'elle est utilisée par les methodes next_month, previous_month, next_year, previous_year 
    'qui se contentent de modifier les proprietes current_month et current_year
    private sub update_month_list(ByVal e_param As Object, ByVal e_param2 As Object)
        'on conserve le nom du mois
        current_month_name.value = MonthName(current_month.value)

        'ici, on connait le mois courant. On recupere donc le premier jour du mois
        Dim l_day As New Date(current_year.value, current_month.value, 1)

        'on remonte à lundi 
        If l_day.DayOfWeek = DayOfWeek.Sunday Then
            ' DayOfWeek numbers Sunday as 0, so a Sunday is treated as the last day of the week
            ' and the grid goes back six days to the Monday before.
            l_day = l_day.AddDays(-6)
        Else
            ' Steps back to Monday. For example, if the 1st is a Wednesday (DayOfWeek 3), the date
            ' moves by -3+1 = -2 days to the Monday the 30th or 31st of the previous month.
            l_day = l_day.AddDays(-CInt(l_day.DayOfWeek) + 1)
        End If

        ' The loop below is inclusive, so the grid runs from the starting Monday through the day
        ' 41 days later, giving 42 rows: six whole weeks, enough for a 31-day month from a Sunday.
        Dim l_last_date As Date = l_day.AddDays(41)

        ' Emptied before refilling, so the grid never holds rows from two months.
        lst_month.value.Clear()

        While l_day <= l_last_date
            Dim l_row As New cls_listview_data()
            l_row.add_info("list_item_date", l_day.ToShortDateString)
            l_row.add_info("list_item_day", l_day.Day)

            ' Rows from the neighbouring months that fill out the first and last weeks are flagged
            ' "0", so they can be shown differently from the days of the displayed month.
            If l_day.Month = current_month.value Then
                l_row.add_info("list_item_is_current_month", "1")
            Else
                l_row.add_info("list_item_is_current_month", "0")
            End If

            If l_day = Date.Now.Date Then
                l_row.add_info("list_item_is_today", "1")
            Else
                l_row.add_info("list_item_is_today", "0")
            End If

            If cls_date.is_holiday(l_day) Then
                l_row.add_info("list_item_is_holiday", "1")
            Else
                l_row.add_info("list_item_is_holiday", "0")
            End If

            ' Asks the storage for a count once per cell, so the grid makes 42 lookups each time
            ' it is rebuilt.
            l_row.add_info("list_item_rdv_count", obj_calendar.get_date_rdv_count(l_day))

            l_day = l_day.AddDays(1)

            lst_month.add_item(l_row, False)
        End While

        ' The target is updated once, after all rows have been added. The grid keeps its selected
        ' place, and the current item is the new row there.
        lst_month.update_your_target()
        lst_month.value.selected_index = lst_month.value.selected_index
    End Sub

    ''' <summary>
    ''' Shows one date's appointments, with each category replaced by its translation.
    ''' </summary>
    Private Sub update_rdv_list(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Cleared before the date check, so a non-date parameter leaves the list with no rows
        ' instead of the previous date's rows.
        lst_rdv.clear()

        If Not IsDate(e_param) Then
            Exit Sub
        End If

        Dim l_row As xsd_calendar.tbl_calendarRow
        Dim col_row As ArrayList = obj_calendar.get_rdv_for_date(CDate(e_param))

        For Each l_row In col_row
            Dim l_data As New cls_listview_data()
            ' list_item_num is the value that set_current_rdv and delete_rdv expect as their
            ' parameter.
            l_data.add_info("list_item_num", l_row.cal_num)
            l_data.add_info("list_item_category", cls_translation.get_translation(module_name, l_row.cal_category))
            l_data.add_info("list_item_hour", l_row.cal_heure)
            l_data.add_info("list_item_date", l_row.cal_date)
            l_data.add_info("list_item_subject", l_row.cal_subject)

            lst_rdv.add_item(l_data, False)
        Next

        lst_rdv.update_your_target()
    End Sub

    ''' <summary>
    ''' Rolls over at the year end: month 12 becomes 13, which turns into month 1 of the next year.
    ''' </summary>
    Private Sub next_month(ByVal e_param As Object, ByVal e_param2 As Object)
        current_month.value += 1

        If current_month.value > 12 Then
            current_year.value += 1
            current_month.value = 1
        End If

        update_month_list(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Month 1 becomes 0, which turns into month 12 of the previous year.
    ''' </summary>
    Private Sub previous_month(ByVal e_param As Object, ByVal e_param2 As Object)
        current_month.value -= 1

        If current_month.value < 1 Then
            current_year.value -= 1
            current_month.value = 12
        End If

        update_month_list(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Keeps the month and changes only the year. Month and year are independent fields, so the
    ''' grid always rebuilds from a valid first day of the month.
    ''' </summary>
    Private Sub next_year(ByVal e_param As Object, ByVal e_param2 As Object)
        current_year.value += 1
        update_month_list(Nothing, Nothing)
    End Sub

    Private Sub previous_year(ByVal e_param As Object, ByVal e_param2 As Object)
        current_year.value -= 1
        update_month_list(Nothing, Nothing)
    End Sub

    Public Overrides Sub create_objects()
        ' pref_directory is joined directly to the file name, so it must already end with a path
        ' separator.
        Dim l_file_name As String = pref_directory & "rdv.xml"
        obj_calendar = New cls_calendar_data(l_file_name)
        ' The first tick comes 60000 ms after creation and then every 60000 ms after that.
        ' System.Threading.Timer runs tim_Tick on a thread-pool thread, not on the caller's
        ' thread.
        tim = New Threading.Timer(AddressOf tim_Tick, Nothing, 60000, 60000)
    End Sub

    ''' <summary>
    ''' Creates an appointment on the given date with default values: hour "00:00", an empty subject
    ''' and category "misc". It is saved at once and made current, so the update methods can then
    ''' fill in its details.
    ''' </summary>
    Private Sub add_rdv(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsDate(e_param) Then
            Exit Sub
        End If

        Dim l_calendar_row As xsd_calendar.tbl_calendarRow = obj_calendar.tbl_calendar.Newtbl_calendarRow()

        l_calendar_row.cal_date = CDate(e_param)
        l_calendar_row.cal_heure = "00:00"
        l_calendar_row.cal_subject = ""
        l_calendar_row.cal_category = "misc"

        obj_calendar.tbl_calendar.Rows.Add(l_calendar_row)
        obj_calendar.save()
        set_current_rdv(l_calendar_row)
        ' The new appointment may fall on today, so the today count is refreshed. The grid is then
        ' rebuilt so the day cell shows its new count.
        current_day_rdv_count.value = obj_calendar.get_date_rdv_count(Date.Now.Date)
        update_month_list(Nothing, Nothing)
    End Sub

    Private Sub update_current_rdv_date(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Depends on set_current_rdv having filled current_rdv. Otherwise the "cal_num" entry is
        ' missing.
        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        Dim l_date As Date = Convert.ToDateTime(current_rdv.value.Item("cal_date"))

        l_date = cls_binder.dialog_manager.show_date(cls_translation.get_translation(module_name, "set_rdv_date"), l_date)

        ' The code takes a returned Date.MinValue as a cancelled dialog and leaves the appointment
        ' unchanged.
        If l_date = Date.MinValue Then Exit Sub

        Dim l_calendar_row As xsd_calendar.tbl_calendarRow = obj_calendar.update_rdv_date(l_rdv_num, l_date)
        set_current_rdv(l_calendar_row)
        ' Moving the appointment to or from today changes the today count.
        current_day_rdv_count.value = obj_calendar.get_date_rdv_count(Date.Now.Date)
    End Sub

    Private Sub update_current_rdv_hour(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        ' "cal_hour" holds the stored text such as "14:30", which Convert.ToDateTime reads as a
        ' time of day.
        Dim l_hour As Date = Convert.ToDateTime(current_rdv.value.Item("cal_hour"))

        l_hour = cls_binder.dialog_manager.show_hour(cls_translation.get_translation(module_name, "set_rdv_hour"), l_hour)

        If l_hour = Date.MinValue Then Exit Sub

        Dim l_calendar_row As xsd_calendar.tbl_calendarRow = obj_calendar.update_rdv_hour(l_rdv_num, l_hour)
        set_current_rdv(l_calendar_row)
    End Sub

    Private Sub update_current_rdv_category(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        Dim l_category As String = current_rdv.value.Item("cal_category").ToString()
        Dim l_calendar_row As xsd_calendar.tbl_calendarRow
        Dim l_selected_category_index As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation(module_name, "set_rdv_category"), obj_calendar.category_list)

        ' An index of -1 is taken as no choice made. Otherwise the chosen position indexes the
        ' same category_list that was shown, and that item's code is what gets stored.
        If l_selected_category_index = -1 Then Exit Sub

        l_calendar_row = obj_calendar.update_rdv_category(l_rdv_num, CType(obj_calendar.category_list(l_selected_category_index), cls_category).code)
        set_current_rdv(l_calendar_row)
    End Sub

    Private Sub update_current_rdv_subject(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        Dim l_subject As String = current_rdv.value.Item("cal_subject").ToString()

        l_subject = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation(module_name, "set_rdv_subject"), l_subject)

        ' An empty result stops the method, so this path cannot set a subject to empty text.
        If l_subject = "" Then Exit Sub

        Dim l_calendar_row As xsd_calendar.tbl_calendarRow = obj_calendar.update_rdv_subject(l_rdv_num, l_subject)
        set_current_rdv(l_calendar_row)
    End Sub

    Private Sub update_current_rdv_notification(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        ' Only the appointment number is passed, and obj_calendar works out the new notification
        ' state. The returned row then becomes the current one again.
        Dim l_calendar_row As xsd_calendar.tbl_calendarRow = obj_calendar.update_rdv_notification(l_rdv_num)
        set_current_rdv(l_calendar_row)
    End Sub

    Private Sub update_current_rdv_notification_value(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        Dim l_calendar_row As xsd_calendar.tbl_calendarRow
        Dim l_value As Integer = CInt(current_rdv.value.Item("cal_notification_value"))

        l_value = cls_binder.dialog_manager.show_numeric(cls_translation.get_translation(module_name, "set_notification_value"), 1, 60, l_value, "", 1)
        ' The number from the dialog is stored as the amount of the unit chosen by
        ' update_current_rdv_notification_range.
        l_calendar_row = obj_calendar.update_rdv_notification_value(l_rdv_num, l_value)
        set_current_rdv(l_calendar_row)
    End Sub

    Private Sub update_current_rdv_notification_range(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_col_range As New ArrayList()
        ' The codes "min", "hour" and "day" are the same ones tim_Tick matches when it works out
        ' the alert time. The dialog shows only their translations.
        l_col_range.Add(New cls_range("min", cls_translation.get_translation(module_name, "min")))
        l_col_range.Add(New cls_range("hour", cls_translation.get_translation(module_name, "hour")))
        l_col_range.Add(New cls_range("day", cls_translation.get_translation(module_name, "day")))


        Dim l_rdv_num As Integer = CInt(current_rdv.value.Item("cal_num"))
        Dim l_selected_notification_range As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation(module_name, "set_notification_range"), l_col_range)

        ' Any index of -1 or below leaves the range unchanged.
        If l_selected_notification_range > -1 Then
            Dim l_calendar_row As xsd_calendar.tbl_calendarRow = obj_calendar.update_rdv_notification_range(l_rdv_num, CType(l_col_range(l_selected_notification_range), cls_range).code)
            set_current_rdv(l_calendar_row)
        End If
    End Sub

    Private Sub set_current_rdv(ByRef e_row As xsd_calendar.tbl_calendarRow)
        ' A fresh Hashtable replaces the old one, so no entries from a previously selected
        ' appointment remain.
        current_rdv.value = New Hashtable()

        current_rdv.value.Clear()
        ' cal_num is stored as is because the update methods convert it back with CInt. Category
        ' and notification range are stored as translated text, which is meant for display.
        current_rdv.value.Add("cal_num", e_row.cal_num)
        current_rdv.value.Add("cal_date", e_row.cal_date.ToShortDateString)
        current_rdv.value.Add("cal_category", cls_translation.get_translation(module_name, e_row.cal_category))
        current_rdv.value.Add("cal_subject", e_row.cal_subject)
        current_rdv.value.Add("cal_hour", e_row.cal_heure)
        ' Booleans become "1" or "0", the same flag convention the month grid uses.
        current_rdv.value.Add("cal_notification_enabled", IIf(e_row.cal_notification_enabled, "1", "0"))
        current_rdv.value.Add("cal_notification_range", cls_translation.get_translation(module_name, e_row.cal_notification_range))
        current_rdv.value.Add("cal_notification_value", e_row.cal_notification_value)
        current_rdv.value.Add("cal_notified", IIf(e_row.cal_notified, "1", "0"))

        current_rdv.update_your_target()
    End Sub

    Private Sub set_current_rdv(ByVal e_param As Object, ByVal e_param2 As Object)
        ' A non-numeric parameter is logged as an error and leaves the current appointment
        ' unchanged.
        If Not IsNumeric(e_param) Then
            cls_log.log(cls_log.enum_log_criticity.error, "la méthode set_current_rdv doit etre appelé avec le numéro du rdv")
            Exit Sub
        End If

        set_current_rdv(obj_calendar.get_rdv_from_num(CInt(e_param)))
    End Sub

    Private Sub delete_rdv(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then
            cls_log.log(cls_log.enum_log_criticity.error, "La méthode delete_rdv attend un parameter de type numéric")
            Exit Sub
        End If

        Dim l_num As Integer = CInt(e_param)
        ' After deletion, both the today count and the grid are refreshed because the removed
        ' appointment may have been on today or on a visible day.
        obj_calendar.delete_from_num(l_num)
        current_day_rdv_count.value = obj_calendar.get_date_rdv_count(Date.Now.Date)
        update_month_list(Nothing, Nothing)
    End Sub

    Private Sub delete_day(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsDate(e_param) Then
            cls_log.log(cls_log.enum_log_criticity.error, "La méthode delete_day attend un parameter de type date")
            Exit Sub
        End If

        Dim l_date As Date = CDate(e_param)
        ' The stored appointments are removed only when the user confirms. On "no", nothing
        ' changes.
        If cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation(module_name, "confirm_delete_day")) Then
            obj_calendar.delete_from_date(l_date)
            current_day_rdv_count.value = obj_calendar.get_date_rdv_count(Date.Now.Date)
            update_month_list(Nothing, Nothing)
        End If
    End Sub

    Private Sub tim_Tick(ByVal state As Object)
        Dim l_calendar_row As xsd_calendar.tbl_calendarRow
        Dim l_col_rdv As ArrayList = obj_calendar.get_rdv_with_notification()

        For Each l_calendar_row In l_col_rdv
            ' Combines the appointment's date with its "HH:MM" hour text split on the colon. For
            ' example, date the 10th with "14:30" gives 14:30:00 on the 10th.
            Dim l_date As New Date(l_calendar_row.cal_date.Year, l_calendar_row.cal_date.Month, l_calendar_row.cal_date.Day, CInt(l_calendar_row.cal_heure.Split(":"c)(0)), CInt(l_calendar_row.cal_heure.Split(":"c)(1)), 0)

            ' Moves the moment back by the lead time. With range "hour" and value 2, 14:30 becomes
            ' 12:30, so the alert is due from then on. Any other range code leaves the moment at
            ' the appointment time.
            Select Case l_calendar_row.cal_notification_range
                Case "min"
                    l_date = l_date.AddMinutes(-l_calendar_row.cal_notification_value)
                Case "hour"
                    l_date = l_date.AddHours(-l_calendar_row.cal_notification_value)
                Case "day"
                    l_date = l_date.AddDays(-l_calendar_row.cal_notification_value)
            End Select

            If l_date < Date.Now Then
                ' Marked first: the next tick comes while the alert waits for the user.
                obj_calendar.set_notified_rdv(l_calendar_row.cal_num)
                ' The translation receives the date, hour and subject as arguments for the alert
                ' text.
                cls_binder.dialog_manager.show_info(cls_translation.get_translation(module_name, "alert_notification", l_calendar_row.cal_date.ToShortDateString, l_calendar_row.cal_heure, l_calendar_row.cal_subject))
            End If
        Next
    End Sub

End Class
