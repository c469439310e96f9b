' Carries the state of a playing video and exposes it to bound targets. Setting value on
' cls_property_video sends the whole cls_video_data to the first non-null target. It also copies
' the duration, picture, title and elapsed time into the info hashtable property for targets that
' read single fields. The registered on_end method turns an end-of-playback call into
' evt_video_end with the path and both times.
Imports ZalviVo.DomotixMethods
Imports DomotixTools

Namespace DomotixProperties
''' <summary>
''' Plain holder for one video; raise_video_onend lets code outside the class raise evt_video_onend.
''' </summary>
Public Class cls_video_data
    Public path As String
    Public title As String
    Public picture As Image
    Public elapsed_time As Long
    Public duration As Long
    Public Event evt_video_onend()
    Public Sub raise_video_onend()
        RaiseEvent evt_video_onend()
    End Sub
End Class

Public Class cls_property_video
    Inherits cls_property_container
    Public info As cls_property_hashtable

    Public Event evt_video_end(ByVal e_path As String, ByVal e_elapsed_time As Long, ByVal e_total_time As Long)

    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub

    ''' <summary>
    ''' Only the first non-null target is called. If none exists, info is not refreshed. info must
    ''' already exist through declare_properties before a non-null value is set.
    ''' </summary>
    Public Overrides Sub update_your_target()
        For Each obj_target As i_bindable_target In Me.targets
            If Not (IsNothing(obj_target)) Then
                obj_target.update_my_information((module_name & "." & name), _value)
                If Not IsNothing(_value) Then
                    ' Clearing before adding means info only ever holds the four keys of the
                    ' current video.
                    info.value.Clear()
                    info.value.Add("duration", _value.duration)
                    info.value.Add("picture", _value.picture)
                    info.value.Add("title", _value.title)
                    info.value.Add("elapsed_time", _value.elapsed_time)
                    info.update_your_target()
                End If
                Exit For
            End If
        Next
    End Sub

    Private _value As cls_video_data
    Public Property value() As cls_video_data
        Get
            Return _value
        End Get
        Set(ByVal e_value As cls_video_data)
            ' Every assignment pushes to targets, even when the same object is assigned again.
            _value = e_value
            Me.update_your_target()
        End Set
    End Property

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        ' Only on_end is registered here, and its first parameter must be a cls_video_data.
        e_methods.add((name & ".on_end"), AddressOf on_end, "Fin de lecture d'une vidéo", "Aucun")
    End Sub

    Public Sub on_end(ByVal e_param As Object, ByVal e_param2 As Object)
        ' A parameter of another type makes the cast throw, and Nothing casts to Nothing and then
        ' fails at the field access.
        Dim l_video As cls_video_data = CType(e_param, cls_video_data)
        RaiseEvent evt_video_end(l_video.path, l_video.elapsed_time, l_video.duration)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        info = New cls_property_hashtable("info", module_name & "." & name)
        e_properties.add(info)
    End Sub

End Class

End Namespace
