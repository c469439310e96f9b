' Represents one entry shown by an explorer (file, folder or root) with its label, path, type,
' optional image and a table of extra data. Clone copies an item, Compare and CompareTo order
' items by label for sorting, and GetObjectData with the matching constructor save and restore
' every field, flattening the extra-data table into numbered key/value pairs.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class cls_explorer_item
    Implements ICloneable
    Implements IComparer
    Implements IComparable
    Implements ISerializable
    
    Public image As Image
    Public text, path As String
    Public type As enum_explorer_item_type

    ''' <summary>
    ''' Keys must be strings to survive serialization, as the restoring constructor reads them back
    ''' with GetString.
    ''' </summary>
    Public t_info As New Collections.Hashtable

    Public Sub New()
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim resultat As New cls_explorer_item

        ' The same Image object is shared with the clone, and Hashtable.Clone copies only the
        ' table, so keys and values in t_info are shared too.
        resultat.image = Me.image
        resultat.text = Me.text
        resultat.path = Me.path
        resultat.type = Me.type
        resultat.t_info = CType(Me.t_info.Clone, Collections.Hashtable)

        Return resultat
    End Function

    ''' <summary>
    ''' Case-sensitive, culture-aware comparison of labels; a Nothing label sorts before any text.
    ''' </summary>
    Public Overloads Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim item_1 As cls_explorer_item = CType(x, cls_explorer_item)
        Dim item_2 As cls_explorer_item = CType(y, cls_explorer_item)

        Return String.Compare(item_1.text, item_2.text)
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return String.Compare(text, CType(obj, cls_explorer_item).text)
    End Function

    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Dim t_info_entry As DictionaryEntry
        Dim nb_info As Integer

        Try
            'Sauvegarde de l'image au format binaire'
            info.AddValue("image", image)

            'Sauvegarde du nom'
            info.AddValue("text", text)

            'Sauvegarde du path'
            info.AddValue("path", path)

            'Sauvegarde du type'
            info.AddValue("type", CType(type, Integer))

            'Sauvegarde du nombre d'items dans la table de hash t_info
            info.AddValue("t_info_count", t_info.Count())

            ' Entries are numbered from 0 so the constructor can rebuild them from t_info_count
            ' alone.
            Dim enumerateur As IDictionaryEnumerator = Me.t_info.GetEnumerator
            While enumerateur.MoveNext

                t_info_entry = CType(enumerateur.Current, DictionaryEntry)

                info.AddValue("t_info_key_" + CType(nb_info, String), t_info_entry.Key)
                info.AddValue("t_info_value_" + CType(nb_info, String), t_info_entry.Value)

                nb_info += 1
            End While

        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' type is read last, so when restoring the image, a field or a t_info entry throws, the error
    ''' is swallowed and type keeps its default value.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        Dim i, nb_info As Integer

        Try
            Me.image = CType(info.GetValue("image", GetType(Image)), Image)
            Me.text = info.GetString("text")
            Me.path = info.GetString("path")
            nb_info = info.GetInt32("t_info_count")
            For i = 0 To nb_info - 1
                t_info.Add(info.GetString("t_info_key_" + CType(i, String)), info.GetValue("t_info_value_" + CType(i, String), GetType(Object)))
            Next
            Me.type = CType(info.GetInt32("type"), enum_explorer_item_type)
        Catch ex As Exception

        End Try

    End Sub

End Class
