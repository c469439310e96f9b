Public Class col_condition
    Inherits System.Collections.CollectionBase

    Public Event evt_condition_is_satisfied_changes(ByVal e_value As Boolean)

    ''' <summary>
    ''' Starts True, so a control is drawn before any source has reported a value.
    ''' </summary>
    Private _condition_is_satisfied As Boolean = True
    Public Property condition_is_satisfied() As Boolean
        Get
            Return _condition_is_satisfied
        End Get
        Set(ByVal Value As Boolean)
            ' The event fires only on a real change, not on every evaluation.
            If Value <> _condition_is_satisfied Then
                _condition_is_satisfied = Value
                RaiseEvent evt_condition_is_satisfied_changes(Value)
            End If
        End Set
    End Property

    Default Public Property item(ByVal e_index As Integer) As cls_condition
        Get
            Return CType(InnerList.Item(e_index), cls_condition)
        End Get
        Set(ByVal Value As cls_condition)
            InnerList.Item(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_condition)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Conditions are combined with AND. An empty collection returns True. A condition whose source
    ''' is not in e_h_sources is skipped and counts as satisfied. Any exception makes the whole
    ''' result False.
    ''' </summary>
    Public Function evaluate_conditions(ByRef e_h_sources As ZalviVo.col_source) As Boolean
        Try
            Dim l_condition As cls_condition
            Dim l_source_name As String
            Dim l_source_type As String
            Dim l_equal As Object
            For Each l_condition In InnerList
                ' The whole expression is read as one source name, so "{temp}" looks up "temp".
                l_source_name = l_condition.expression.Replace("{", "").Replace("}", "") ' on parse le nom de la source
                If e_h_sources.Contains(l_source_name) Then
                    If TypeOf e_h_sources.item(l_source_name).value Is String Then
                        ' An empty string is written back as Nothing in the shared source
                        ' collection, so "" and a null value behave the same from here on.
                        If e_h_sources.item(l_source_name).value.ToString = "" Then
                            e_h_sources.item(l_source_name).value = Nothing
                        End If
                    End If
                    If Not IsNothing(e_h_sources.item(l_source_name).value) Then      'c'est le cas classique sans image
                        l_source_type = e_h_sources.item(l_source_name).value.GetType.ToString
                        Select Case l_source_type
                            Case "System.Drawing.Bitmap"
                                ' For an image, only a condition with equal Nothing decides
                                ' anything. It returns reverse directly, so True ends evaluation
                                ' without checking the remaining conditions.
                                If Not IsNothing(e_h_sources.item(l_source_name).value) And IsNothing(l_condition.equal) Then
                                    Return l_condition.reverse
                                End If
                            Case Else
                                ' A condition without equal compares against "", held in l_equal
                                ' so the condition itself is left unchanged for later evaluations.
                                l_equal = l_condition.equal
                                If IsNothing(l_equal) Then
                                    l_equal = ""
                                End If
                                ' Values are compared as text, so 1 and "1" match. With reverse
                                ' set, the values must differ.
                                If Not l_condition.reverse And e_h_sources.item(l_source_name).value.ToString <> l_equal.ToString Then
                                    Return False
                                End If
                                If l_condition.reverse And e_h_sources.item(l_source_name).value.ToString = l_equal.ToString Then
                                    Return False
                                End If
                        End Select
                    Else
                        ' When the source is null, a plain condition passes only if equal is
                        ' Nothing. A reversed one passes only if equal is not Nothing.
                        If Not l_condition.reverse And Not IsNothing(l_condition.equal) Then 'la source est null et la condition teste !null
                            Return False
                        End If

                        If l_condition.reverse And IsNothing(l_condition.equal) Then
                            Return False
                        End If
                    End If

                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
