' Typed list of cls_result built on CollectionBase: add appends to InnerList, and the default
' indexer reads or replaces by zero-based position.
Imports DomotixTools.cls_tools
Imports DomotixTools.cls_misc
Imports DomotixTools.cls_plugin
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection.Assembly
Imports System.Drawing.Image

Public Class col_result
    Inherits CollectionBase


    Public Sub add(ByVal e_value As cls_result)
        Me.InnerList.Add(e_value)
    End Sub
    Default Public Property item(ByVal e_index As Integer) As cls_result
        Get
            ' An index out of range throws from the underlying list.
            Return Me.InnerList.Item(e_index)
        End Get


        Set(ByVal Value As cls_result)
            Me.InnerList.Item(e_index) = Value

        End Set
    End Property


End Class
