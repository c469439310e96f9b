' Holds the rows of a list view in order, together with a selected position, an activated row, a
' selection callback and the sort key used while sorting. Setting either index invokes the
' callback with the selected position, which is how cls_property_list keeps its current item in
' step. Rows carry a stored index set when added; sorting and removals move rows without
' renumbering it, so activation and the XML index attribute follow that stored value rather than
' the position. The collection can be cloned, binary-serialized and written to or read from XML.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports DomotixTools

Namespace DomotixProperties
<Serializable()> _
Public Class col_listview_data
    Inherits CollectionBase
    Implements IDisposable, ICloneable, ISerializable, IComparer, IXmlSerializable

    Public Delegate Sub delegate_evt_selected_index_change(ByVal e_index As Integer)

    Public selected_deeper_folder_path As String
    Public selected_file_path As String
    Public id As String
    Private sort_key As String
    Private sort_order As SortOrder
    Public target_id As String = ""

    ''' <summary>
    ''' A plain delegate field: assigning it replaces any earlier handler.
    ''' </summary>
    Public evt_selected_index_change As delegate_evt_selected_index_change

    ''' <summary>
    ''' Starts at 0 even on an empty list, where get_current_item then returns Nothing.
    ''' </summary>
    Private _selected_index As Integer = 0
    Private _activated_index As Integer = -1

    Public Property selected_index() As Integer
        Get
            Return _selected_index
        End Get
        Set(ByVal value As Integer)
            ' No range check; the callback runs on every assignment, even of the same value.
            _selected_index = value
            If IsNothing(Me.evt_selected_index_change) = False Then
                Me.evt_selected_index_change.Invoke(value)
            End If
        End Set
    End Property

    Public Property activated_index() As Integer
        Get
            Return _activated_index
        End Get
        Set(ByVal value As Integer)
            _activated_index = value
            ' Matches rows by stored index, not position: value 2 flags the row whose index is 2
            ' wherever it sits, and -1 clears every flag.
            For Each obj_data As cls_listview_data In Me.InnerList
                If obj_data.index = value Then
                    obj_data.t_info("list_item_activated") = "1"
                Else
                    obj_data.t_info("list_item_activated") = "0"
                End If
            Next
            ' The callback gets the selected position so listeners re-read a row whose activation
            ' flag may just have changed.
            If IsNothing(Me.evt_selected_index_change) = False Then
                Me.evt_selected_index_change.Invoke(Me.selected_index)
            End If
        End Set
    End Property

    Public Sub New(ByVal e_id As String)
        Me.id = e_id
    End Sub

    Public Sub New()
    End Sub

    Public Function get_current_item() As cls_listview_data
        Return Me.item(Me.selected_index)
    End Function

    Default Public Property item(ByVal e_index As Integer) As cls_listview_data
        Get
            ' Out-of-range reads give Nothing instead of throwing; the setter has no such check.
            If e_index >= 0 AndAlso e_index < Me.InnerList.Count Then
                Return CType(Me.InnerList(e_index), cls_listview_data)
            End If
            Return Nothing
        End Get
        Set(ByVal value As cls_listview_data)
            Me.InnerList(e_index) = value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_listview_data)
        e_value.index = Me.InnerList.Count
        Me.InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Disposes every row but leaves them in the list.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For index As Integer = Me.InnerList.Count - 1 To 0 Step -1
            CType(Me.InnerList(index), cls_listview_data).Dispose()
        Next
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim obj_clone As New col_listview_data(Me.id)
        ' Backing fields are written directly so cloning does not invoke the callback; the clone
        ' shares that callback with the original.
        obj_clone._activated_index = Me.activated_index
        obj_clone._selected_index = Me.selected_index
        ' Rows are copied with their own Clone; sort state, target_id and the paths are not
        ' copied.
        For Each obj_data As cls_listview_data In Me.InnerList
            obj_clone.InnerList.Add(obj_data.Clone())
        Next
        obj_clone.evt_selected_index_change = Me.evt_selected_index_change
        Return obj_clone
    End Function

    Public Sub delete_files()
        For index As Integer = Me.InnerList.Count - 1 To 0 Step -1
            Dim obj_data As cls_listview_data = CType(Me.InnerList(index), cls_listview_data)
            ' Scans from the end so removals don't shift rows still to be checked.
            If obj_data.t_info("list_item_type").ToString() = "file" Then
                Me.RemoveAt(index)
            End If
        Next
    End Sub

    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        Try
            info.AddValue("id", Me.id)
            info.AddValue("selected_deeper_folder_path", Me.selected_deeper_folder_path)
            info.AddValue("_selected_index", Me._selected_index)
            info.AddValue("_activated_index", Me._activated_index)
            ' Rows go under innerlist_0 to innerlist_n-1 along with their count, which the
            ' deserializing constructor needs to read them back.
            info.AddValue("innerlist_count", Me.InnerList.Count)
            info.AddValue("target_id", Me.target_id)
            For index As Integer = 0 To Me.InnerList.Count - 1
                info.AddValue("innerlist_" & CStr(index), Me.InnerList(index))
            Next
        Catch ex As Exception
            ' Any failure is logged and swallowed, leaving whatever was already written.
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la sérialisation d'un col_listview_data : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restores only id, target_id and the rows, so the selected and activated indices come back as
    ''' 0 and -1.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Dim item_count As Integer
        Try
            Me.id = info.GetString("id")
            Me.target_id = info.GetString("target_id")
            item_count = info.GetInt32("innerlist_count")
            For index As Integer = 0 To item_count - 1
                Dim obj_data As cls_listview_data = CType(info.GetValue("innerlist_" & CStr(index), GetType(cls_listview_data)), cls_listview_data)
                Me.InnerList.Add(obj_data)
            Next
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la désérialisation de col_listview_data : " & ex.Message)
        End Try
    End Sub

    Public Sub sort(ByVal e_key As String, ByVal e_order As SortOrder)
        Me.sort_key = e_key
        Me.sort_order = e_order
        ' The collection is its own comparer, reading the sort_key and sort_order set just above.
        Me.InnerList.Sort(Me)
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim obj_x As cls_listview_data = CType(x, cls_listview_data)
        Dim obj_y As cls_listview_data = CType(y, cls_listview_data)
        Dim result As Integer = 0

        ' Values compare as text, so "10" sorts before "9" in ascending order; "b" against "a"
        ' gives 1 ascending and -1 descending. A row lacking the key compares equal to anything.
        If obj_x.t_info.ContainsKey(Me.sort_key) AndAlso obj_y.t_info.ContainsKey(Me.sort_key) Then
            Dim value_x As String = obj_x.t_info(Me.sort_key).ToString()
            Dim value_y As String = obj_y.t_info(Me.sort_key).ToString()

            If value_x > value_y Then
                If Me.sort_order = SortOrder.Ascending Then
                    Return 1
                End If
                Return -1
            End If

            If value_x < value_y Then
                If Me.sort_order = SortOrder.Ascending Then
                    Return -1
                End If
                Return 1
            End If
        End If

        Return result
    End Function

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads back the rows WriteXml writes: values come back as text, pictures as images.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        reader.MoveToContent()
        ' The whole element under the reader is read into a node, and only its row children are
        ' used.
        For Each l_row As XmlElement In New XmlDocument().ReadNode(reader).SelectNodes("row")
            Dim l_data As New cls_listview_data
            ' The stored index is taken from the attribute rather than recomputed from the
            ' position.
            l_data.index = CInt(l_row.GetAttribute("index"))
            For Each l_info As XmlElement In l_row.SelectNodes("info")
                ' Matches the lowercased type name that WriteXml puts in the type attribute.
                If l_info.GetAttribute("type") = "system.drawing.bitmap" Then
                    l_data.add_info(l_info.GetAttribute("name"), Image.FromStream(New MemoryStream(Convert.FromBase64String(l_info.InnerText))))
                Else
                    l_data.add_info(l_info.GetAttribute("name"), l_info.InnerText)
                End If
            Next
            Me.InnerList.Add(l_data)
        Next
    End Sub

    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        Dim image_bytes As Byte() = Nothing
        Try
            ' Output shape: a row with an index attribute, holding one info per non-Nothing value
            ' with name and type attributes and a value child.
            For Each obj_data As cls_listview_data In Me
                writer.WriteStartElement("row")
                writer.WriteAttributeString("index", "", obj_data.index.ToString())
                For Each obj_entry As DictionaryEntry In obj_data.t_info
                    If IsNothing(obj_entry.Value) = False Then
                        writer.WriteStartElement("info")
                        writer.WriteAttributeString("name", "", obj_entry.Key.ToString())
                        writer.WriteAttributeString("type", "", obj_entry.Value.GetType().ToString().ToLower())
                        writer.WriteStartElement("value")
                        Select Case obj_entry.Value.GetType().ToString().ToLower()
                            Case "system.drawing.bitmap"
                                Dim obj_stream As New MemoryStream()
                                Try
                                    Dim obj_bitmap As Bitmap = CType(obj_entry.Value, Bitmap)
                                    ' Every picture is reduced to a 100 by 100 JPEG thumbnail,
                                    ' whatever its proportions; only the thumbnail is disposed,
                                    ' and the row's image stays.
                                    obj_bitmap = CType(obj_bitmap.GetThumbnailImage(100, 100, Nothing, IntPtr.Zero), Bitmap)
                                    obj_bitmap.Save(obj_stream, ImageFormat.Jpeg)
                                    obj_bitmap.Dispose()
                                    image_bytes = obj_stream.ToArray()
                                Catch ex_image As Exception
                                End Try
                                If IsNothing(image_bytes) = False Then
                                    writer.WriteBase64(image_bytes, 0, image_bytes.Length)
                                End If
                            Case Else
                                ' Other values are written as their ToString text, so ReadXml
                                ' restores them as strings.
                                writer.WriteString(obj_entry.Value.ToString())
                        End Select
                        writer.WriteEndElement()
                        writer.WriteEndElement()
                    End If
                Next
                writer.WriteEndElement()
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
