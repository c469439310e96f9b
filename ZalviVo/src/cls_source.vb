''' <summary>
''' Holds named sources as name and value pairs, together with two collections. col_source finds
''' entries by position or by name through linear scans. col_bindable_target keeps each target only
''' once, keyed by its target_id.
''' </summary>
Public Class cls_source

  Public name As String
  Public value As Object

  Sub New()

  End Sub

  Sub New(ByVal e_name As String, ByRef e_value As Object)
    name = e_name
    value = e_value
  End Sub
End Class

Public Class col_bindable_target
  Inherits CollectionBase

  Default Public Property item(ByVal e_index As Integer) As ZalviVo.i_bindable_target
    Get
      Return CType(Me.InnerList.Item(e_index), ZalviVo.i_bindable_target)
    End Get
    Set(ByVal Value As ZalviVo.i_bindable_target)
      Me.InnerList.Item(e_index) = Value
    End Set
  End Property

  ''' <summary>
  ''' Appends only if no stored target has the same target_id, so adding the same control twice
  ''' keeps one entry.
  ''' </summary>
  Public Sub add(ByRef e_target As ZalviVo.i_bindable_target)
    Dim l_find As Boolean = False
    For Each l_target As ZalviVo.i_bindable_target In Me.InnerList
      If l_target.target_id = e_target.target_id Then
        l_find = True
        Exit For
      End If
    Next
    If Not l_find Then
      Me.InnerList.Add(e_target)
    End If
  End Sub

End Class

Public Class col_source
  Inherits CollectionBase

  Default Public Property item(ByVal e_index As Integer) As cls_source
    Get
      Return CType(Me.InnerList.Item(e_index), cls_source)
    End Get
    Set(ByVal Value As cls_source)
      Me.InnerList.Item(e_index) = Value
    End Set
  End Property

  ''' <summary>
  ''' Reading a missing name creates and appends a source whose value is Nothing, so a lookup can
  ''' grow the list. Setting replaces every entry with that name and adds nothing when no entry
  ''' matches.
  ''' </summary>
  Default Public Property item(ByVal e_name As String) As cls_source
    Get
      Dim l_source As cls_source = get_item_by_name(e_name)
      If IsNothing(l_source) Then
        l_source = New cls_source(e_name, Nothing)
        add(l_source)
      End If
      Return l_source
    End Get
    Set(ByVal Value As cls_source)
      For l_index As Integer = 0 To Me.InnerList.Count - 1
        If CType(Me.InnerList.Item(l_index), cls_source).name = e_name Then
          Me.InnerList.Item(l_index) = Value
        End If
      Next
    End Set
  End Property

  ''' <summary>
  ''' No duplicate check is made; a name lookup then returns the first match in insertion order.
  ''' </summary>
  Public Sub add(ByVal e_name As String, ByRef e_value As Object)
    Dim l_source As cls_source = New cls_source(e_name, e_value)
    add(l_source)
  End Sub

  Public Sub add(ByRef e_source As cls_source)
    Me.InnerList.Add(e_source)
  End Sub

  Private Function get_item_by_name(ByVal e_name As String) As cls_source
    For l_index As Integer = 0 To Me.InnerList.Count - 1
      If CType(Me.InnerList.Item(l_index), cls_source).name = e_name Then
        Return CType(Me.InnerList.Item(l_index), cls_source)
      End If
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Compares names only and creates no entry, so it tests for a source without adding one.
  ''' </summary>
  Public Function Contains(ByVal e_name As String) As Boolean
    For l_index As Integer = 0 To Me.InnerList.Count - 1
      Dim l_source As cls_source = CType(Me.InnerList.Item(l_index), cls_source)
      If l_source.name = e_name Then
        Return True
      End If
    Next
    Return False
  End Function

End Class
