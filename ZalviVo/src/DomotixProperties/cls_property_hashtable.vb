' Hashtable property whose targets bind to single keys rather than to the whole table. binds maps
' each key to its collection of targets. On every push, each bound key present in the table is
' sent to its targets labelled module_name.name[key]. Replacing the table or adding a key handler
' triggers a push for all bound keys.
Imports DomotixTools

Namespace DomotixProperties
Public Class cls_property_hashtable
    Inherits cls_property
    Sub New(ByVal e_name As String, ByVal e_module_name As String, ByVal e_keys As String)
        MyBase.New(e_name, e_module_name)
        keys = e_keys
    End Sub
    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        Me.New(e_name, e_module_name, "")
    End Sub

    Private binds As New Hashtable
    ''' <summary>
    ''' Stored from the constructor; the two-argument constructor sets it to an empty string.
    ''' </summary>
    Public keys As String

    Private _value As New Hashtable
    Public Shadows Property value() As Hashtable
        Get
            Return _value
        End Get
        Set(ByVal Value As Hashtable)
            _value = Value
            update_your_target()
        End Set
    End Property

    ''' <summary>
    ''' Creates the target collection on the first handler for a key; later handlers for that key
    ''' join it.
    ''' </summary>
    Public Overloads Sub add_handler_for_key(ByVal e_key As String, ByRef e_target As I_bindable_target)
        If binds.ContainsKey(e_key) Then
            CType(binds(e_key), col_bindable_target).add(e_target)
        Else
            Dim my_col As New col_bindable_target
            my_col.add(e_target)
            binds.Add(e_key, my_col)
        End If
        update_your_target()
    End Sub

    Public Overrides Sub update_your_target()
        Dim myentry As DictionaryEntry
        Dim my_cursor As IDictionaryEnumerator = binds.GetEnumerator
        Dim i As Integer
        Dim my_col_target As col_bindable_target
        While my_cursor.MoveNext
            myentry = my_cursor.Current
            my_col_target = myentry.Value
            For i = 0 To my_col_target.Count - 1
                ' Bound keys missing from the table are skipped, so their targets keep the old
                ' value. For example, module salon, property temps and key kitchen give the label
                ' salon.temps[kitchen].
                If value.ContainsKey(myentry.Key) Then
                    my_col_target.Item(i).update_my_information(module_name & "." & name & "[" & myentry.Key.ToString & "]", value(myentry.Key))
                End If
            Next
        End While
    End Sub
End Class
End Namespace
