' Keeps a calendar of appointments in the typed data set it inherits, stored as an XML file that
' is loaded when the object is built and rewritten in full after every change. Rows are found with
' tbl_calendar.Select filter strings, either by cal_num or by day, and days are written through
' date_literal so the filter reads the same in every culture. Each update method finds one row by
' number, changes one column and then calls save. Updates to date, hour or notification settings
' also clear cal_notified. get_rdv_with_notification lists the appointments still to announce, and
' set_notified_rdv marks one as announced. cls_category and cls_range pair a code with a display
' name.
Imports System
Imports System.IO
Imports ZalviVo
Imports DomotixTools
Public Class cls_calendar_data
    Inherits xsd_calendar
    ''' <summary>
    ''' Filled only by fill_category_list with six fixed entries; the code is what is stored on a
    ''' row and the name is the translated label.
    ''' </summary>
    Public category_list As ArrayList

    Public xml_path As String
    Public Sub New(ByVal e_xml_path As String)
        Me.xml_path = e_xml_path
        ' Starts True so that an absent file counts as read and the save below creates it.
        Dim l_read As Boolean = True
        'si le fichier xml contien les données de config... on les charge
        If File.Exists(e_xml_path) Then
            Try
                Me.ReadXml(xml_path)
            Catch ex As Exception
                l_read = False
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lire le fichier données de claendrier: " & ex.Message)
            End Try
        End If
        ' A missing file is created here; a file that could not be read is left as it is, so its
        ' appointments are not overwritten by what little was read.
        If l_read Then save()
        'remplit le tableau des catégories
        fill_category_list()
    End Sub
    ''' <summary>
    ''' Builds a new list on each call, so calling it again picks up the current translations.
    ''' </summary>
    Public Sub fill_category_list()
        Me.category_list = New ArrayList
        Me.category_list.Add(New cls_category("professional", cls_translation.get_translation("domotix_calendar", "professional")))
        Me.category_list.Add(New cls_category("anniversary", cls_translation.get_translation("domotix_calendar", "anniversary")))
        ' The code "house" takes its label from the translation key "maison", not from a key named
        ' after the code.
        Me.category_list.Add(New cls_category("house", cls_translation.get_translation("domotix_calendar", "maison")))
        Me.category_list.Add(New cls_category("friends", cls_translation.get_translation("domotix_calendar", "friends")))
        Me.category_list.Add(New cls_category("family", cls_translation.get_translation("domotix_calendar", "family")))
        Me.category_list.Add(New cls_category("misc", cls_translation.get_translation("domotix_calendar", "misc")))
    End Sub
    Public Function get_rdv_for_date(ByVal e_date As DateTime) As ArrayList
        'on récupere tous les rdv du jour concerné
        Dim l_date_filter As String
        ' The filter holds the date as an invariant #MM/dd/yyyy# literal, and the time of day in
        ' e_date is dropped, so every appointment on that day matches.
        l_date_filter = "cal_date = " & date_literal(e_date)
        Dim r_row As xsd_calendar.tbl_calendarRow
        Dim r_rows() As System.Data.DataRow

        Dim ra_rdv As New ArrayList
        ' Select returns a new array, empty when the day has no appointments, so the caller then
        ' gets an empty list rather than Nothing.
        r_rows = Me.tbl_calendar.Select(l_date_filter)
        For Each r_row In r_rows
            ra_rdv.Add(r_row)
        Next
        Return ra_rdv
    End Function
    ''' <summary>
    ''' Uses the same day filter as get_rdv_for_date but only returns how many rows match.
    ''' </summary>
    Public Function get_date_rdv_count(ByVal e_date As DateTime) As Integer
        'on récupere tous les rdv du jour concerné
        Dim l_date_filter As String
        l_date_filter = "cal_date = " & date_literal(e_date)
        Dim r_rows() As System.Data.DataRow
        r_rows = Me.tbl_calendar.Select(l_date_filter)
        Return r_rows.Length
    End Function
    ''' <summary>
    ''' A date as a filter literal, the same in every culture.
    ''' </summary>
    Private Shared Function date_literal(ByVal e_date As DateTime) As String
        ' The fixed pattern and invariant culture put the month first: the 5th of March gives
        ' #03/05/yyyy# with a four-digit year, where a French culture would give 05/03.
        Return "#" & e_date.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"
    End Function
    Public Sub save()
        ' Marks every row as unchanged and drops deleted rows before the table is written, so the
        ' file always holds the whole current table and replaces the previous one.
        Me.AcceptChanges()
        Me.WriteXml(Me.xml_path)
    End Sub
    Public Function update_rdv_date(ByVal e_cal_num As Integer, ByVal e_cal_date As DateTime) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            ' Takes the first row with that number; when none matches, indexing the empty array
            ' throws and the failure is logged.
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Only the day is kept, so a new date given with a time of 14:30 is stored as midnight and
        ' still matches the equality filters built by date_literal.
        r_row.cal_date = e_cal_date.Date
        ' Clearing the flag lets get_rdv_with_notification return this appointment again for its
        ' new date.
        r_row.cal_notified = False
        Me.save()
        Return r_row
    End Function
    Public Function update_rdv_hour(ByVal e_cal_num As Integer, ByVal e_cal_hour As DateTime) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Only the time is kept, as "HH:mm" in cal_heure; the date part of e_cal_hour is ignored
        ' because the date is stored in cal_date.
        r_row.cal_heure = e_cal_hour.ToString("HH:mm")
        r_row.cal_notified = False
        Me.save()
        Return r_row
    End Function
    Public Function update_rdv_category(ByVal e_cal_num As Integer, ByVal e_cal_cat As String) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Category and subject changes do not touch cal_notified, so an appointment already
        ' announced stays announced.
        r_row.cal_category = e_cal_cat
        Me.save()
        Return r_row
    End Function
    Public Function update_rdv_subject(ByVal e_cal_num As Integer, ByVal e_cal_subject As String) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        r_row.cal_subject = e_cal_subject
        Me.save()
        Return r_row
    End Function

    Public Function update_rdv_notification(ByVal e_cal_num As Integer) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Toggles the flag instead of setting it, so two calls in a row bring back the original
        ' state.
        r_row.cal_notification_enabled = Not r_row.cal_notification_enabled
        r_row.cal_notified = False
        Me.save()
        Return r_row
    End Function
    Public Function update_rdv_notification_value(ByVal e_cal_num As Integer, ByVal e_value As Integer) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Stored as given; this class only reads the value back through the row.
        r_row.cal_notification_value = e_value
        r_row.cal_notified = False
        Me.save()
        Return r_row
    End Function
    Public Function update_rdv_notification_range(ByVal e_cal_num As Integer, ByVal e_value As String) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Stored as given; this class only reads the value back through the row.
        r_row.cal_notification_range = e_value
        r_row.cal_notified = False
        Me.save()
        Return r_row
    End Function
    ''' <summary>
    ''' Unlike the update methods, this lookup changes nothing and does not save.
    ''' </summary>
    Public Function get_rdv_from_num(ByVal e_cal_num As Integer) As xsd_calendar.tbl_calendarRow
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        Return (r_row)
    End Function
    Public Sub delete_from_num(ByVal e_cal_num As Integer)
        Dim l_cal_filter As String
        ' Matches every row carrying this number, so duplicate numbers are all removed.
        l_cal_filter = "cal_num = " & e_cal_num
        Dim r_row As xsd_calendar.tbl_calendarRow
        Dim r_rows() As System.Data.DataRow
        r_rows = Me.tbl_calendar.Select(l_cal_filter)
        'on les supprime 
        For Each r_row In r_rows
            ' The loop walks the array returned by Select, so removing rows from the table does
            ' not disturb the enumeration.
            Me.tbl_calendar.Removetbl_calendarRow(r_row)
        Next
        Me.save()
    End Sub
    Public Sub delete_from_date(ByVal e_date As DateTime)
        'on récupere tous les rdv du jour concerné
        Dim l_date_filter As String
        ' Every appointment on the day of e_date is deleted whatever its time, and the file is
        ' rewritten even when nothing matched.
        l_date_filter = "cal_date = " & date_literal(e_date)
        Dim r_row As xsd_calendar.tbl_calendarRow
        Dim r_rows() As System.Data.DataRow
        r_rows = Me.tbl_calendar.Select(l_date_filter)
        'on les supprime 
        For Each r_row In r_rows
            Me.tbl_calendar.Removetbl_calendarRow(r_row)
        Next
        Me.save()
    End Sub
    Public Function get_rdv_with_notification() As ArrayList
        'on récupere tous les rdv avec notif active
        Dim l_filter As String
        ' Compares dates only, so appointments earlier today still qualify; a row must have
        ' notification enabled and not yet be marked as notified.
        l_filter = "cal_date >= " & date_literal(DateTime.Now.Date) & " and cal_notification_enabled = true and cal_notified = false"
        Dim r_row As xsd_calendar.tbl_calendarRow
        Dim r_rows() As System.Data.DataRow
        Dim ra_result As New ArrayList
        r_rows = Me.tbl_calendar.Select(l_filter)
        For Each r_row In r_rows
            ra_result.Add(r_row)
        Next
        Return ra_result
    End Function
    ''' <summary>
    ''' The number is a Long here but goes into the same "cal_num=" filter as the Integer versions.
    ''' </summary>
    Public Sub set_notified_rdv(ByVal e_cal_num As Long)
        Dim r_row As xsd_calendar.tbl_calendarRow
        Try
            r_row = Me.tbl_calendar.Select("cal_num=" & e_cal_num)(0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérre les infos sur le rdv no " & e_cal_num)
        End Try
        ' Once set, the row no longer matches get_rdv_with_notification until one of the updates
        ' clears the flag again.
        r_row.cal_notified = True
        Me.save()
    End Sub
End Class
''' <summary>
''' Pairs a category code with its label; ToString returns the label, so list controls holding these
''' objects display the name.
''' </summary>
Public Class cls_category
    Public code As String, name As String
    Public Sub New(ByVal e_code As String, ByVal e_name As String)
        Me.code = e_code
        Me.name = e_name
    End Sub
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
End Class
''' <summary>
''' Has the same layout as cls_category: a stored code with a label, and ToString returns the label.
''' </summary>
Public Class cls_range
    Public code As String, name As String
    Public Sub New(ByVal e_code As String, ByVal e_name As String)
        Me.code = e_code
        Me.name = e_name
    End Sub
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
End Class
