' Converts values to and from a "TypeName|payload" string. serialize prefixes the full runtime
' type name, then writes bitmaps and col_listview_data as Base64 of their bytes and every other
' type through ToString. unserialize splits at the first pipe and chooses a conversion from the
' lowercased type name, so both sides must agree on those names. Type names that unserialize does
' not know come back as the payload string.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
'''     cette class gère la serialization des données.
''' </summary>
''' <remarks></remarks>
Public Class cls_data_serializer

    ''' <summary>
    '''     Sérialize des données sous forme string
    ''' </summary>
    ''' <param name="e_data">données à sérialiser.</param>
    ''' <returns>donnée sérialisées évitant les caractères spéciaux " "</returns>
    ''' <remarks></remarks>
    Public Shared Function serialize(ByVal e_data As Object) As String
        ' The prefix is the full type name, so the Int32 value 42 becomes "System.Int32|42".
        Dim type As String = e_data.GetType.ToString
        Dim _return As String = type & "|"
        Select Case type.ToLower
            Case "system.drawing.bitmap"
                If Not IsNothing(e_data) Then
                    Try
                        Dim mstream As New MemoryStream
                        Dim bmp As Bitmap = e_data
                        ' The bitmap is saved in its own raw format, and Base64 keeps the
                        ' resulting bytes printable inside the string.
                        bmp.Save(mstream, bmp.RawFormat)
                        _return &= Convert.ToBase64String(mstream.ToArray)
                    Catch ex As Exception
                        ' If saving fails, the whole result is Nothing, without even the type
                        ' prefix.
                        _return = Nothing
                    End Try
                End If

            Case "zalvivo.domotixproperties.col_listview_data"
                Try
                    Dim binary_format As New BinaryFormatter
                    Dim mstream As New MemoryStream

                    binary_format.Serialize(mstream, e_data)
                    _return &= Convert.ToBase64String(mstream.ToArray)
                    mstream.Close()
                Catch ex As Exception
                    ' If serialization fails, the error is logged and only "type|" is returned,
                    ' which unserialize turns into Nothing because the payload is empty.
                    cls_log.log(cls_log.enum_log_criticity.[error], "Erreur lors de la sérialisation d'un col_listview_data : " & ex.Message)
                End Try

            Case Else
                ' A value round-trips only if unserialize knows its type. A Double 1.5, for
                ' example, comes back as the string "1.5".
                _return &= e_data.ToString
        End Select

        Return _return
    End Function

    ''' <summary>
    '''     Déserialize des données.
    ''' </summary>
    ''' <param name="e_data">Données à unserialiser</param>
    ''' <returns>Données déserialisée</returns>
    ''' <remarks></remarks>
    Public Shared Function unserialize(ByVal e_data As String) As Object
        Dim _return As Object = Nothing

        If Not IsNothing(e_data) Then
            ' Only the first pipe separates the type from the payload, so "System.String|a|b"
            ' yields "a|b". A string with no pipe at all yields Nothing.
            Dim index_pipe As Integer = e_data.IndexOf("|")
            If index_pipe > -1 Then
                Dim type As String = e_data.Substring(0, index_pipe)
                Dim data As String = ""
                ' An empty payload is accepted only for strings: "System.String|" gives "", while
                ' "System.Int32|" gives Nothing.
                If e_data.Length > index_pipe + 1 OrElse type.ToLower = "system.string" Then
                    data = e_data.Substring(index_pipe + 1)
                    Select Case type.ToLower
                        Case "system.boolean"
                            ' Any payload other than "false", compared case-insensitively, is read
                            ' as True, so "0" gives True.
                            If data.ToLower = "false" Then
                                _return = False
                            Else
                                _return = True
                            End If

                        Case "system.int32"
                            ' A payload that is not a valid number makes Convert throw, and
                            ' nothing in this method catches the exception.
                            _return = Convert.ToInt32(data)

                        Case "system.int16"
                            _return = Convert.ToInt16(data)

                        Case "system.int64"
                            _return = Convert.ToInt64(data)

                        Case "system.byte"
                            _return = Convert.ToByte(data)

                        Case "system.drawing.bitmap"
                            Dim mbyte() As Byte = Convert.FromBase64String(data)
                            Dim mstream As New MemoryStream(mbyte)
                            Dim img As Image = Image.FromStream(mstream)
                            ' The stream stays open: the image reads from it for as long as it lives.
                            _return = img

                        Case "zalvivo.domotixproperties.col_listview_data"
                            Dim mbyte() As Byte = Convert.FromBase64String(data)
                            Dim binary_format As New BinaryFormatter
                            Dim mstream As New MemoryStream(mbyte)
                            _return = binary_format.Deserialize(mstream)
                            mstream.Close()

                        Case Else
                            _return = data
                    End Select
                End If
            End If
        End If

        Return _return
    End Function

End Class
