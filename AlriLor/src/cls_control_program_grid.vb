Imports System.Xml
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_control_program_grid : Inherits cls_control

    Private Class cls_chan : Implements IComparable
        Public index As Integer
        Public name As String
        Public picture As Image

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            If CType(obj, cls_chan).index > Me.index Then
                Return -1
            ElseIf CType(obj, cls_chan).index < Me.index Then
                Return 1
            ElseIf CType(obj, cls_chan).index = Me.index Then
                Return 0
            End If

            Return 0
        End Function
    End Class

    Private hour_width As Integer
    Private hour_height As Integer
    Private channel_margin As Integer
    Private channel_list As ArrayList
    Private channel_height As Integer
    Private channel_width As Integer
    Private channel_count As Integer
    Private channel_top_margin As Integer

    Private _channel_start As Integer
    Private _current_channel As Integer
    Private normal_controls As cls_control_container
    Private selected_controls As cls_control_container
    Private channel_controls As cls_control_container
    Private hour_controls As cls_control_container
    Private hour_count As Integer

    Private _hour_start As DateTime
    Private first_prog_time_start As DateTime
    Private last_prog_time_stop As DateTime

    Public control_on_empty As cls_control_container

    Private Property channel_start As Integer
        Get
            Return Me._channel_start
        End Get
        Set(ByVal Value As Integer)
            _channel_start = Value
            ' Keeps a full window of channel_count rows inside the list. For example, 20 channels,
            ' 6 rows and a value of 17 gives 14. The floor at 0 covers lists shorter than the
            ' window.
            If _channel_start + channel_count >= channel_list.Count Then
                _channel_start = channel_list.Count - channel_count
            End If
            If _channel_start < 0 Then
                _channel_start = 0
            End If

            Me.create_displayed_programs_list()
            has_changes = True
        End Set
    End Property

    Private Property current_channel As Integer
        Get
            Return Me._current_channel
        End Get
        Set(ByVal Value As Integer)
            _current_channel = Value
            If _current_channel < 0 Then
                _current_channel = 0
            End If
            ' On an empty channel list this leaves -1.
            If _current_channel >= channel_list.Count Then
                _current_channel = channel_list.Count - 1
            End If
            ' Scrolls the window so the current channel stays visible. For example, 6 rows,
            ' channel_start 0 and current_channel 7 gives channel_start 2.
            If current_channel >= channel_start + channel_count Then
                channel_start = current_channel - channel_count + 1
            End If
            If channel_start > current_channel Then
                channel_start = current_channel
            End If
        End Set
    End Property

    Private Property hour_start As DateTime
        Get
            Return Me._hour_start
        End Get
        Set(ByVal Value As DateTime)
            _hour_start = Value
            Me.create_displayed_programs_list()
            has_changes = True
        End Set
    End Property
    Private program_list As col_listview_data
    Private displayed_programs_list As New col_listview_data
    Private show_lines As Boolean
    Private lines_color As Color
    Private t_areas As Hashtable
    Private _current_program As cls_listview_data
    Private Property current_program As cls_listview_data
        Get
            Return Me._current_program
        End Get
        Set(ByVal Value As cls_listview_data)
            ' Setting Nothing keeps the last value in current_item.
            _current_program = Value
            If Not IsNothing(Value) Then
                current_item.value = Value.t_info
            End If
        End Set
    End Property
    Private current_item As cls_property_hashtable

    ''' <summary>
    ''' Creates the containers of the grid's templates (programs, selected program, channels,
    ''' hours, empty grid) and its lists; the grid takes the focus like a list.
    ''' </summary>
    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        normal_controls = New cls_control_container(name, "", e_screen)
        selected_controls = New cls_control_container(name, "", e_screen)
        channel_controls = New cls_control_container(name, "", e_screen)
        hour_controls = New cls_control_container(name, "", e_screen)
        control_on_empty = New cls_control_container(name, "", e_screen)
        channel_list = New ArrayList
        t_areas = New Hashtable
        _hour_start = Today.AddHours(Now.Hour)
        can_focus = True
        interact_on_clic = True
        interact_on_mouse_move = True
    End Sub

    ''' <summary>
    ''' Order matters: draw_hours sets hour_count and draw_channels sets channel_count and
    ''' channel_margin, and draw_programs reads both to build and place the program blocks.
    ''' </summary>
    Public Overrides Sub draw(ByVal e_g As Graphics, ByVal e_area As System.Drawing.Rectangle)
        Me.draw_hours(e_g, e_area)
        Me.draw_channels(e_g, e_area)
        Me.draw_programs(e_g, e_area)

        MyBase.draw(e_g, e_area)
    End Sub

    Private Sub draw_hours(ByVal e_g As Graphics, ByVal e_area As System.Drawing.Rectangle)
        ' Whole hours that fit right of the channel column and its 10 px gap. For example, width
        ' 800, channel_width 90, hour_width 140 gives (800 - 100) \ 140 = 5. hour_width must be
        ' non-zero or the integer division throws.
        hour_count = (e_area.Width - (channel_width + 10)) \ hour_width
        Dim tmp_myHourStart As DateTime
        Dim tmp_i As Integer = 0

        tmp_myHourStart = hour_start
        ' Inclusive bound, so hour_count + 1 header cells are drawn and the last may run past the
        ' right edge.
        While tmp_myHourStart <= hour_start.AddHours(hour_count)
            ' draw hours
            Dim tmp_r As New Rectangle(e_area.X + (channel_width + 10) + (tmp_i * hour_width), e_area.Y, hour_width, hour_height)
            Dim tmp_h As New Hashtable
            tmp_h.Add("hour", tmp_myHourStart.Hour)
            tmp_h.Add("day", System.Globalization.DateTimeFormatInfo.CurrentInfo.GetDayName(tmp_myHourStart.DayOfWeek))
            hour_controls.update_my_information("", tmp_h)
            hour_controls.controls.set_control_position_and_size(tmp_r)
            hour_controls.draw(e_g, tmp_r)

            tmp_i += 1

            If show_lines Then
                e_g.DrawLine(New Pen(lines_color), tmp_r.X, e_area.Y + hour_height, tmp_r.X, e_area.Y + e_area.Height - hour_height)
            End If

            tmp_myHourStart = tmp_myHourStart.AddHours(1)
        End While
    End Sub

    Private Sub draw_channels(ByVal e_g As Graphics, ByVal e_area As System.Drawing.Rectangle)
        Dim tmp_i As Integer
        Dim tmp_channel_start_y As Integer = hour_height + channel_top_margin


        channel_count = (e_area.Height - tmp_channel_start_y) \ channel_height
        If channel_count > channel_list.Count Then
            channel_count = channel_list.Count
        End If
        If (channel_count = 0) Then Return
        ' More rows, in a taller grid, scroll the window back so the last row is the last channel.
        If channel_start + channel_count > channel_list.Count Then channel_start = channel_list.Count - channel_count
        ' Spreads leftover height evenly between rows. For example, height 600, hour_height 40,
        ' top margin 10 and channel_height 80 gives 550 \ 80 = 6 rows and 70 / 6 = 11.67, which is
        ' stored as 12. When channel_count is 0 this returns first and the old margin stays.
        channel_margin = (e_area.Height - tmp_channel_start_y - (channel_count * channel_height)) / channel_count
        ' draw channels

        For tmp_i = channel_start To channel_start + (channel_count - 1)
            If tmp_i < channel_list.Count Then

                Dim tmp_r As New Rectangle(e_area.X, e_area.Y + tmp_channel_start_y + ((tmp_i - channel_start) * (channel_margin + channel_height)), channel_width, channel_height)
                Dim tmp_chan As cls_chan = CType(channel_list(tmp_i), cls_chan)
                Dim tmp_h As New Hashtable
                tmp_h.Add("channel_name", tmp_chan.name)
                tmp_h.Add("channel_logo", tmp_chan.picture)
                tmp_h.Add("channel_index", tmp_chan.index)
                channel_controls.update_my_information("", tmp_h)

                channel_controls.controls.set_control_position_and_size(tmp_r)
                channel_controls.draw(e_g, tmp_r)
            End If
        Next


    End Sub

    Private Sub draw_programs(ByVal e_g As Graphics, ByVal e_area As System.Drawing.Rectangle)
        create_displayed_programs_list()
        t_areas.Clear()
        If displayed_programs_list.Count > 0 Then
            For Each tmp_li As cls_listview_data In displayed_programs_list
                Dim tmp_prog_start As DateTime = CType(tmp_li.t_info("list_item_start"), DateTime)
                Dim tmp_prog_stop As DateTime = CType(tmp_li.t_info("list_item_stop"), DateTime)
                Dim tmp_prog_channel_index As Integer
                Dim tmp_chan_y As Integer
                Dim tmp_prog_x As Integer
                Dim tmp_prog_width As Integer
                Dim tmp_minutes_x As Integer
                Dim tmp_minutes_start As Integer

                ' get channel ndx
                For tmp_ndx As Integer = channel_start To channel_start + channel_count - 1
                    If (CType(channel_list(tmp_ndx), cls_chan).name.Replace(" ", "") = tmp_li.t_info("list_item_channel").ToString.Replace(" ", "")) Then
                        tmp_prog_channel_index = tmp_ndx
                        Exit For
                    End If
                Next

                ' With nothing selected, the first displayed program on the current channel
                ' becomes the selection, which is how hour and channel moves pick a new selection
                ' on the next paint.
                If IsNothing(current_program) AndAlso current_channel = tmp_prog_channel_index Then
                    current_program = tmp_li
                End If

                tmp_chan_y = e_area.Y + hour_height + channel_top_margin + ((tmp_prog_channel_index - channel_start) * (channel_margin + channel_height))

                ' prog_x
                If tmp_prog_start < hour_start Then
                    tmp_prog_x = 0
                Else
                    tmp_minutes_x = DateDiff(DateInterval.Minute, hour_start, tmp_prog_start)
                    ' Minutes after hour_start scaled to pixels. For example, a start 30 minutes
                    ' after hour_start with hour_width 120 gives x = 60. Programs that began
                    ' earlier start at x = 0.
                    tmp_prog_x = (tmp_minutes_x * hour_width) / 60
                End If

                ' prog_width
                If tmp_prog_stop > hour_start.AddHours(hour_count) Then
                    tmp_prog_width = ((e_area.Width - (channel_width + 10)) - tmp_prog_x)
                Else
                    tmp_prog_width = ((DateDiff(DateInterval.Minute, tmp_prog_start, tmp_prog_stop) * hour_width) / 60)
                End If

                ' if prog_start < hour_start
                If tmp_prog_start < hour_start AndAlso tmp_prog_stop <= hour_start.AddHours(hour_count) Then
                    tmp_minutes_start = DateDiff(DateInterval.Minute, tmp_prog_start, hour_start)
                    tmp_prog_width = tmp_prog_width - CInt((tmp_minutes_start * hour_width) / 60)
                End If

                Dim tmp_rect As New Rectangle(e_area.X + tmp_prog_x + channel_width + 10, tmp_chan_y, tmp_prog_width, channel_height)
                ' Selection is matched by list_item_num text, not by reference, so it survives a
                ' reloaded program list whose numbers match.
                If Not IsNothing(current_program) AndAlso tmp_li.t_info("list_item_num").ToString = current_program.t_info("list_item_num").ToString Then
                    ' The same selected controls are reused for a new block, so they are flagged
                    ' to repaint.
                    For Each tmp_control As cls_control In selected_controls.controls
                        tmp_control.has_changes = True
                    Next

                    selected_controls.update_my_information("", tmp_li.t_info)
                    selected_controls.controls.set_control_position_and_size(tmp_rect)
                    selected_controls.draw(e_g, tmp_rect)

                    ' t_areas maps every block drawn in this paint to its rectangle. Hit-testing
                    ' and keyboard moves only see programs drawn in the last paint.
                    t_areas.Add(tmp_li, tmp_rect)
                Else
                    normal_controls.update_my_information("", tmp_li.t_info)
                    normal_controls.controls.set_control_position_and_size(tmp_rect)
                    normal_controls.draw(e_g, tmp_rect)

                    t_areas.Add(tmp_li, tmp_rect)
                End If
            Next
        Else
            Dim tmp_r As New Rectangle(position.X, position.Y, size.Width, size.Height)
            control_on_empty.controls.set_control_position_and_size(tmp_r)
            control_on_empty.draw(e_g, tmp_r)
        End If

        ' Pushes current_item to its target once per paint.
        current_item.update_your_target()
    End Sub

    Public Overrides Sub mouse_move(ByVal e_position As System.Drawing.Point)
        Dim tmp_dic As DictionaryEntry
        ' Enumerates a copy so changes to t_areas do not break the loop.
        Dim tmp_areas As Hashtable = CType(Me.t_areas.Clone, Hashtable)
        For Each tmp_dic In tmp_areas
            Dim tmp_rectangle As Rectangle = CType(tmp_dic.Value, Rectangle)
            If tmp_rectangle.Contains(e_position) Then
                Dim tmp As cls_listview_data = CType(tmp_dic.Key, cls_listview_data)
                ' Acts only when the pointer enters a different program. The channel lookup below
                ' may scroll the channel window.
                If IsNothing(current_program) OrElse tmp.t_info("list_item_num").ToString <> current_program.t_info("list_item_num").ToString Then
                    current_program = tmp
                    For tmp_i As Integer = 0 To channel_list.Count - 1
                        If CType(channel_list(tmp_i), cls_chan).name.Replace(" ", "") = current_program.t_info("list_item_channel").ToString.Replace(" ", "") Then
                            current_channel = tmp_i
                            Exit For
                        End If
                    Next
                    has_changes = True
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Public Overrides Sub Dispose()

    End Sub

    Public Overrides Sub on_deplacement()
    End Sub

    Public Overrides Sub on_resize()
    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)
    End Sub

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        ' Missing size attributes stay 0; a hour_width or channel_height of 0 makes the integer
        ' divisions in draw_hours and draw_channels throw.
        If Not IsNothing(e_node.Attributes("hour_width")) Then
            hour_width = CType(e_node.Attributes("hour_width").Value, Integer)
        End If

        If Not IsNothing(e_node.Attributes("hour_height")) Then
            hour_height = CType(e_node.Attributes("hour_height").Value, Integer)
        End If

        If Not IsNothing(e_node.Attributes("channel_height")) Then
            channel_height = CType(e_node.Attributes("channel_height").Value, Integer)
        End If

        If Not IsNothing(e_node.Attributes("channel_width")) Then
            channel_width = CType(e_node.Attributes("channel_width").Value, Integer)
        End If

        If Not IsNothing(e_node.Attributes("channel_top_margin")) Then
            channel_top_margin = CType(e_node.Attributes("channel_top_margin").Value, Integer)
        End If

        If Not IsNothing(e_node.Attributes("show_lines")) Then
            ' Only the value "1" turns lines on.
            show_lines = e_node.Attributes("show_lines").Value = "1"
        End If

        If Not IsNothing(e_node.Attributes("lines_color")) Then
            lines_color = cls_skin_tools.get_color(e_node.Attributes("lines_color").Value)
        End If

        Dim tmp_node As XmlNode
        ' Child templates are appended to existing containers, so a repeated node adds more
        ' controls.
        For Each tmp_node In e_node.ChildNodes
            Select Case tmp_node.Name.ToLower
                Case "normal_prog"
                    cls_xml_to_screen.create_control_from_node(tmp_node, Me.normal_controls.controls, e_xml_dir, name, Me.screen)
                Case "selected_prog"
                    cls_xml_to_screen.create_control_from_node(tmp_node, Me.selected_controls.controls, e_xml_dir, name, Me.screen)
                Case "channel"
                    cls_xml_to_screen.create_control_from_node(tmp_node, Me.channel_controls.controls, e_xml_dir, name, Me.screen)
                Case "hour"
                    cls_xml_to_screen.create_control_from_node(tmp_node, Me.hour_controls.controls, e_xml_dir, name, Me.screen)
                Case "display_empty"
                    cls_xml_to_screen.create_control_from_node(tmp_node, control_on_empty.controls, e_xml_dir, name, screen)
            End Select
        Next
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
        ' Only a col_listview_data value rebuilds channels and time bounds, and starts the hours
        ' again at the current hour. The selection is not reset, and channel_start is kept but
        ' brought back inside a shorter channel list.
        If TypeOf e_value Is col_listview_data Then
            _hour_start = Today.AddHours(Now.Hour)
            ' Sentinels. On an empty list they stay at MaxValue and MinValue, so both hour moves
            ' do nothing.
            first_prog_time_start = DateTime.MaxValue
            last_prog_time_stop = DateTime.MinValue

            Me.channel_list.Clear()
            Me.program_list = CType(e_value, col_listview_data)
            ' création liste de chaines
            Dim tmp_listview_data As cls_listview_data
            For Each tmp_listview_data In program_list
                Dim tmp_chan As New cls_chan
                tmp_chan.index = CInt(tmp_listview_data.t_info("list_item_channel_index"))
                tmp_chan.name = tmp_listview_data.t_info("list_item_channel").ToString
                tmp_chan.picture = CType(tmp_listview_data.t_info("list_item_channel_picture"), Image)

                If CType(tmp_listview_data.t_info("list_item_start"), DateTime) < Me.first_prog_time_start Then
                    Me.first_prog_time_start = CType(tmp_listview_data.t_info("list_item_start"), DateTime)
                End If

                If CType(tmp_listview_data.t_info("list_item_stop"), DateTime) > Me.last_prog_time_stop Then
                    Me.last_prog_time_stop = CType(tmp_listview_data.t_info("list_item_stop"), DateTime)
                End If

                Dim tmp_exists As Boolean = False
                For tmp_i As Integer = 0 To channel_list.Count - 1
                    ' Channels are de-duplicated case-insensitively with spaces ignored. The first
                    ' program seen supplies the channel's index and picture.
                    If CType(channel_list(tmp_i), cls_chan).name.ToLower.Replace(" ", "") = tmp_chan.name.ToLower.Replace(" ", "") Then
                        tmp_exists = True
                        Exit For
                    End If
                Next

                If Not tmp_exists Then
                    Me.channel_list.Add(tmp_chan)
                End If
            Next

            ' Sorts by list_item_channel_index through cls_chan.CompareTo.
            Me.channel_list.Sort()
            If channel_count > channel_list.Count Then channel_count = channel_list.Count
            channel_start = _channel_start
            Me.has_changes = True
        End If
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        ' afficher horaire précédent
        e_methods.add("screen." + parent_name + "." + name + ".grid_previous_hour", AddressOf grid_previous_hour, "afficher les heure précédentes", "Aucun")

        ' afficher horraire suivant
        e_methods.add("screen." + parent_name + "." + name + ".grid_next_hour", AddressOf grid_next_hour, "afficher les heures suivantes", "Aucun")

        ' afficher chaîne précédente
        e_methods.add("screen." + parent_name + "." + name + ".grid_previous_channel", AddressOf grid_previous_channel, "afficher les chaines précédentes", "Aucun")

        ' afficher chaîne suivante
        e_methods.add("screen." + parent_name + "." + name + ".grid_next_channel", AddressOf grid_next_channel, "afficher les chaines suivantes", "Aucun")

        ' sélectionner programme à gauche
        e_methods.add("screen." + parent_name + "." + name + ".left", AddressOf left, "sélectionner le programme à gauche", "Aucun")

        ' sélectionner à droite
        e_methods.add("screen." + parent_name + "." + name + ".right", AddressOf right, "sélectionner le programme à droite", "Aucun")

        ' sélectionner ligne du haut
        e_methods.add("screen." + parent_name + "." + name + ".up", AddressOf up, "sélectionner le programme en haut", "Aucun")

        'sélectionner ligne du bas
        e_methods.add("screen." + parent_name + "." + name + ".down", AddressOf down, "sélectionner le programme en bas", "Aucun")
    End Sub

    Public Sub grid_previous_hour(ByVal e_param As Object, ByVal e_param2 As Object)
        current_program = Nothing
        ' Steps back only while the new start is not before the earliest program start.
        If hour_start.AddHours(-1) >= Me.first_prog_time_start Then
            Me.hour_start = hour_start.AddHours(-1)
        End If
    End Sub

    Public Sub grid_next_hour(ByVal e_param As Object, ByVal e_param2 As Object)
        current_program = Nothing
        ' Steps forward only if the hour after the new last column is still within the latest
        ' program stop. For example, hour_count 5 and 20:00 requires 02:00 <= last stop.
        If hour_start.AddHours(hour_count + 1) <= Me.last_prog_time_stop Then
            Me.hour_start = hour_start.AddHours(1)
        End If
    End Sub

    Public Sub grid_previous_channel(ByVal e_param As Object, ByVal e_param2 As Object)
        current_program = Nothing
        current_channel -= 1
    End Sub

    Public Sub grid_next_channel(ByVal e_param As Object, ByVal e_param2 As Object)
        current_program = Nothing
        current_channel += 1
    End Sub

    Public Sub left(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim tmp_dic As DictionaryEntry
        If Not IsNothing(current_program) Then
            ' The neighbour is the drawn program on the same channel with the previous index. If
            ' there is none, or nothing is selected, the hours shift instead and the selection is
            ' cleared.
            Dim tmp_index As Integer = CType(current_program.t_info("list_item_index"), Integer) - 1

            For Each tmp_dic In t_areas
                Dim tmp As cls_listview_data = CType(tmp_dic.Key, cls_listview_data)
                If CType(tmp.t_info("list_item_index"), Integer) = tmp_index And _
                    tmp.t_info("list_item_channel").ToString = current_program.t_info("list_item_channel").ToString Then
                    current_program = tmp
                    has_changes = True
                    Exit Sub
                End If
            Next
        End If
        grid_previous_hour(Nothing, Nothing)
    End Sub

    Public Sub right(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim tmp_dic As DictionaryEntry
        If Not IsNothing(current_program) Then
            ' Same as left, with the next index and the next hour.
            Dim tmp_index As Integer = CType(current_program.t_info("list_item_index"), Integer) + 1

            For Each tmp_dic In t_areas
                Dim tmp As cls_listview_data = CType(tmp_dic.Key, cls_listview_data)
                If CType(tmp.t_info("list_item_index"), Integer) = tmp_index And _
                    tmp.t_info("list_item_channel").ToString = current_program.t_info("list_item_channel").ToString Then
                    current_program = tmp
                    has_changes = True
                    Exit Sub
                End If
            Next
        End If
        grid_next_hour(Nothing, Nothing)
    End Sub

    Public Sub up(ByVal e_param As Object, ByVal e_param2 As Object)

        current_program = Nothing
        ' The setter clamps and scrolls. If the new channel has no drawn block yet, the index is
        ' 999 and nothing matches, so the next paint picks its first program.
        current_channel -= 1

        Dim tmp_dic As DictionaryEntry
        Dim tmp_index As Integer = get_min_index_for_channel(CType(channel_list(current_channel), cls_chan).name)

        For Each tmp_dic In t_areas
            Dim tmp As cls_listview_data = CType(tmp_dic.Key, cls_listview_data)
            If CType(tmp.t_info("list_item_index"), Integer) = tmp_index And _
                tmp.t_info("list_item_channel").ToString = CType(channel_list(current_channel), cls_chan).name Then
                current_program = tmp
                has_changes = True
                Exit Sub
            End If
        Next
    End Sub

    Public Sub down(ByVal e_param As Object, ByVal e_param2 As Object)
        current_program = Nothing
        current_channel += 1

        Dim tmp_dic As DictionaryEntry
        Dim tmp_index As Integer = get_min_index_for_channel(CType(channel_list(current_channel), cls_chan).name)

        For Each tmp_dic In t_areas
            Dim tmp As cls_listview_data = CType(tmp_dic.Key, cls_listview_data)
            If tmp.t_info("list_item_channel").ToString = CType(channel_list(current_channel), cls_chan).name AndAlso _
            CInt(tmp.t_info("list_item_index")) = tmp_index Then
                current_program = tmp
                has_changes = True
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the programs to draw for the visible channel rows and hours. It runs from the
    ''' channel_start, hour_start and draw_programs paths; until the first paint channel_count is 0,
    ''' so the list stays empty.
    ''' </summary>
    Private Sub create_displayed_programs_list()
        displayed_programs_list.Clear()

        For tmp_i As Integer = channel_start To channel_start + channel_count - 1
            ' Needs channel_start + channel_count <= channel_list.Count. The ArrayList indexer
            ' throws on an index past the end rather than returning Nothing.
            If Not IsNothing(channel_list(tmp_i)) Then
                Dim tmp_chan As cls_chan = CType(channel_list(tmp_i), cls_chan)
                Dim tmp_cpt As Integer = 0
                For Each tmp_prog As cls_listview_data In Me.program_list
                    If Not IsNothing(tmp_prog.t_info) AndAlso tmp_prog.t_info.ContainsKey("list_item_channel") Then
                        ' Channel names match exactly or with spaces removed. This match is
                        ' case-sensitive, unlike the duplicate check in update_my_information.
                        If tmp_prog.t_info("list_item_channel").ToString = tmp_chan.name Or tmp_prog.t_info("list_item_channel").ToString.Replace(" ", "") = tmp_chan.name.ToString.Replace(" ", "") Then
                            Dim tmp_prog_start As DateTime = CType(tmp_prog.t_info("list_item_start"), DateTime)
                            Dim tmp_prog_stop As DateTime = CType(tmp_prog.t_info("list_item_stop"), DateTime)

                            ' A program is kept if it starts inside the window (up to hour_count +
                            ' 1 hours), ends inside it (up to hour_count hours), or starts at or
                            ' before its start and ends at or after its end.
                            If (tmp_prog_start > hour_start And tmp_prog_start < hour_start.AddHours(hour_count + 1)) _
                                 Or (tmp_prog_stop > hour_start And tmp_prog_stop < hour_start.AddHours(hour_count)) _
                                 Or (tmp_prog_start <= hour_start And tmp_prog_stop >= hour_start.AddHours(hour_count)) Then
                                displayed_programs_list.add(tmp_prog)
                            End If

                            ' Writes list_item_index into each program's shared t_info, numbering
                            ' the programs of one channel 0, 1, 2… in program_list order. Programs
                            ' outside the hour window are numbered too, so a program keeps its
                            ' index when the hours move, and left/right step along program_list
                            ' order.
                            If Not tmp_prog.t_info.ContainsKey("list_item_index") Then
                                tmp_prog.t_info.Add("list_item_index", tmp_cpt)
                            Else
                                tmp_prog.t_info("list_item_index") = tmp_cpt
                            End If

                            tmp_cpt += 1
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        current_item = New cls_property_hashtable("current_item", "screen." + parent_name + "." + name)
        e_properties.add(current_item)
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)
        ' Position is ignored; mouse_move has already selected the program under the pointer.
        do_ok()
    End Sub

    Public Overrides Sub do_ok()
        execute_program_functions(Me.domotix_function_validate)
    End Sub

    ''' <summary>
    ''' The option functions (the remote's Menu, a right click) take the selected program's fields
    ''' as the validate functions do.
    ''' </summary>
    Public Overrides Sub do_option()
        execute_program_functions(Me.domotix_function_option)
    End Sub

    Private Sub execute_program_functions(ByVal e_functions As col_function)
        Dim tmp_function As cls_function
        Dim tmp_value As String
        For Each tmp_function In e_functions
            If tmp_function.get_param_value.Length > 0 Then
                tmp_value = tmp_function.get_param_value
                If tmp_function.get_param_value.StartsWith("list_item") Then
                    ' Parameters starting with list_item are replaced by that field of the
                    ' selected program, so a program must be selected. Other parameters are passed
                    ' as written.
                    tmp_value = current_program.t_info(tmp_function.get_param_value).ToString
                End If
            End If

            cls_navigator.execute_function(tmp_function, tmp_value, Nothing)
        Next
    End Sub

    Public Overrides Function get_xml_name() As String
        Return "program_list"
    End Function

    ''' <summary>
    ''' Lowest list_item_index drawn on the channel, or 999 when the channel has no block in
    ''' t_areas.
    ''' </summary>
    Private Function get_min_index_for_channel(ByVal e_channel As String) As Integer
        Dim tmp_dic As DictionaryEntry
        Dim tmp_min As Integer = 999

        For Each tmp_dic In t_areas
            Dim tmp As cls_listview_data = CType(tmp_dic.Key, cls_listview_data)
            If tmp.t_info("list_item_channel").ToString = e_channel Then
                If CInt(tmp.t_info("list_item_index")) < tmp_min Then
                    tmp_min = CType(tmp.t_info("list_item_index"), Integer)
                End If
            End If
        Next

        Return tmp_min
    End Function
End Class
