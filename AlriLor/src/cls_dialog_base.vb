Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public MustInherit Class cls_dialog_base
    Inherits DomotixModules.cls_module

    ''' <summary>
    ''' The flag polled by the wait loops in cls_dialog.
    ''' </summary>
    Private _has_finish As Boolean
    Public Property has_finish() As Boolean
        Set(ByVal Value As Boolean)
            _has_finish = Value
            If Value = True Then
                ' Processes pending Windows messages as soon as a dialog reports it has finished.
                SendKeys.Flush()
            End If
        End Set
        Get
            Return _has_finish
        End Get
    End Property

#Region "Déclaration"

    Public Sub New(ByVal e_dialog_name As String)
        MyBase.New(e_dialog_name, "", "")
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
    End Sub

#End Region

End Class
