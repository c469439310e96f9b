' Defines an abstract TV source: derived classes supply their own channel list, control and
' playback, while this class keeps each source's channel preferences in an XML file under the
' source's own working folder. On first read the file is generated from get_inner_list. It is then
' loaded once into a cached document, which the ordering, selection, association and per-channel
' setters edit in place before saving the whole document back. Every Table element holds its
' fields by child position, in this order: name, activated flag, position, EPG name, code.
' Recording state changes are reported through an event that carries the current record.
Imports DomotixTools
Imports ZalviVo.cls_binder
Namespace MimeLor
Public MustInherit Class cls_tv_source
    Public Shared tv_folder As String
    ''' <summary>
    ''' Shared by all sources, so each source that is constructed overwrites the value set by the
    ''' previous one.
    ''' </summary>
    Public Shared records_directory As String
    Public working_path As String
    Public channel_file_path As String
    ''' <summary>
    ''' Cached copy of the preference file. get_channel_list loads it, and create_program_pref and
    ''' delete_program_pref clear it. The setters in the "change settings" region use it directly,
    ''' so get_channel_list must have run since the last rebuild, or they throw on a null document.
    ''' </summary>
    Private xmldoc As Xml.XmlDocument
    Protected current_record As cls_record
    Private _is_recording As Boolean = False
    Private _source_name As String

#Region "cr&eacuteation"
    Public Sub New(ByVal e_source_name As String, ByVal e_working_path As String, ByVal e_record_directory As String)
        _source_name = e_source_name
        records_directory = e_record_directory
        ' The source name is appended without a separator, so e_working_path must already end with
        ' one: "prefs\" and source "dvb" give "prefs\dvb".
        working_path = e_working_path + Me.source_name
        If Not IO.Directory.Exists(working_path) Then IO.Directory.CreateDirectory(working_path)
        channel_file_path = working_path & "\channel_pref.xml"
    End Sub
#End Region


    Public Property is_recording() As Boolean
        Get
            Return _is_recording
        End Get
        Set(ByVal value As Boolean)
            _is_recording = value
            ' Raised on every assignment, even when the value does not change.
            RaiseEvent evt_recording_state_change(value, current_record)
        End Set
    End Property

    ReadOnly Property source_name() As String
        Get
            Return _source_name
        End Get
    End Property

    Event evt_recording_state_change(ByVal is_recording As Boolean, ByVal e_record As cls_record)

    ''' <summary>
    ''' signify whether the source mange the record jobs itself, or if the record manager should
    ''' use the timers to manage recordings. Rec manager is assumed to be the source only if all
    ''' records are to be done with the same reader
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    MustOverride Function source_manage_navigation() As Boolean

    MustOverride Overloads Function get_control() As uc_source_control
#Region "channel management"
    Protected MustOverride Function get_inner_list() As col_tv_channel

    ''' <summary>
    ''' Builds channel objects from the cached document in document order, not sorted by position.
    ''' If the file is missing, it is first generated from the source's own list with every channel
    ''' activated. When e_show_unactivated_channels is False, the XPath keeps only Table elements
    ''' whose chan_activated equals 1.
    ''' </summary>
    Public Overloads Function get_channel_list(Optional ByVal e_show_unactivated_channels As Boolean = False) As col_tv_channel
        Dim channels As New col_tv_channel
        Dim current As cls_tv_channel
        If Not IO.File.Exists(channel_file_path) Then create_program_pref(channel_file_path)
        ' The document is loaded only once; later calls reuse it until create_program_pref or
        ' delete_program_pref clears it.
        If IsNothing(xmldoc) Then
            xmldoc = New Xml.XmlDocument
            xmldoc.Load(channel_file_path)
        End If
        Dim nodes As Xml.XmlNodeList

        If e_show_unactivated_channels Then
            nodes = xmldoc.SelectNodes("/NewDataset/Table")
        Else
            nodes = xmldoc.SelectNodes("/NewDataset/Table[chan_activated=1]")
        End If

        For i As Integer = 0 To nodes.Count - 1 Step 1
            current = New cls_tv_channel
            ' Children are read by index, matching the order in which create_program_pref writes
            ' them; a position that is not a whole number makes CInt throw.
            current.activated = (nodes.Item(i).ChildNodes(1).InnerText) = "1"
            current.name = nodes.Item(i).ChildNodes(0).InnerText
            current.position = CInt(nodes.Item(i).ChildNodes(2).InnerText)
            current.epg_name = nodes.Item(i).ChildNodes(3).InnerText
            current.code = nodes.Item(i).ChildNodes(4).InnerText
            If e_show_unactivated_channels Or (Not e_show_unactivated_channels And current.activated) Then
                channels.add(current)
            End If
        Next
        Return channels
    End Function

    ''' <summary>
    ''' if a page channel is included in code
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub show_channel(ByVal channel_code As String)
    End Sub

    Overridable Sub [stop]()
    End Sub

    Overridable Sub pause()
    End Sub

    Overridable Sub play()
    End Sub

    ''' <summary>
    ''' current_record is assigned before the flag, so the raised event carries the new record.
    ''' </summary>
    Overridable Sub start_record(ByVal e_record As cls_record)
        current_record = e_record
        is_recording = True
    End Sub
    Overridable Sub stop_record()
        ' current_record is left in place, so the event still reports the record that just
        ' stopped.
        is_recording = False
    End Sub

    Overridable Function manage_background_record() As Boolean
        Return False
    End Function
#End Region

#Region "channel configuration"

    ''' <summary>
    ''' The default returns True, which makes the manager rebuild the channel file after
    ''' configuration.
    ''' </summary>
    Overridable Function configure() As Boolean
        Return True
    End Function

    Overridable Sub fullscreen_change(ByVal e_fullscreen As Boolean)
    End Sub

    ''' <summary>
    ''' Resets the preferences to defaults built from get_inner_list, discarding activation, order
    ''' and EPG associations.
    ''' </summary>
    Public Sub delete_program_pref()
        xmldoc = Nothing
        If IO.File.Exists(channel_file_path) Then IO.File.Delete(channel_file_path)
        create_program_pref(channel_file_path)
    End Sub

    Public Sub create_program_pref(ByVal e_channel_file_path As String)
        Dim channel_name_node As Xml.XmlNode
        Dim channel_activated_node As Xml.XmlNode
        Dim channel_position_node As Xml.XmlNode
        Dim channel_epgname_node As Xml.XmlNode
        Dim channel_code_node As Xml.XmlNode
        ' Every channel is written as activated, with positions 1, 2, 3 and so on following the
        ' inner list's order, since i starts at zero.
        Dim channels As col_tv_channel = get_inner_list()
        Dim final_node As Xml.XmlNode
        Dim i As Integer
        Dim doc As New Xml.XmlDocument
        doc.AppendChild(doc.CreateElement("NewDataset"))
        For Each channel As cls_tv_channel In channels
            final_node = doc.CreateNode(Xml.XmlNodeType.Element, "Table", "")

            channel_name_node = doc.CreateNode(Xml.XmlNodeType.Element, "chan_name", "")
            channel_name_node.InnerText = channel.name
            channel_activated_node = doc.CreateNode(Xml.XmlNodeType.Element, "chan_activated", "")
            channel_activated_node.InnerText = "1"
            channel_position_node = doc.CreateNode(Xml.XmlNodeType.Element, "chan_position", "")
            channel_position_node.InnerText = (i + 1).ToString
            channel_epgname_node = doc.CreateNode(Xml.XmlNodeType.Element, "chan_epg_name", "")
            ' A channel without its own EPG name gets one looked up by channel name from the
            ' program manager.
            If IsNothing(channel.epg_name) Then
                channel_epgname_node.InnerText = cls_program_manager.find_epg_name_for_channel(channel.name)
            Else
                channel_epgname_node.InnerText = channel.epg_name
            End If
            channel_code_node = doc.CreateNode(Xml.XmlNodeType.Element, "chan_code", "")
            channel_code_node.InnerText = channel.code

            final_node.AppendChild(channel_name_node)
            final_node.AppendChild(channel_activated_node)
            final_node.AppendChild(channel_position_node)
            final_node.AppendChild(channel_epgname_node)
            final_node.AppendChild(channel_code_node)

            doc.DocumentElement.AppendChild(final_node)

            i += 1
        Next
        doc.Save(e_channel_file_path)
        doc = Nothing
        ' The cached document is dropped, so the next read and save use the rebuilt file.
        xmldoc = Nothing
    End Sub

    Public Sub order_channels()
        order_channels(channel_file_path)
    End Sub

    Public Sub order_channels(ByVal e_channel_file_path As String)
        ' Only activated channels are offered for sorting. This call also makes sure xmldoc is
        ' loaded before the loop below uses it.
        Dim channel_list As col_tv_channel = get_channel_list()
        Dim sort_list As ArrayList = dialog_manager.show_sorter(cls_translation.get_translation("tv", "title_sort_channels"), channel_list.get_as_arraylist)
        ' A null or empty result leaves positions and the file untouched.
        If IsNothing(sort_list) Then Return
        If sort_list.Count = 0 Then Return

        ' Positions are rewritten as 1-based indexes in sorted order, matched by name: a sorted
        ' list [B, A] gives B position 1 and A position 2. Deactivated channels keep their
        ' previous positions.
        For i As Integer = 0 To sort_list.Count - 1 Step 1
            For Each node As Xml.XmlNode In xmldoc.DocumentElement
                If node.ChildNodes(0).InnerText = CType(sort_list(i), cls_tv_channel).name Then
                    node.ChildNodes(2).InnerText = (i + 1).ToString
                    Exit For
                End If
            Next
        Next
        xmldoc.Save(e_channel_file_path)
    End Sub

    Public Sub select_channels()
        select_channels(channel_file_path)
    End Sub

    Public Sub select_channels(ByVal e_channel_file_path As String)
        ' All channels are listed, and the currently activated ones are passed as the initial
        ' selection.
        Dim list_shown As ArrayList = get_channel_list(True).get_as_arraylist
        Dim activated_list As ArrayList = get_channel_list(True).get_activated_channels_as_arraylist
        Dim selected As ArrayList = dialog_manager.show_selector(cls_translation.get_translation("tv", "select_channels_to_display"), list_shown, activated_list)
        ' An empty selection returns without saving, so this dialog never deactivates every
        ' channel.
        If selected.Count = 0 Then Return
        ' Each channel's flag is set by whether its name is in the selection: chosen channels get
        ' "1", all others "0".
        For Each node As Xml.XmlNode In xmldoc.DocumentElement
            Dim found As Boolean = False
            For Each channel As cls_tv_channel In selected
                If channel.name = node.ChildNodes(0).InnerText Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                node.ChildNodes(1).InnerText = "1"
            Else
                node.ChildNodes(1).InnerText = "0"
            End If
        Next
        xmldoc.Save(e_channel_file_path)
    End Sub

    Private Function channel_is_activated(ByVal e_channel_name As String) As Boolean
        ' No file, or no matching entry, counts as activated.
        If Not IO.File.Exists(channel_file_path) Then Return True
        Dim name_literal As String
        ' XPath 1.0 literals have no escape character, so a name containing an apostrophe is split
        ' and rejoined with concat: O'Neil becomes concat('O', "'", 'Neil').
        If e_channel_name IsNot Nothing AndAlso e_channel_name.Contains("'") Then
            name_literal = "concat('" & e_channel_name.Replace("'", "', ""'"", '") & "')"
        Else
            name_literal = "'" & e_channel_name & "'"
        End If
        Dim act_nodes As Xml.XmlNodeList = xmldoc.SelectNodes("/NewDataset/Table[chan_name=" & name_literal & "]/chan_activated")
        If act_nodes.Count <= 0 Then Return True
        Return act_nodes.Item(0).InnerText = "1"
    End Function

    Public Sub set_channels_association()
        set_channels_association(channel_file_path)
    End Sub
    Public Sub set_channels_association(ByVal e_channel_file_path As String)
        Dim epg_list As col_tv_channel = cls_program_manager.get_channel_list()
        Dim i As Integer = 0
        ' The dialog repeats until show_choice returns -1, and each pass rebuilds the list so that
        ' new associations appear.
        Do While i <> -1
            ' Only activated channels are offered for association.
            Dim list_shown As col_tv_channel = get_channel_list()
            Dim view_arraylist As New ArrayList
            For Each channel As cls_tv_channel In list_shown
                Dim channel_view As String = channel.name & " -> " & channel.epg_name
                If channel.epg_name = "" Then channel_view &= cls_translation.get_translation("tv", "unset")
                view_arraylist.Add(channel_view)
            Next
            i = dialog_manager.show_choice(cls_translation.get_translation("tv", "title_select_channel_to_associate"), view_arraylist)
            If i >= 0 Then
                Dim channel_to_associate As String = view_arraylist(i).ToString()
                ' The name is taken up to the first "->", minus the space before it: in "News ->
                ' X" the arrow is at index 5, giving Substring(0, 4) = "News".
                channel_to_associate = channel_to_associate.Substring(0, channel_to_associate.IndexOf("->") - 1)
                Dim epg_index As Integer = dialog_manager.show_choice(cls_translation.get_translation("tv", "title_select_channel_to_associate_with", channel_to_associate), epg_list.get_as_arraylist)
                If epg_index >= 0 Then
                    For Each node As Xml.XmlNode In xmldoc.DocumentElement
                        If node.ChildNodes(0).InnerText = channel_to_associate Then
                            ' The chosen EPG entry's text goes into the fourth child, and the file
                            ' is saved after each association.
                            node.ChildNodes(3).InnerText = epg_list.get_as_arraylist()(epg_index).ToString
                            Exit For
                        End If
                    Next
                    xmldoc.Save(e_channel_file_path)
                End If
            End If
        Loop
    End Sub
#End Region

#Region "navigation"
    ''' <summary>
    ''' Navigation, timeshifting and picture-in-picture members below do nothing or return False
    ''' here unless overridden.
    ''' </summary>
    Overridable Sub navigate_up()
    End Sub
    Overridable Sub navigate_down()
    End Sub
    Overridable Sub navigate_left()
    End Sub
    Overridable Sub navigate_right()
    End Sub
    Overridable Sub navigate_option()
    End Sub
    Overridable Sub navigate_ok()
    End Sub
#End Region

#Region "timeshifting"
    Overridable Function source_manage_timeshifting() As Boolean
        Return False
    End Function
    Overridable Sub start_timeshifting()

    End Sub
    Overridable Sub stop_timeshifting()

    End Sub
#End Region

#Region "pip"
    Overridable Function source_manage_pip() As Boolean
        Return False
    End Function
    Overridable Sub toggle_pip()
    End Sub

#End Region

#Region "change settings"

    Public Sub channel_toggle_activated(ByVal e_channel_code As String)
        ' Matches on the code in the fifth child. Any value other than "1" becomes "1". The file
        ' is saved even when no code matches.
        For Each node As Xml.XmlNode In xmldoc.DocumentElement
            If e_channel_code = node.ChildNodes(4).InnerText Then
                If node.ChildNodes(1).InnerText = "1" Then
                    node.ChildNodes(1).InnerText = "0"
                Else
                    node.ChildNodes(1).InnerText = "1"
                End If
                Exit For
            End If
        Next
        xmldoc.Save(channel_file_path)
    End Sub

    Public Sub channel_set_association(ByVal e_channel_code As String, ByVal e_epg_name As String)
        ' Matches by code and stores the EPG name as given. As with the other setters, xmldoc must
        ' already be loaded.
        For Each node As Xml.XmlNode In xmldoc.DocumentElement
            If e_channel_code = node.ChildNodes(4).InnerText Then
                node.ChildNodes(3).InnerText = e_epg_name
                Exit For
            End If
        Next
        xmldoc.Save(channel_file_path)
    End Sub
    Public Sub channel_set_position(ByVal e_channel_code As String, ByVal e_position As Integer)
        ' The target gets e_position, and every other channel at or above that position moves up
        ' by one; the target's old slot is not closed up. With A=1, B=2, C=3, setting C to 2 gives
        ' A=1, C=2, B=3.
        For Each node As Xml.XmlNode In xmldoc.DocumentElement
            If e_channel_code = node.ChildNodes(4).InnerText Then
                node.ChildNodes(2).InnerText = e_position.ToString
            Else
                If CInt(node.ChildNodes(2).InnerText) >= e_position Then node.ChildNodes(2).InnerText = (CInt(node.ChildNodes(2).InnerText) + 1).ToString
            End If
        Next
        xmldoc.Save(channel_file_path)
    End Sub

#End Region

End Class
End Namespace
