' Holds generic row data for list views and defines the base class for bindable properties.
' cls_listview_data wraps a string-keyed Hashtable plus an index. It can be cloned, disposed, and
' serialized as flat numbered key/value entries. cls_property gives each property a name, a module
' name and a sequential id, and keeps its bound targets. Subclasses push their value to those
' targets through update_your_target, and adding a handler registers a target and pushes the
' current value at once.
Imports ZalviVo.DomotixMethods
Imports DomotixTools

Namespace DomotixProperties
<Serializable()> Public Class cls_listview_data
    Implements IDisposable
    Implements ICloneable
    Implements System.Runtime.Serialization.ISerializable
    ''' <summary>
    ''' Row position; Clone copies it and serialization keeps it.
    ''' </summary>
    Public index As Integer
    ''' <summary>
    ''' Field values keyed by strings such as the constants below; the default and serialization
    ''' constructors create it empty.
    ''' </summary>
    Public t_info As Hashtable
    ''' <summary>
    ''' Keys of a recipe's fields (DomotixRecette recette).
    ''' </summary>
    Public Const C_LIST_ITEM_NUM As String = "list_item_num"
    Public Const C_LIST_ITEM_COST As String = "list_item_cost"
    Public Const C_LIST_ITEM_DIFFICULTY As String = "list_item_difficulty"
    Public Const C_LIST_ITEM_EXPLANATION As String = "list_item_explanation"
    Public Const C_LIST_ITEM_INGREDIENTS As String = "list_item_ingredients"
    Public Const C_LIST_ITEM_NAME As String = "list_item_name"
    Public Const C_LIST_ITEM_NOTE As String = "list_item_note"
    Public Const C_LIST_ITEM_SUMMARY As String = "list_item_summary"
    Public Const C_LIST_ITEM_TIME_BURN As String = "list_item_time_burn"
    Public Const C_LIST_ITEM_TIME_PAUSE As String = "list_item_time_pause"
    Public Const C_LIST_ITEM_TIME_PREPARE As String = "list_item_time_prepare"
    Public Const C_LIST_ITEM_IMAGE As String = "list_item_image"
    Public Const C_LIST_ITEM_PERSON_COUNT As String = "list_item_person_count"
    Public Const C_LIST_ITEM_IS_FAVORITE As String = "list_item_is_favorite"
    ''' <summary>
    ''' Keeps the first value for a key. A second add with the same key is ignored, so each value
    ''' can be set only once.
    ''' </summary>
    Public Sub add_info(ByVal e_key As String, ByVal e_info As Object)
        If Not t_info.ContainsKey(e_key) Then
            t_info.Add(e_key, e_info)
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing for a missing key, so a stored Nothing and an absent key look the same to
    ''' callers.
    ''' </summary>
    Public Function get_info(ByVal e_key As String) As Object
        If t_info.ContainsKey(e_key) Then
            Return t_info(e_key)
        Else
            Return Nothing
        End If
    End Function
    Public Sub New()
        t_info = New Hashtable
    End Sub
    ''' <summary>
    ''' The fresh table is replaced by whatever the source object returns, so the row holds that
    ''' table rather than one of its own.
    ''' </summary>
    Public Sub New(ByRef e_object As I_listview_data)
        t_info = New Hashtable
        t_info = e_object.get_listview_data
    End Sub

    'IDisposable
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim my_object As Object
        ' Disposes each stored value that implements IDisposable and swallows any exception. The
        ' table is then dropped, so the row must not be used afterwards.
        If Not IsNothing(t_info) Then
            'on enlève toutes les références
            Try
                For Each my_object In t_info.Values
                    If (TypeOf my_object Is IDisposable) Then
                        CType(my_object, IDisposable).Dispose()
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        t_info = Nothing
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim cls_clone As New cls_listview_data
        cls_clone.index = index
        If Not IsNothing(t_info) Then
            ' Hashtable.Clone is shallow: the clone gets its own table but shares the stored value
            ' objects, so disposing either row disposes values the other still holds.
            cls_clone.t_info = t_info.Clone
        End If
        Return cls_clone
    End Function

#Region "Serialization"
    ''' <summary>
    ''' Writes the table as numbered entries. For two entries it stores index, t_info_count = 2,
    ''' then t_info_key_0/t_info_value_0 and t_info_key_1/t_info_value_1. Values must be
    ''' serializable themselves, and failures are logged instead of thrown.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Try
            info.AddValue("index", index)
            info.AddValue("t_info_count", t_info.Count)
            Dim obj_cursor As DictionaryEntry
            Dim cpt As Integer
            For Each obj_cursor In t_info
                info.AddValue("t_info_key_" & cpt, obj_cursor.Key)
                info.AddValue("t_info_value_" & cpt, obj_cursor.Value)
                cpt += 1
            Next
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la sérialisation d'un cls_listview_data : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads back the layout written by GetObjectData, reading keys as strings. If an entry fails,
    ''' the error is logged and the row keeps the entries read so far.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        t_info = New Hashtable
        Try
            index = info.GetInt32("index")
            Dim count As Integer = info.GetInt32("t_info_count")
            Dim i As Integer
            For i = 0 To count - 1
                t_info.Add(info.GetString("t_info_key_" & i), info.GetValue("t_info_value_" & i, GetType(Object)))
            Next
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la désérialisation de cls_listview_data : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
Public MustInherit Class cls_property
    Public name As String
    Public module_name As String
    Public id As Integer
    ''' <summary>
    ''' Shared by all properties: the first property built gets id 0, and each construction adds
    ''' one.
    ''' </summary>
    Private Shared id_sequence As Integer
    Protected targets As New col_bindable_target
    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        name = e_name
        module_name = e_module_name
        id = id_sequence
        id_sequence += 1
    End Sub
    ''' <summary>
    ''' Each subclass sends its value to its targets, labelled module_name.name, for example
    ''' "salon.lamp".
    ''' </summary>
    Public MustOverride Sub update_your_target()
    Public Shadows Event evt_value_has_changed()
    Protected Sub raise_evt_value_has_changed()
        RaiseEvent evt_value_has_changed()
    End Sub

    ''' <summary>
    ''' Registers the target, then pushes the value immediately so the target shows the current
    ''' state. Subclasses that loop over every target also resend the value to earlier targets. The
    ''' base ignores e_param.
    ''' </summary>
    Public Overridable Sub add_handler(ByRef e_target As I_bindable_target, Optional ByVal e_param As col_sh_data = Nothing)
        targets.add(e_target)
        update_your_target()
    End Sub
    ''' <summary>
    ''' Registers no methods by default; subclasses add named actions to e_methods.
    ''' </summary>
    Public Overridable Sub declare_methods(ByRef e_methods As col_methods)

    End Sub
End Class
End Namespace
