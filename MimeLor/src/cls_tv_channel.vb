Imports ZalviVo

Namespace MimeLor
<Serializable()> Public Class cls_tv_channel : Implements IComparable, System.Runtime.Serialization.ISerializable
    Shared _logo_directory_url As String = ""
    Private Shared ReadOnly Property logo_directory_url() As String
        Get
            ' The web service is asked again on each access until it returns a URL, because a
            ' failure leaves the empty value.
            If _logo_directory_url = "" Then
                Dim ws As New ws_tv.ws_tv
                Try
                    _logo_directory_url = ws.get_channel_logo_directory
                Catch ex As Exception
                    cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérer l'url du dossier des logos TV")
                End Try
            End If
            Return _logo_directory_url
        End Get
    End Property
    Public Shared logo_directory As String

    '---- Comparer method to sort tv_channels by position
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim other As cls_tv_channel
        other = CType(obj, cls_tv_channel)
        If position = other.position Then
            Return 0
        Else
            If position < other.position Then
                Return -1
            Else
                Return 1
            End If
        End If
    End Function
    '---- tv channel name
    Public name As String
    '---- tv chanel epg name (for description)
    Public epg_name As String
    '---- logo of the channel
    Public img As Image
    '---- code of the channel
    Public code As String

    '---- chanel position in tv guide
    Public position As Integer
    '---- indicate if the channel is enabled or not
    Public activated As Boolean

    '---- get the logo of channel from his name
    Public Shared Function get_channel_logo(ByVal e_channel_name As String) As Image
        ' Any failure is logged and returns Nothing.
        Try
            ' The file name comes from the formatted name, e.g. "TF1 Séries" gives
            ' "tf1series.gif".
            e_channel_name = format_channel_name(e_channel_name)
            ' logo_directory is joined without a separator, so it must end with one.
            Dim local_path As String = logo_directory + e_channel_name + ".gif"
            If IO.File.Exists(local_path) = True Then
                Try
                    Return DomotixTools.cls_image.load_image(local_path, True)
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                If IO.Directory.Exists(logo_directory) = False Then
                    IO.Directory.CreateDirectory(logo_directory)
                End If

                Dim logo_url As String = logo_directory_url + e_channel_name + ".gif"
                ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("tv", "downloading_channel_logo", e_channel_name))
                If DomotixTools.cls_http.instance.download_file(logo_url, local_path) = True Then
                    Return DomotixTools.cls_image.load_image(local_path, False)
                Else
                    ' When the download fails, the built-in placeholder is saved under this
                    ' channel's file name. Later calls then load it locally and never retry the
                    ' download.
                    Dim no_logo_stream As System.IO.Stream
                    Dim no_logo As Image
                    no_logo_stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("MimeLor.no_logo.gif")
                    no_logo = Image.FromStream(no_logo_stream)
                    Try
                        ' GDI+ gets a stream: given the path, it would not read it as the
                        ' program's files do.
                        Using l_stream As New IO.FileStream(local_path, IO.FileMode.Create)
                            no_logo.Save(l_stream, Imaging.ImageFormat.Gif)
                        End Using
                    Catch ex As Exception
                        cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de l'enregistremetn du logo pour la chaine : " + e_channel_name)
                    End Try
                    get_channel_logo = DomotixTools.cls_image.load_image(local_path, False)
                    cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver l'image pour la chaine: " + e_channel_name)
                End If
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la récupération de la chaine: " + e_channel_name + " : " + ex.Message)
        End Try
    End Function

    '---- to suppress accent of a string
    Public Shared Function supprime_accent(ByVal e_txt As String) As String
        ' Only these lowercase characters are handled. Uppercase accented letters are kept.
        e_txt = e_txt.Replace("é", "e")
        e_txt = e_txt.Replace("ô", "o")
        e_txt = e_txt.Replace("î", "i")
        e_txt = e_txt.Replace("/", "")
        e_txt = e_txt.Replace("è", "e")
        e_txt = e_txt.Replace(">", "")
        e_txt = e_txt.Replace("-", "")
        e_txt = e_txt.Replace(".", "")
        e_txt = e_txt.Replace("'", "")
        e_txt = e_txt.Replace("ê", "e")
        Return e_txt
    End Function
    '---- to suppress accent and spaces of name
    Public Shared Function format_channel_name(ByVal e_ch_name As String) As String
        Return supprime_accent(e_ch_name).ToLower.Replace(" ", "")
    End Function

    '---- override of tostring to return name
    Public Overrides Function ToString() As String
        Return Me.name
    End Function

    '---- nothing to save
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
    End Sub

    '---- nothing to load
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    End Sub

    '---- standard new
    Public Sub New()
    End Sub
End Class

Public Class col_tv_channel : Inherits CollectionBase

    Public Sub New()
    End Sub
    Public Default Property item(ByVal e_index As Integer) As cls_tv_channel
        Get
            Return CType(InnerList(e_index), cls_tv_channel)
        End Get
        Set(ByVal Value As cls_tv_channel)
            InnerList(e_index) = Value
        End Set

    End Property

    '---- to add new tv channel
    Public Sub add(ByVal e_value As cls_tv_channel)
        InnerList.Add(e_value)
        ' Re-sorting on each add keeps the list ordered by position. Channels sharing a position
        ' may end up in either order.
        InnerList.Sort()
    End Sub

    '---- get all channel as arraylist if needed
    Public Function get_as_arraylist() As ArrayList
        Dim channel As cls_tv_channel
        Dim arr As New ArrayList
        For Each channel In List
            arr.Add(channel)
        Next
        Return arr
    End Function

    '---- get all activated channel as arraylist if needed
    Public Function get_activated_channels_as_arraylist() As ArrayList
        Dim channel As cls_tv_channel
        Dim arr As New ArrayList
        For Each channel In List
            If channel.activated = True Then
                arr.Add(channel)
            End If
        Next
        Return arr
    End Function
    '---- try to find the channel with epg name
    Public Function get_channel_by_epg_name(ByVal e_epg_name As String) As cls_tv_channel
        Dim channel As cls_tv_channel
        For Each channel In List
            ' Case-insensitive comparison. The first channel in position order wins.
            If channel.epg_name.ToLower = e_epg_name.ToLower Then
                Return channel
            End If
        Next
        Return Nothing
    End Function
    '---- try to find the channel with his position
    Public Function get_channel_by_position(ByVal e_position As Integer) As cls_tv_channel
        Dim channel As cls_tv_channel
        For Each channel In List
            If channel.position = e_position Then
                Return channel
            End If
        Next
        Return Nothing
    End Function
    '---- try to find the channel with his name
    Public Function get_channel_by_name(ByVal e_name As String) As cls_tv_channel
        Dim channel As cls_tv_channel
        For Each channel In List
            If channel.name.ToLower = e_name.ToLower Then
                Return channel
            End If
        Next
        Return Nothing
    End Function
    '---- try to find the channel with his code
    Public Function get_channel_by_code(ByVal e_code As String) As cls_tv_channel
        Dim channel As cls_tv_channel
        For Each channel In List
            If channel.code.ToLower = e_code.ToLower Then
                Return channel
            End If
        Next
        Return Nothing
    End Function
    '---- try to find the channel
    '---- this function try to find the channel with four methods :
    '---- 1. try to find the channel with his name
    '---- 2. try to find the channel with his epg name
    '---- 3. try to find the channel with his code
    '---- 4. try to find the channel with his position
    Public Function find_channel(ByVal e_value As String) As cls_tv_channel
        Dim channel As cls_tv_channel
        channel = get_channel_by_name(e_value)
        If Not IsNothing(channel) Then Return channel
        channel = get_channel_by_epg_name(e_value)
        If Not IsNothing(channel) Then Return channel
        channel = get_channel_by_code(e_value)
        If Not IsNothing(channel) Then Return channel
        If IsNumeric(e_value) Then
            ' CInt rounds, so "3.7" looks up position 4.
            channel = get_channel_by_position(CInt(e_value))
            If Not IsNothing(channel) Then Return channel
        End If
        Return Nothing
    End Function
End Class
End Namespace
