Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

''' <summary>
''' Display-only dialog. It registers no methods, so nothing in this class sets has_finish.
''' </summary>
Public Class cls_dialog_alert
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public image As cls_property_image

#Region "Déclaration"

    Public Sub New()
        MyBase.New("dialog_alert")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        message = New cls_property_string("message", module_name)
        e_properties.add(message)
        image = New cls_property_image("image", module_name)
        e_properties.add(image)
    End Sub

#End Region

End Class
