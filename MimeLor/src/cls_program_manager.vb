Imports ZalviVo
Imports ZalviVo.DomotixProperties

Namespace MimeLor
''' <summary>
''' The programme guide. cls_guidetv_generator loads the XMLTV guide into tv_prog.mdb beside the
''' module (tbl_channel: chan_name, chan_image; tbl_program: prog_num autonumber, prog_day,
''' prog_time_start, prog_time_stop, prog_title, prog_duration, prog_category, prog_year,
''' prog_summary, prog_channel, prog_actors, prog_director, prog_age_limit, prog_image), and the
''' Shared functions read it.
''' </summary>
Public Class cls_program_manager
    Implements IDisposable
    Private Shared directory As String
    ''' <summary>
    ''' The programmes of the guide screen, filled by fill_guide.
    ''' </summary>
    Public Shared list_programs As cls_property_list

    Sub New(ByVal e_directory As String)
        directory = e_directory
    End Sub

    Private Shared ReadOnly Property db_path() As String
        Get
            Return directory & "tv_prog.mdb"
        End Get
    End Property

    ''' <summary>
    ''' Rows of e_sql, its ? marks taking e_params in order; an empty table when the query fails.
    ''' </summary>
    Private Shared Function query(ByVal e_sql As String, ByVal ParamArray e_params() As Object) As DataTable
        Dim l_table As New DataTable
        Try
            Using l_conn As IDbConnection = System.Data.OleDb.cls_jet.open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path)
                Dim l_cmd As IDbCommand = l_conn.CreateCommand
                l_cmd.CommandText = e_sql
                For Each l_param As Object In e_params
                    Dim l_parameter As IDbDataParameter = l_cmd.CreateParameter
                    l_parameter.Value = l_param
                    l_cmd.Parameters.Add(l_parameter)
                Next
                l_table.Load(l_cmd.ExecuteReader)
            End Using
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Guide TV: " & ex.Message)
        End Try
        Return l_table
    End Function

    Private Shared Function create_program(ByVal e_row As DataRow) As cls_program
        Dim l_program As New cls_program
        l_program.num = CInt(e_row("prog_num"))
        l_program.channel = e_row("prog_channel").ToString
        l_program.title = e_row("prog_title").ToString
        l_program.summary = e_row("prog_summary").ToString
        l_program.category = e_row("prog_category").ToString
        l_program.year = e_row("prog_year").ToString
        l_program.actors = e_row("prog_actors").ToString
        l_program.director = e_row("prog_director").ToString
        l_program.age_limit = e_row("prog_age_limit").ToString
        l_program.day = CDate(e_row("prog_day"))
        l_program.time_start = CDate(e_row("prog_time_start"))
        l_program.time_stop = CDate(e_row("prog_time_stop"))
        If Not IsDBNull(e_row("prog_image")) Then l_program.picture = DomotixTools.cls_image.byte_array_to_img(CType(e_row("prog_image"), Byte()))
        Return l_program
    End Function

    ''' <summary>
    ''' The guide's name for a source channel: the guide channel whose name matches once accents,
    ''' case and spaces are dropped, or "".
    ''' </summary>
    Public Shared Function find_epg_name_for_channel(ByVal e_name As String) As String
        For Each l_row As DataRow In query("select chan_name from tbl_channel").Rows
            If cls_tv_channel.format_channel_name(l_row("chan_name").ToString) = cls_tv_channel.format_channel_name(e_name) Then Return l_row("chan_name").ToString
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The guide's channels; name, EPG name and code are the guide's channel name.
    ''' </summary>
    Public Shared Function get_channel_list() As col_tv_channel
        Return get_channel_list(False)
    End Function

    ''' <summary>
    ''' As get_channel_list(), with the channels' logos when e_with_logo is True.
    ''' </summary>
    Public Shared Function get_channel_list(ByVal e_with_logo As Boolean) As col_tv_channel
        Dim l_list As New col_tv_channel
        Dim l_rows As DataRowCollection = query("select chan_name, chan_image from tbl_channel order by chan_name").Rows
        For l_index As Integer = 0 To l_rows.Count - 1
            Dim l_channel As New cls_tv_channel
            l_channel.name = l_rows(l_index)("chan_name").ToString
            l_channel.epg_name = l_channel.name
            l_channel.code = l_channel.name
            l_channel.position = l_index + 1
            l_channel.activated = True
            If e_with_logo AndAlso Not IsDBNull(l_rows(l_index)("chan_image")) Then l_channel.img = DomotixTools.cls_image.byte_array_to_img(CType(l_rows(l_index)("chan_image"), Byte()))
            l_list.add(l_channel)
        Next
        Return l_list
    End Function

    ''' <summary>
    ''' The programme on air on the channel's guide channel, or Nothing.
    ''' </summary>
    Public Shared Function get_channel_current_program(ByVal e_channel As cls_tv_channel) As cls_program
        If IsNothing(e_channel) Then Return Nothing
        Dim l_rows As DataRowCollection = query("select * from tbl_program where prog_channel = ? and prog_time_start <= ? and prog_time_stop > ?", e_channel.epg_name, Now, Now).Rows
        If l_rows.Count = 0 Then Return Nothing
        Return create_program(l_rows(0))
    End Function

    ''' <summary>
    ''' The programme with this number (list_item_num of the guide), or Nothing.
    ''' </summary>
    Public Shared Function get_program_from_id(ByVal e_num As Integer) As cls_program
        Dim l_rows As DataRowCollection = query("select * from tbl_program where prog_num = ?", e_num).Rows
        If l_rows.Count = 0 Then Return Nothing
        Return create_program(l_rows(0))
    End Function

    ''' <summary>
    ''' Fills list_programs with the programmes on air or starting within a day, for the active
    ''' channels of the current source (by their guide names, in their order), or for every guide
    ''' channel when there is no source.
    ''' </summary>
    Public Sub fill_guide(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_channels As col_tv_channel
        If IsNothing(cls_tv_source_manager.current_source) Then
            l_channels = get_channel_list(True)
        Else
            l_channels = cls_tv_source_manager.current_source.get_channel_list()
        End If
        list_programs.value.Clear()
        For Each l_channel As cls_tv_channel In l_channels
            If IsNothing(l_channel.img) Then l_channel.img = cls_tv_channel.get_channel_logo(l_channel.name)
            For Each l_row As DataRow In query("select * from tbl_program where prog_channel = ? and prog_time_stop > ? and prog_time_start < ? order by prog_time_start", l_channel.epg_name, Now, Now.AddDays(1)).Rows
                Dim l_program As cls_program = create_program(l_row)
                Dim l_data As New cls_listview_data
                l_data.add_info("list_item_num", l_program.num)
                l_data.add_info("list_item_channel", l_channel.name)
                l_data.add_info("list_item_channel_index", l_channel.position)
                l_data.add_info("list_item_channel_picture", l_channel.img)
                l_data.add_info("list_item_start", l_program.time_start)
                l_data.add_info("list_item_stop", l_program.time_stop)
                l_data.add_info("list_item_title", l_program.title)
                l_data.add_info("list_item_category", l_program.category)
                l_data.add_info("list_item_summary", l_program.summary)
                list_programs.value.Add(l_data)
            Next
        Next
        list_programs.update_your_target()
    End Sub

    ''' <summary>
    ''' Downloads the XMLTV guide and loads it into the database, then refreshes list_programs.
    ''' </summary>
    Public Sub update_guide(ByVal e_param As Object, ByVal e_param2 As Object)
        Try
            Dim l_generator As New cls_guidetv_generator(directory)
            l_generator.create_database()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Guide TV: " & ex.Message)
        End Try
        fill_guide(Nothing, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
