''' <summary>
''' Configuration form for a cls_usbuirt receiver that lists every command name with whether a code
''' is already learned for it. Double-clicking a row learns a code, and received actions are echoed
''' to a monitor box. Interval changes are written back and saved. obj must be assigned before the
''' form loads, because Load dereferences it.
''' </summary>
Public Class frm_usbuirt_config

    Public WithEvents obj As cls_usbuirt

#Region " IHM "
    Public Sub fill_command_list()

        lstv.Items.Clear()
        Dim objs As Array = [Enum].GetNames(GetType(enum_action_commands))
        For i = 0 To objs.Length - 1
            Dim item As New ListViewItem
            item.Text = objs.GetValue(i).ToString
            ' The enum member name is the key, and learn_action receives the same text.
            If obj.does_action_exist(item.Text) Then
                item.SubItems.Add("Oui")
                item.ForeColor = Color.Green
            Else
                item.SubItems.Add("Non")
                item.ForeColor = Color.Red
            End If
            lstv.Items.Add(item)
        Next

    End Sub
#End Region


    Private Sub frm_usbuirt_config_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fill_command_list()
        ' Setting this value triggers txt_min_interval_ValueChanged, which copies the same
        ' interval back and saves.
        txt_min_interval.Value = obj.min_interval
    End Sub

    Private Sub lstv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstv.DoubleClick
        Dim item = lstv.SelectedItems(0)
        ' Confirmation is asked only for rows marked Oui; answering No keeps the existing code.
        If item.SubItems(1).Text.ToLower = "oui" Then
            If MsgBox("Un code est déja associé à cette commande, souhaitez vous l'écraser ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        End If
        obj.learn_action(item.Text)
        fill_command_list()
    End Sub

    Private Sub obj_evt_action_received(ByVal e_action As enum_action_commands) Handles obj.evt_action_received
        ' New actions are prepended, so the most recent one is on top.
        txt_moniteur.Text = e_action.ToString & vbCrLf & txt_moniteur.Text
    End Sub

    Private Sub txt_repeat_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_repeat.ValueChanged
        ' ValueChanged can fire while obj is still Nothing; in that case nothing is saved.
        If IsNothing(obj) Then
            Exit Sub
        End If
        obj.save()
    End Sub

    Private Sub txt_min_interval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_min_interval.ValueChanged
        If IsNothing(obj) Then
            Exit Sub
        End If
        obj.min_interval = CInt(txt_min_interval.Value)
        obj.save()
    End Sub
End Class
