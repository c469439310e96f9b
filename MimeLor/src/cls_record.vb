' Keeps the list of TV recordings in a typed dataset saved to records.xml, and drives scheduled
' recordings by the clock. cls_record is the in-memory form of one entry, built from a table row
' or from a guide program. cls_record_manager adds, updates and deletes rows, writes the whole
' dataset back after each change and rebuilds list_records from it. A two-second form timer moves
' scheduled rows from scheduled to started to recorded as their times pass, raising an event at
' each step, while end_record closes a manual recording. States and types are stored as enum
' names, so the text in the table must match the enum members.
Imports ZalviVo
Imports ZalviVo.DomotixProperties

Namespace MimeLor

Public Class cls_record
    Public num As Integer
    Public tv_source As String
    Public channel_code As String
    Public channel_name As String
    Public time_start As DateTime
    Public time_stop As DateTime
    Public description As String
    Public record_type As enum_record_type
    Public record_state As enum_record_state
    ''' <summary>
    ''' Length in minutes. It is never stored in the table; both factories recompute it from the
    ''' start and stop times.
    ''' </summary>
    Public duration As Integer
    Public path As String
    ''' <summary>
    ''' Defaults are an empty source, the scheduled state and the path "?" until a recording path is
    ''' known. num stays 0 here, so a record from create_from_program has no table number.
    ''' </summary>
    Public Sub New()
        tv_source = ""
        record_state = enum_record_state.scheduled
        path = "?"
    End Sub

    Shared Function create_from_datarow(ByVal e_dr As ds_records.tbl_recordsRow) As cls_record
        Dim record As New cls_record
        record.channel_code = e_dr.rec_channel_code
        record.channel_name = e_dr.rec_channel_name
        record.description = e_dr.rec_description
        ' Enum.Parse throws if the stored text is not a member name, so a misspelled state or type
        ' in the XML makes the whole conversion fail.
        record.record_state = [Enum].Parse(GetType(enum_record_state), e_dr.rec_record_state)
        record.record_type = [Enum].Parse(GetType(enum_record_type), e_dr.rec_type)
        record.time_start = e_dr.rec_time_start
        record.time_stop = e_dr.rec_time_stop
        record.tv_source = e_dr.rec_tv_source
        record.path = e_dr.rec_path
        record.num = e_dr.rec_num
        ' DateDiff counts the minute boundaries between the two times, so a start of 20:00 and a
        ' stop of 21:30 give 90.
        record.duration = DateDiff(DateInterval.Minute, record.time_start, record.time_stop)
        Return record
    End Function

    Shared Function create_from_program(ByVal e_program As cls_program) As cls_record
        Dim record As New cls_record
        ' The program supplies a single channel value, so the code and the name get the same text.
        ' The state stays scheduled, as set by the constructor.
        record.channel_code = e_program.channel
        record.channel_name = e_program.channel
        record.description = e_program.title
        record.record_type = enum_record_type.scheduled
        record.time_start = e_program.time_start
        record.time_stop = e_program.time_stop
        record.duration = DateDiff(DateInterval.Minute, record.time_start, record.time_stop)
        Return record
    End Function
End Class

Public Class cls_record_manager
    Implements IDisposable
    Private xml_path As String
    Private ds As ds_records
    Dim WithEvents tim As Windows.Forms.Timer
    Public list_records As cls_property_list
    Event evt_scheduled_record_must_stop(ByVal e_record As cls_record)
    Event evt_scheduled_record_must_start(ByVal e_record As cls_record)

    Sub New(ByVal e_directory As String)
        ' The directory is joined with no separator, so it must end with one.
        xml_path = e_directory + "records.xml"
        ds = New ds_records
        If IO.File.Exists(xml_path) = True Then
            ds.ReadXml(xml_path)
        End If

        tim = New Windows.Forms.Timer
        ' Ticks every 2000 ms on the UI thread. The timer starts as soon as the manager exists, so
        ' tim_Tick can run before any record is added.
        tim.Interval = 2000
        tim.Start()
    End Sub

    ''' <summary>
    ''' Writes the whole dataset first, then refreshes list_records. Errors in the refresh are
    ''' swallowed, so they do not reach callers once the file is written.
    ''' </summary>
    Sub save()
        ds.WriteXml(xml_path)
        Try
            fill_records_list()
        Catch ex As Exception

        End Try
    End Sub

    Function add_record(ByVal e_record As cls_record) As Boolean
        ' Refused if an existing record starts or stops inside the new one's start to stop range, or spans it whole.
        Dim criteria As String = "(rec_time_start >= '" & e_record.time_start.ToString + "' and rec_time_start < '" & e_record.time_stop.ToString + "') or (rec_time_stop >= '" & e_record.time_start.ToString + "' and rec_time_stop < '" & e_record.time_stop.ToString + "') or (rec_time_start <= '" & e_record.time_start.ToString + "' and rec_time_stop >= '" & e_record.time_stop.ToString + "')"
        If ds.tbl_records.Select(criteria).Length > 0 Then
            cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "impossible_to_schedule_record_it_overlap_another"))
            Return False
        End If
        ' Only scheduled records must start in the future; a manual record may carry a start time
        ' in the past.
        If e_record.record_type = enum_record_type.scheduled And e_record.time_start < Now Then
            cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "impossible_to_schedule_record_it_already_start"))
            Return False
        End If
        ' rec_num is not set here and duration is not stored; the row gets only the fields
        ' assigned below.
        Dim dr As ds_records.tbl_recordsRow
        dr = ds.tbl_records.Newtbl_recordsRow
        dr.rec_channel_code = e_record.channel_code
        dr.rec_channel_name = e_record.channel_name
        dr.rec_description = e_record.description
        dr.rec_time_start = e_record.time_start
        dr.rec_time_stop = e_record.time_stop
        dr.rec_tv_source = e_record.tv_source
        dr.rec_record_state = e_record.record_state.ToString
        dr.rec_path = e_record.path
        dr.rec_type = e_record.record_type.ToString
        ds.tbl_records.Addtbl_recordsRow(dr)
        ' Saving happens before True is returned, so a True result means the row was written to
        ' records.xml.
        save()
        Return True
    End Function

    Sub delete_record(ByVal e_param, ByVal e_param2)
        ' An empty number returns without saving or refreshing. Otherwise only the first row with
        ' that rec_num is removed.
        If e_param.ToString = "" Then Exit Sub
        Dim rows() As DataRow
        rows = ds.tbl_records.Select("rec_num = " & e_param.ToString)
        If rows.Length > 0 Then
            rows(0).Delete()
            ' Delete only marks a committed row, which would stay in the table for the list
            ' refill below to read; AcceptChanges removes it.
            ds.AcceptChanges()
        End If
        save()
        Me.fill_records_list()
    End Sub

    Sub update_record(ByVal e_record As cls_record)
        Dim rows() As ds_records.tbl_recordsRow
        ' Rows are matched by num. A record with no matching row is ignored and nothing is saved.
        ' The description and the record type are not copied back.
        rows = ds.tbl_records.Select("rec_num = " & e_record.num)
        If rows.Length > 0 Then
            With rows(0)
                .rec_channel_code = e_record.channel_code
                .rec_channel_name = e_record.channel_name
                .rec_path = e_record.path
                .rec_record_state = e_record.record_state.ToString
                .rec_time_start = e_record.time_start
                .rec_time_stop = e_record.time_stop
                .rec_tv_source = e_record.tv_source
            End With
            ds.AcceptChanges()
            save()
        End If
    End Sub

    Sub fill_records_list()
        ' Rebuilt from scratch: every row in the table becomes one list item whose keys mirror the
        ' record fields.
        list_records.value.Clear()

        Dim data As cls_listview_data
        Dim record As cls_record
        For Each dr As ds_records.tbl_recordsRow In ds.tbl_records.Rows
            record = cls_record.create_from_datarow(dr)
            data = New cls_listview_data
            data.add_info("list_item_channel_code", record.channel_code)
            data.add_info("list_item_channel_name", record.channel_name)
            data.add_info("list_item_description", record.description)
            data.add_info("list_item_num", record.num)
            data.add_info("list_item_path", record.path)
            data.add_info("list_item_record_state", record.record_state)
            data.add_info("list_item_record_type", record.record_type)
            data.add_info("list_item_time_start", record.time_start)
            data.add_info("list_item_time_stop", record.time_stop)
            data.add_info("list_item_tv_source", record.tv_source)
            data.add_info("list_item_duration", record.duration)

            list_records.value.add(data)
        Next
    End Sub

    Private Sub tim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tim.Tick
        ' Finds scheduled-type rows that are still in the scheduled state and whose start time has
        ' passed.
        Dim srch_crt As String = "rec_type='" + enum_record_type.scheduled.ToString + "' and rec_time_start < '" + Now.ToString + "' and rec_record_state = '" + enum_record_state.scheduled.ToString + "'"
        Dim rows() As ds_records.tbl_recordsRow
        Dim record, record2 As cls_record

        rows = ds.tbl_records.Select(srch_crt)
        ' At most one row starts per tick; any others wait for the next tick two seconds later.
        ' The state is set to started and saved before the event, so the next tick does not raise
        ' the event again.
        If rows.Length > 0 Then
            record = cls_record.create_from_datarow(rows(0))
            rows(0).rec_record_state = enum_record_state.started.ToString
            save()
            RaiseEvent evt_scheduled_record_must_start(record)
        End If

        ' This step runs after the start step in the same tick. A record whose start and stop are
        ' both past, such as 20:00 to 20:30 seen at 21:00, therefore gets its start event and then
        ' its stop event within one tick.
        srch_crt = "rec_type='" + enum_record_type.scheduled.ToString + "' and rec_time_stop < '" + Now.ToString + "' and rec_record_state = '" + enum_record_state.started.ToString + "'"

        rows = ds.tbl_records.Select(srch_crt)
        If rows.Length > 0 Then
            record2 = cls_record.create_from_datarow(rows(0))
            rows(0).rec_record_state = enum_record_state.recorded.ToString
            save()
            RaiseEvent evt_scheduled_record_must_stop(record2)
        End If
    End Sub

    ''' <summary>
    ''' Closes the first manual recording in the started state, marking it recorded with the current
    ''' time as its stop. If there is none, only an error is logged.
    ''' </summary>
    Sub end_record()
        Dim rows() As ds_records.tbl_recordsRow
        rows = ds.tbl_records.Select("rec_type='" + enum_record_type.manual.ToString + "' and rec_record_state = '" + enum_record_state.started.ToString + "'")
        If rows.Length > 0 Then
            rows(0).rec_record_state = enum_record_state.recorded.ToString
            rows(0).rec_time_stop = Now
            save()
        Else
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de mettre fin à l'enregistrement : rec_type='" + enum_record_type.manual.ToString + "' and rec_record_state = '" + enum_record_state.started.ToString + "'")
        End If
    End Sub

#Region " IDisposable Support "
    ' Détectez les appels redondants
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a second Dispose do nothing. Stopping the timer first ends the scheduled
        ' start and stop events.
        If Not Me.disposedValue Then
            Me.tim.Stop()
            Me.tim.Dispose()
            Me.tim = Nothing
            ds = Nothing
        End If
        Me.disposedValue = True

    End Sub

    ' Ce code a été ajouté par Visual Basic pour correctement implémenter le modèle Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Insérez votre code de nettoyage dans la méthode Dispose(ByVal disposing As Boolean) ci-dessus.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
