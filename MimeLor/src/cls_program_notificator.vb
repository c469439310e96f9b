Namespace MimeLor

''' <summary>
''' The programmes to announce, one row each, saved as notifications.xml in the preferences.
''' </summary>
Public Class ds_notifications
    Inherits DataSet
    Public tbl_notifications As DataTable

    Public Sub New()
        DataSetName = "ds_notifications"
        tbl_notifications = Tables.Add("tbl_notifications")
        tbl_notifications.Columns.Add("not_num", GetType(Integer))
        tbl_notifications.Columns.Add("not_channel", GetType(String))
        tbl_notifications.Columns.Add("not_title", GetType(String))
        tbl_notifications.Columns.Add("not_time_start", GetType(Date))
        tbl_notifications.Columns.Add("not_time_stop", GetType(Date))
    End Sub
End Class

''' <summary>
''' Keeps the programmes the user wants to be told about and raises evt_program_notification, on
''' the UI thread, once each starts; a programme already over when it comes due is dropped
''' unannounced.
''' </summary>
Public Class cls_program_notificator
    Implements IDisposable
    Private xml_path As String
    Private ds As New ds_notifications
    Private WithEvents tim As Windows.Forms.Timer
    Event evt_program_notification(ByRef e_program As cls_program)

    Sub New(ByVal e_directory As String)
        xml_path = e_directory & "notifications.xml"
        If IO.File.Exists(xml_path) Then ds.ReadXml(xml_path)
        tim = New Windows.Forms.Timer
        tim.Interval = 5000
        tim.Start()
    End Sub

    Sub add_notification(ByVal e_program As cls_program)
        ds.tbl_notifications.Rows.Add(e_program.num, e_program.channel, e_program.title, e_program.time_start, e_program.time_stop)
        ds.WriteXml(xml_path)
    End Sub

    Private Sub tim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tim.Tick
        For Each l_row As DataRow In ds.tbl_notifications.Select()
            If CDate(l_row("not_time_start")) <= Now Then
                Dim l_program As New cls_program
                l_program.num = CInt(l_row("not_num"))
                l_program.channel = l_row("not_channel").ToString
                l_program.title = l_row("not_title").ToString
                l_program.time_start = CDate(l_row("not_time_start"))
                l_program.time_stop = CDate(l_row("not_time_stop"))
                ds.tbl_notifications.Rows.Remove(l_row)
                ds.WriteXml(xml_path)
                If l_program.time_stop > Now Then RaiseEvent evt_program_notification(l_program)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tim.Stop()
        tim.Dispose()
    End Sub
End Class
End Namespace
