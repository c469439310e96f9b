Imports MimeTec.cls_main_remote

''' <summary>
''' Cette class regroupe des fonctions pour acceder à la télécommande principale.
''' </summary>
''' <remarks></remarks>
Public Class cls_control

    Private Shared main_remote As MimeTec.cls_main_remote

    Private Sub New()

    End Sub

    ''' <summary>
    '''     Sélectionne une télécommande donnée comme étant la télécommande utilisée sur ce driver
    ''' </summary>
    ''' <param name="e_remote_name"></param>
    ''' <remarks></remarks>
    Public Shared Sub select_remote(ByVal e_remote_name As String)
        MimeTec.cls_main_remote.select_remote(e_remote_name)
    End Sub

    ''' <summary>
    '''     Retourne la télécommande principale instanciée
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function get_main_remote() As MimeTec.cls_main_remote
        If IsNothing(main_remote) Then
            main_remote = New MimeTec.cls_main_remote
            MimeTec.cls_main_remote.select_remote("")
        End If
        Return main_remote
    End Function

    ''' <summary>
    '''     Déclare un gestionnaire d'événement pour l'évéenment main_remote.action_received
    ''' </summary>
    ''' <param name="e_id"></param>
    ''' <param name="e_handler"></param>
    ''' <remarks></remarks>
    Public Shared Sub add_action_received_handler(ByVal e_id As String, ByVal e_handler As MimeTec.cls_main_remote.dlg_action_received)
        MimeTec.cls_main_remote.add_action_received_handler(e_id, e_handler)
    End Sub

    ''' <summary>
    '''     Supprime un gestionnaire d'événement pour l'évéenment main_remote.action_received
    ''' </summary>
    ''' <param name="e_id"></param>
    ''' <remarks></remarks>
    Public Shared Sub remove_action_received_handler(ByVal e_id As String)
        MimeTec.cls_main_remote.action_received_handler.Remove(e_id)
    End Sub
End Class
