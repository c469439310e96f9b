' Holds a module's properties and routes two kinds of name-based request to them: attaching a
' bindable target, and asking a property to push its value to its targets. A name with a dot after
' its first character is handed whole to the container named by the part before that dot, and the
' container resolves the rest. Other names are looked up here by a linear scan, where the first
' match wins. Both request methods catch exceptions and log them instead of throwing.
Imports DomotixTools

Namespace DomotixProperties
''' <summary>
''' Named property collection. It routes handler registration and refresh requests by name,
''' including "container.child" and "hashtable[key]" forms.
''' </summary>
Public Class col_properties
    Inherits CollectionBase


    ' *************************************************************************
    ' Constructions
    ' *************************************************************************
    Public Sub New()
        MyBase.New()
    End Sub

    ' *************************************************************************
    ' Properties
    ' *************************************************************************
    Default Public Property item(ByVal e_index As Integer) As cls_property
        Get
            ' Unlike the item getter of col_listview_data, an index out of range throws here
            ' through the inner ArrayList instead of returning Nothing.
            Return CType(Me.InnerList(e_index), cls_property)
        End Get
        Set(ByVal Value As cls_property)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first property with this name, or Nothing when none matches.
    ''' </summary>
    Public Function get_item_from_name(ByVal e_property_name As String) As cls_property
        ' Names are compared with =, so two properties with the same name leave the later one
        ' unreachable by name.
        For i As Integer = 0 To Me.InnerList.Count - 1
            If Me.item(i).name = e_property_name Then
                Return Me.item(i)
            End If
        Next
        Return Nothing
    End Function

    ' *************************************************************************
    ' Methods
    ' *************************************************************************
    Public Overloads Sub add(ByRef e_property As cls_property)
        ' Every overload stores the same reference in the list. None of them reassigns its ByRef
        ' argument, so the caller's variable never changes.
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_boolean)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_container)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_control)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_date)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_hashtable)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_image)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_integer)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_list)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_string)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_web)
        Me.InnerList.Add(e_property)
    End Sub

    Public Overloads Sub add(ByRef e_property As cls_property_explorer)
        Me.InnerList.Add(e_property)
    End Sub

    ''' <summary>
    ''' e_param reaches plain properties and containers only. The bracketed-key path does not pass
    ''' it on to the hashtable.
    ''' </summary>
    Public Sub add_property_handler(ByVal e_property_name As String, ByRef e_target As i_bindable_target, Optional ByVal e_param As col_sh_data = Nothing)
        Try
            ' IndexOf > 0 means a leading dot is not a separator. For "list.count", the whole name
            ' goes to the container named "list".
            If e_property_name.IndexOf(".") > 0 Then
                Dim main_property_name As String = e_property_name.Substring(0, e_property_name.IndexOf("."))
                Dim obj_property As cls_property = Me.get_item_from_name(main_property_name)
                If TypeOf (obj_property) Is cls_property_container Then
                    CType(obj_property, cls_property_container).add_property_handler(e_property_name, e_target, e_param)
                End If
            Else

                Dim property_name As String = e_property_name
                ' "current_item[title]" looks up the property "current_item".
                If e_property_name.IndexOf("[") > 0 Then
                    property_name = e_property_name.Substring(0, e_property_name.IndexOf("["))
                End If

                Dim obj_property As cls_property = Me.get_item_from_name(property_name)

                ' An unknown plain name is logged at error level and the method returns. An
                ' unknown first part of a dotted name is not logged, because the type test below
                ' is False for Nothing.
                If IsNothing(obj_property) = True Then
                    cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver la propriété " & property_name)
                    Return
                End If

                If TypeOf (obj_property) Is cls_property_hashtable AndAlso e_property_name.IndexOf("[") > 0 Then
                    ' For "current_item[title]" the key is "title". The last character is dropped
                    ' on the assumption that it is the closing bracket.
                    Dim key_name As String = e_property_name.Substring(e_property_name.IndexOf("[") + 1)
                    key_name = key_name.Substring(0, key_name.Length - 1)
                    With CType(obj_property, cls_property_hashtable)
                        .add_handler_for_key(key_name, e_target)
                    End With
                Else
                    ' This branch also handles a bracketed name on a property that is not a
                    ' hashtable. The bracket part is ignored and the handler is attached to the
                    ' whole property.
                    obj_property.add_handler(e_target, e_param)

                End If
            End If

        Catch ex As Exception
            ' Failures, including a dotted name whose first part is not a container, are logged at
            ' info level and not rethrown.
            cls_log.log(cls_log.enum_log_criticity.info, "Impossible d'ajouter un handler pour la propriété " & e_property_name & " : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Routing matches add_property_handler, but brackets are not parsed. A request for
    ''' "current_item[title]" looks up a property with that literal name, finds none, and the call
    ''' on Nothing below throws, which is then logged.
    ''' </summary>
    Public Sub update_my_information_requested(ByVal e_property_name As String)
        Try
            If e_property_name.IndexOf(".") > 0 Then
                Dim main_property_name As String = e_property_name.Substring(0, e_property_name.IndexOf("."))
                Dim obj_property As cls_property = Me.get_item_from_name(main_property_name)
                ' A dotted name whose first part is missing or is not a container does nothing
                ' here, and nothing is logged.
                If TypeOf (obj_property) Is cls_property_container Then
                    CType(obj_property, cls_property_container).update_my_information_requested(e_property_name)
                End If
            Else

                ' An unknown name leaves obj_property as Nothing. The resulting exception is
                ' caught and logged below.
                Dim obj_property As cls_property = Me.get_item_from_name(e_property_name)
                ' The property pushes its current value to its registered targets. For a list
                ' property, that push also refreshes count.
                obj_property.update_your_target()

            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.info, "Impossible d'ajouter un handler pour la propriété " & e_property_name)
        End Try
    End Sub
End Class
End Namespace
