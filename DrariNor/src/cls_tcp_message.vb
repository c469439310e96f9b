' Carries one message between peers (sender, recipient, type, timestamp and two parameters) and
' converts it to and from binary serialization data and an XML element named dmtx_msg. WriteXml
' and ReadXml must agree on element order: timestamp, from, to, msg_type, param1, param2_type,
' param2. The text in param2_type picks how param2 is encoded and how it is rebuilt. param1 always
' travels as text, so a non-string param1 comes back as its ToString form. Both XML methods
' swallow exceptions, so a failure leaves a partly written element or a partly filled message.
Imports System.Net.Sockets
Imports System.Text
Imports System.Runtime.Serialization


<Serializable()> _
Public Class cls_tcp_message : Implements Runtime.Serialization.ISerializable, System.Xml.Serialization.IXmlSerializable

    Public timestamp As Integer
    Public [from] As String
    Public [to] As String
    Public [msg_type] As enum_tcp_msg_type
    ''' <summary>
    ''' param1 starts as an empty string so WriteXml's param1.ToString() works on a fresh message; a
    ''' Nothing param1 would throw there and end the write.
    ''' </summary>
    Public param1 As Object = ""
    Public param2 As Object = ""

    Public Shared seq_msg As Short = 1

    ''' <summary>
    ''' The XML serializer creates IXmlSerializable types through this parameterless constructor and
    ''' then calls ReadXml to fill them.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each field is stored under a key matching its name; the deserializing constructor reads the
    ''' same keys back, so renaming a key here means renaming it there too.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Try

            info.AddValue("timestamp", timestamp)

            info.AddValue("from", [from])
            info.AddValue("to", [to])
            info.AddValue("msg_type", [msg_type])
            info.AddValue("param1", [param1])
            info.AddValue("param2", [param2])

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Called by the formatter during deserialization. msg_type is read back as text and parsed by
    ''' name into enum_tcp_msg_type, the type of the field's default value.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)


        timestamp = info.GetInt16("timestamp")

        [from] = info.GetString("from")
        [to] = info.GetString("to")
        msg_type = [Enum].Parse(msg_type.GetType, info.GetString("msg_type"))
        param1 = info.GetValue("param1", GetType(Object))
        param2 = info.GetValue("param2", GetType(Object))

    End Sub

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Steps the reader forward one node so that dmtx_msg can be opened. Each ReadElementString
    ''' then expects its element in exactly the order WriteXml wrote. The timestamp text is
    ''' converted to Integer implicitly.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        Dim param2_type As String
        Dim uncoded_string As String
        Dim bytes As Byte()
        Dim memory_stream As System.IO.MemoryStream


        Dim prop As DomotixTools.col_sh_data
        Dim xml_node As System.Xml.XmlNode
        Dim inner_str As String
        Dim xml_doc As System.Xml.XmlDocument

        Try
            reader.Read()
            reader.ReadStartElement("dmtx_msg")

            timestamp = reader.ReadElementString("timestamp")
            [from] = reader.ReadElementString("from")
            [to] = reader.ReadElementString("to")
            msg_type = [Enum].Parse(GetType(enum_tcp_msg_type), reader.ReadElementString("msg_type"))
            param1 = reader.ReadElementString("param1")
            param2_type = reader.ReadElementString("param2_type")

            ' Matches on the lower-cased type name that WriteXml stored. For example, a Boolean
            ' True is written with param2_type System.Boolean and param2 True, and comes back
            ' through CBool as True.
            Select Case param2_type.ToLower
                Case "system.boolean"
                    param2 = CBool(reader.ReadElementString("param2"))
                Case "system.int32"
                    param2 = CInt(reader.ReadElementString("param2"))
                Case "system.string"
                    param2 = reader.ReadElementString("param2")
                Case "system.drawing.bitmap"
                    uncoded_string = reader.ReadElementString("param2")
                    ' These are the bytes of the 100 by 100 JPEG thumbnail that WriteXml produced,
                    ' so the rebuilt image is that thumbnail, not the original bitmap.
                    bytes = System.Convert.FromBase64String(uncoded_string)
                    memory_stream = New System.IO.MemoryStream(bytes)
                    param2 = System.Drawing.Image.FromStream(memory_stream)
                    ' The stream stays open: the image reads from it for as long as it lives.

                Case "zalvivo.cls_sh_data"
                    prop = New DomotixTools.col_sh_data()
                    ' ReadInnerXml returns the col_sh_data markup inside param2 and moves the
                    ' reader past param2's end tag, so no ReadEndElement follows in this branch.
                    inner_str = reader.ReadInnerXml()
                    xml_doc = New System.Xml.XmlDocument()
                    ' With the resolver set to Nothing, LoadXml does not fetch external DTDs or
                    ' entities.
                    xml_doc.XmlResolver = Nothing
                    xml_doc.LoadXml(inner_str)

                    ' ChildNodes(0) is the col_sh_data element, and each child is an sh_data
                    ' element. A child missing its key or value attribute throws, which ends the
                    ' read. Values come back as strings.
                    For Each xml_node In xml_doc.ChildNodes(0).ChildNodes
                        prop.add(xml_node.Attributes("key").Value, xml_node.Attributes("value").Value)
                    Next
                    param2 = prop
                Case "zalvivo.domotixproperties.col_listview_data"
                    ' The list reads its own rows back (DrariNor does not reference ZalviVo).
                    param2 = Activator.CreateInstance(Type.GetType("ZalviVo.DomotixProperties.col_listview_data, ZalviVo"))
                    ' Steps inside param2 so that the list's own ReadXml starts on its root
                    ' element; ReadEndElement then consumes param2's closing tag.
                    reader.ReadStartElement("param2")
                    CType(param2, System.Xml.Serialization.IXmlSerializable).ReadXml(reader)
                    reader.ReadEndElement()
                Case Else
                    ' For an unknown or empty type, the param2 element is still consumed so that
                    ' the closing dmtx_msg tag comes next.
                    reader.ReadElementString("param2")
                    param2 = ""
            End Select

            reader.ReadEndElement()

        Catch ex As Exception

        End Try
        
    End Sub

    ''' <summary>
    ''' Writes one dmtx_msg element and encodes param2 by its runtime type name. Any other type, or
    ''' Nothing, is written as an empty param2_type and an empty param2, which ReadXml's Else branch
    ''' turns into an empty string.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        Dim bytes As Byte()
        Dim i As IntPtr
        Dim my_bitmap As Drawing.Bitmap
        Dim memory_stream As System.IO.MemoryStream
        Dim xml_serializer As Xml.Serialization.XmlSerializer

        Try
            writer.WriteStartElement("dmtx_msg")

            writer.WriteElementString("timestamp", timestamp)
            writer.WriteElementString("from", [from])
            writer.WriteElementString("to", [to])
            writer.WriteElementString("msg_type", [msg_type].ToString())
            writer.WriteElementString("param1", param1.ToString())

            If Not IsNothing(param2) Then
                Select Case param2.GetType().ToString().ToLower
                    Case "system.boolean", "system.string", "system.int32"
                        ' The type name keeps its original casing, for example System.Int32;
                        ' ReadXml lower-cases it before matching.
                        writer.WriteElementString("param2_type", param2.GetType().ToString())
                        writer.WriteElementString("param2", param2.ToString())

                    Case "system.drawing.bitmap"

                        memory_stream = New System.IO.MemoryStream
                        Try
                            my_bitmap = param2
                            ' The thumbnail replaces my_bitmap, so only the thumbnail is disposed
                            ' and the bitmap held in param2 stays intact.
                            my_bitmap = my_bitmap.GetThumbnailImage(100, 100, Nothing, i)
                            my_bitmap.Save(memory_stream, Drawing.Imaging.ImageFormat.Jpeg)
                            my_bitmap.Dispose()
                            ' If thumbnailing or saving throws, bytes stays Nothing and param2 is
                            ' written as an empty element.
                            bytes = memory_stream.ToArray
                        Catch ex As Exception

                        End Try

                        writer.WriteElementString("param2_type", "system.drawing.bitmap")
                        writer.WriteStartElement("param2")
                        If Not IsNothing(bytes) Then
                            writer.WriteBase64(bytes, 0, bytes.Length)
                        End If
                        writer.WriteEndElement()

                    Case "zalvivo.domotixproperties.col_listview_data"
                        Try
                            writer.WriteElementString("param2_type", "zalvivo.domotixproperties.col_listview_data")

                            writer.WriteStartElement("param2")
                            ' The serializer writes the list's own root element inside param2,
                            ' which matches the ReadStartElement, ReadXml, ReadEndElement sequence
                            ' on the reading side.
                            xml_serializer = New Xml.Serialization.XmlSerializer(param2.GetType)
                            xml_serializer.Serialize(writer, param2)
                            writer.WriteEndElement()
                        Catch ex As Exception

                        End Try


                    Case "domotixtools.col_sh_data"
                        ' Bind parameters, in the form ReadXml takes back.
                        writer.WriteElementString("param2_type", "zalvivo.cls_sh_data")
                        writer.WriteStartElement("param2")
                        writer.WriteStartElement("col_sh_data")
                        ' Nesting is param2, then col_sh_data, then sh_data, matching the
                        ' ChildNodes(0).ChildNodes walk in ReadXml. CStr turns each value into
                        ' text.
                        For Each l_data As DomotixTools.cls_sh_data In param2
                            writer.WriteStartElement("sh_data")
                            writer.WriteAttributeString("key", l_data.key)
                            writer.WriteAttributeString("value", CStr(l_data.value))
                            writer.WriteEndElement()
                        Next
                        writer.WriteEndElement()
                        writer.WriteEndElement()

                    Case Else
                        writer.WriteElementString("param2_type", "")
                        writer.WriteElementString("param2", "")
                End Select
            Else
                ' A Nothing param2 is written as the same empty pair as an unknown type.
                writer.WriteElementString("param2_type", "")
                writer.WriteElementString("param2", "")
            End If


            writer.WriteEndElement()

        Catch ex As Exception

        End Try
        
    End Sub

End Class
