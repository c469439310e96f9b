Imports System.Globalization
Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The calendar plug-in (DomotixMiscellaneous domotix_calendar), under a dd/MM culture and a MM/dd one.
''' </summary>
Public Class apps_calendar_tests
    Implements IDisposable

    Private dialog As test_dialog
    Private culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        dialog = apps_env.init("domotix_calendar")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = culture
        dialog.Dispose()
    End Sub

    Private Function int_value(ByVal e_name As String) As Integer
        Return CType(apps_env.prop("domotix_calendar", e_name), cls_property_integer).value
    End Function

    Private Function rdv() As Hashtable
        Return CType(apps_env.prop("domotix_calendar", "current_rdv"), cls_property_hashtable).value
    End Function

    Private Function day_row(ByVal e_day As Date) As Hashtable
        For Each l_row As cls_listview_data In CType(apps_env.prop("domotix_calendar", "lst_month"), cls_property_list).value
            If CStr(l_row.t_info("list_item_date")) = e_day.ToShortDateString Then Return l_row.t_info
        Next
        Return Nothing
    End Function

    <Theory>
    <InlineData("fr-FR")>
    <InlineData("en-US")>
    Public Sub month_view_moves_by_month_and_year_and_flags_each_day(ByVal e_culture As String)
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(e_culture)
        While int_value("current_month") <> 4
            cls_binder.execute("domotix_calendar.next_month", Nothing, Nothing)
        End While
        cls_binder.execute("domotix_calendar.next_year", Nothing, Nothing)
        cls_binder.execute("domotix_calendar.next_month", Nothing, Nothing)
        Dim l_may As New Date(int_value("current_year"), 5, 1)
        cls_binder.execute("domotix_calendar.add_rdv", l_may.AddDays(2).ToShortDateString, Nothing)

        Dim l_days As col_listview_data = CType(apps_env.prop("domotix_calendar", "lst_month"), cls_property_list).value
        Assert.Equal(42, l_days.Count)
        Assert.Equal(DayOfWeek.Monday, CDate(l_days(0).t_info("list_item_date")).DayOfWeek)
        Assert.Equal("1", day_row(l_may)("list_item_is_current_month"))
        Assert.Equal("1", day_row(l_may)("list_item_is_holiday"))
        Assert.Equal("0", day_row(l_may.AddDays(1))("list_item_is_holiday"))
        Assert.Equal("0", l_days(41).t_info("list_item_is_current_month"))
        Assert.True(CInt(day_row(l_may.AddDays(2))("list_item_rdv_count")) >= 1)

        cls_binder.execute("domotix_calendar.previous_year", Nothing, Nothing)
        cls_binder.execute("domotix_calendar.previous_month", Nothing, Nothing)
        Assert.Equal(4, int_value("current_month"))
        Assert.Equal(l_may.Year - 1, int_value("current_year"))
        While int_value("current_year") * 12 + int_value("current_month") > Date.Today.Year * 12 + Date.Today.Month
            cls_binder.execute("domotix_calendar.previous_month", Nothing, Nothing)
        End While
        Assert.Equal("1", day_row(Date.Today)("list_item_is_today"))
        While New Date(int_value("current_year"), int_value("current_month"), 1).DayOfWeek <> DayOfWeek.Sunday OrElse Date.DaysInMonth(int_value("current_year"), int_value("current_month")) <> 31
            cls_binder.execute("domotix_calendar.next_month", Nothing, Nothing)
        End While
        Assert.Equal("1", day_row(New Date(int_value("current_year"), int_value("current_month"), 31))("list_item_is_current_month"))
    End Sub

    <Fact>
    Public Sub appointment_is_edited_kept_across_a_restart_and_deleted()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim l_day As Date = Date.Today.AddDays(40)
        For Each l_answer As Object In New Object() {"Dentiste", l_day, New Date(2000, 1, 1, 14, 30, 0), 4, 15, 1}
            dialog.answers.Enqueue(l_answer)
        Next
        cls_binder.execute("domotix_calendar.add_rdv", Date.Today.ToShortDateString, Nothing)
        For Each l_method As String In New String() {"subject", "date", "hour", "category", "notification", "notification_value", "notification_range"}
            cls_binder.execute("domotix_calendar.update_current_rdv_" & l_method, Nothing, Nothing)
        Next
        Dim l_num As Object = rdv()("cal_num")
        cls_binder.execute("domotix_calendar.add_rdv", l_day.ToShortDateString, Nothing)

        test_env.restart("domotix_calendar")
        cls_binder.execute("domotix_calendar.set_current_rdv", l_num, Nothing)
        Assert.Equal("Dentiste", rdv()("cal_subject"))
        Assert.Equal(l_day.ToShortDateString, rdv()("cal_date"))
        Assert.Equal("14:30", rdv()("cal_hour"))
        Assert.Equal("Famille", rdv()("cal_category"))
        Assert.Equal("1", rdv()("cal_notification_enabled"))
        Assert.Equal(15L, rdv()("cal_notification_value"))
        Assert.Equal("heures", rdv()("cal_notification_range"))
        cls_binder.execute("domotix_calendar.add_rdv", l_day.ToShortDateString, Nothing)
        Assert.Equal(3, rdv_count(l_day))
        Assert.Contains("Famille", CType(apps_env.prop("domotix_calendar", "lst_rdv"), cls_property_list).value.Cast(Of cls_listview_data).Select(Function(d) CStr(d.t_info("list_item_category"))))
        While IsNothing(day_row(l_day))
            cls_binder.execute("domotix_calendar.next_month", Nothing, Nothing)
        End While
        Dim l_month As cls_property_list = CType(apps_env.prop("domotix_calendar", "lst_month"), cls_property_list)
        l_month.value.selected_index = l_month.value.Cast(Of cls_listview_data).First(Function(d) d.t_info("list_item_date") = l_day.ToShortDateString).index

        cls_binder.execute("domotix_calendar.delete_rdv", l_num, Nothing)
        Assert.Equal(2, rdv_count(l_day))
        Assert.Equal(2, CInt(day_row(l_day)("list_item_rdv_count")))
        dialog.answers.Enqueue(False)
        dialog.answers.Enqueue(True)
        cls_binder.execute("domotix_calendar.delete_day", l_day.ToShortDateString, Nothing)
        Assert.Equal(2, rdv_count(l_day))
        cls_binder.execute("domotix_calendar.delete_day", l_day.ToShortDateString, Nothing)
        Assert.Equal(0, rdv_count(l_day))
        Assert.Equal(0, CInt(day_row(l_day)("list_item_rdv_count")))
        Assert.Equal(l_day.ToShortDateString, l_month.current_item.value("list_item_date"))

        cls_binder.execute("domotix_calendar.add_rdv", l_day.ToShortDateString, Nothing)
        Dim l_file As String = Path.Combine(Application.StartupPath, "pref/domotix_calendar/rdv.xml")
        Dim l_text As String = File.ReadAllText(l_file)
        File.WriteAllText(l_file, l_text.Substring(0, l_text.Length - 20))
        test_env.restart("domotix_calendar")
        cls_binder.execute("domotix_calendar.update_rdv_list", l_day.ToShortDateString, Nothing)
        Assert.Equal(l_text.Substring(0, l_text.Length - 20), File.ReadAllText(l_file))
        File.WriteAllText(l_file, l_text)
        test_env.restart("domotix_calendar")
    End Sub

    Private Function rdv_count(ByVal e_day As Date) As Integer
        cls_binder.execute("domotix_calendar.update_rdv_list", e_day.ToShortDateString, Nothing)
        Return CType(apps_env.prop("domotix_calendar", "lst_rdv"), cls_property_list).value.Count
    End Function

    <Fact>
    Public Sub reminder_shows_once_when_its_time_comes()
        Dim l_hour As Date = Date.Now.AddMinutes(5)
        If l_hour.Date <> Date.Today Then Exit Sub
        For Each l_answer As Object In New Object() {"Appeler Paul", l_hour, 10}
            dialog.answers.Enqueue(l_answer)
        Next
        cls_binder.execute("domotix_calendar.add_rdv", Date.Today.ToShortDateString, Nothing)
        For Each l_method As String In New String() {"subject", "hour", "notification", "notification_value"}
            cls_binder.execute("domotix_calendar.update_current_rdv_" & l_method, Nothing, Nothing)
        Next

        Dim l_timer As Threading.Timer = CType(test_env.field(cls_binder.h_modules.get_item_by_name("domotix_calendar").objet, "tim"), Threading.Timer)
        Dim l_text As String = "Rappel : le " & Date.Today.ToShortDateString & " à " & l_hour.ToString("HH:mm") & " : Appeler Paul"
        l_timer.Change(0, 60000)
        Assert.True(test_env.wait_for(Function() dialog.infos.Contains(l_text)))
        l_timer.Change(0, 60000)
        Threading.Thread.Sleep(500)
        Assert.Single(dialog.infos, l_text)
    End Sub

End Class
