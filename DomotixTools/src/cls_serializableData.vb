' Holds key/value pairs and a list of them with hand-written ISerializable support. Each
' GetObjectData writes named entries, and the matching (SerializationInfo, StreamingContext)
' constructor reads them back. The list writes its size as "count" followed by one entry per item
' named item_0, item_1 and so on, which the reading constructor walks in the same order. Both
' reading constructors swallow every exception, so a damaged stream yields Nothing fields or a
' shortened list instead of an error.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class cls_sh_data
    Implements ISerializable

    Public key As String
    Public value As Object

    Public Sub New()

    End Sub

    Public Sub New(ByVal e_key As String, ByRef e_value As Object)
        key = e_key
        value = e_value
    End Sub

    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("key", key)
        info.AddValue("value", value)
    End Sub

    ''' <summary>
    ''' A missing entry or failed conversion leaves key or value as Nothing.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        Try
            key = info.GetString("key")
            value = info.GetValue("value", GetType(Object))
        Catch ex As Exception
        End Try
    End Sub
End Class

<Serializable()> _
Public Class col_sh_data
    Inherits System.Collections.CollectionBase
    Implements ISerializable

    Public Sub New()

    End Sub

    Default Public Property item(ByVal e_index As Integer) As cls_sh_data
        Get
            Return CType(Me.InnerList(e_index), cls_sh_data)
        End Get
        Set(ByVal Value As cls_sh_data)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Lookup by key is linear: the getter returns the first match, or Nothing when none exists,
    ''' and the setter replaces every item with that key and adds nothing when there is none.
    ''' </summary>
    Default Public Property item(ByVal e_key As String) As cls_sh_data
        Get
            Dim data As cls_sh_data
            For Each data In Me.InnerList
                If data.key = e_key Then
                    Return data
                End If
            Next
        End Get
        Set(ByVal value As cls_sh_data)
            Dim i As Integer
            For i = 0 To Me.InnerList.Count - 1
                If CType(Me.InnerList(i), cls_sh_data).key = e_key Then
                    Me.InnerList(i) = value
                End If
            Next
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_sh_data)
        Me.InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Duplicate keys are not checked, so call ContainsKey first when keys must stay unique.
    ''' </summary>
    Public Sub add(ByVal e_key As String, ByVal e_value As Object)
        add(New cls_sh_data(e_key, e_value))
    End Sub

    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Dim i As Integer

        ' Writing count first tells the constructor how many names to read; three items are stored
        ' as count=3, item_0, item_1, item_2.
        info.AddValue("count", Me.InnerList.Count)

        For i = 0 To Me.InnerList.Count - 1
            info.AddValue("item_" & i, Me.InnerList.Item(i))
        Next

    End Sub

    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        Dim i As Integer
        Dim count As Integer

        ' An exception stops the loop, keeping the items already read.
        Try
            count = info.GetInt32("count")
            For i = 0 To count - 1
                Me.InnerList.Add(info.GetValue("item_" & i, GetType(cls_sh_data)))
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Boolean default, False, when no key matches.
    ''' </summary>
    Public Function ContainsKey(ByVal e_key As String) As Boolean
        Dim data As cls_sh_data
        For Each data In Me.InnerList
            If data.key = e_key Then
                Return True
            End If
        Next
    End Function
End Class
