' Links program actions to infrared remote buttons through a USB-UIRT controller, and keeps the
' pairs in a typed dataset saved as XML in the pref folder under the startup path. init must run
' first: it loads or creates that file, restores the repeat interval and, only when the driver DLL
' is in the system folder, creates the controller and hooks its Received event. Learning runs from
' learn_action to wait_for_code and the learn handlers, then needs a second button press that
' handler_mc_received catches before the row is stored and save rewrites the file. At run time
' handler_mc_received maps each received code to an action and throttles repeats with
' min_interval.
Option Strict On
Option Explicit On

Imports UsbUirt
Imports System.Data
Imports System.IO
Public Class cls_usbuirt
    Inherits cls_remote_base


#Region "Vars"
    ''' <summary>
    ''' Minimum gap between two actions that handler_mc_received passes on. init restores it from
    ''' par_repeat and save writes it back.
    ''' </summary>
    Public min_interval As Integer = 100 'In millisecond
    Dim last_action_received As String
    Dim last_action_received_time As Long
    Dim last_action_validated_time As Long
    Dim action_repetition_count As Integer

    Public enable_turbo_mode As Boolean = True

    Dim xml_code_path As String
    ''' <summary>
    ''' Holds tbl_ircode (action, receive code, send code) and tbl_parameter, whose first row
    ''' carries par_repeat.
    ''' </summary>
    Private ds As New ds_ircode

    Private mc As UsbUirt.Controller
    ''' <summary>
    ''' handler_mc_learning_completed sets this, and wait_for_code polls it for Nothing to know when
    ''' learning has finished.
    ''' </summary>
    Private args As UsbUirt.LearnCompletedEventArgs = Nothing
    Dim code_format As UsbUirt.CodeFormat = UsbUirt.CodeFormat.Pronto
    Dim learn_code_modifier As UsbUirt.LearnCodeModifier = UsbUirt.LearnCodeModifier.ForceStruct
    ''' <summary>
    ''' handler_mc_received writes this for every code, matched or not, which ends the second wait
    ''' loop in wait_for_code. It is set to -1 on cancel.
    ''' </summary>
    Dim last_received_code As String
    Dim nb_same_received_code As Byte
    Const code_repetition As Byte = 0
    ''' <summary>
    ''' wait_for_code replaces this on each call, and handler_mc_learning reports progress to
    ''' whichever instance is current.
    ''' </summary>
    Dim f_progress As New frm_progress

#End Region
    ''' <summary>
    ''' The two forms of one button: code_to_send is the learned Pronto code, and code_to_receive is
    ''' the string the controller reports when the button is pressed.
    ''' </summary>
    Structure ircodeinfo
        Dim code_to_send As String
        Dim code_to_receive As String
    End Structure
    Public Event usbuirt_code_received(ByVal e_code As String)

#Region "Learn"
    <System.STAThreadAttribute()> _
    Public Function wait_for_code(ByVal e_action_name As String) As ircodeinfo
        Try
            ' If mc is Nothing because init found no driver, this throws into the outer Catch,
            ' which shows the driver message and returns Nothing.
            AddHandler mc.Learning, AddressOf handler_mc_learning
            AddHandler mc.LearnCompleted, AddressOf handler_mc_learning_completed

            ' Cleared so the first loop waits for this learn's completion and not an earlier one.
            args = Nothing
            f_progress = New frm_progress

            f_progress.init("Apprendre un code", "Appuyez sur le bouton que vous souhaitez lier à l'action " & e_action_name & " jusqu'à ce que le code soit appris. Veillez à mettre la télécommande à quelques centimètre du recepteur infrarouge.")

            f_progress.Show()

            Try
                Try
                    mc.LearnAsync(code_format, learn_code_modifier, args)

                Catch ex As Exception
                    ' Returns the default ircodeinfo with both fields Nothing, which learn_action
                    ' treats as the empty case.
                    Exit Function
                End Try


                last_received_code = ""

                ' Pumps the message queue so the form stays responsive and the controller's events
                ' can run, until LearnCompleted sets args or the user cancels or closes the form.
                While IsNothing(args) And f_progress.Visible And f_progress.canceled = False
                    Application.DoEvents()

                End While

                ' Removed here so that a later learn does not attach the same handlers a second
                ' time.
                RemoveHandler mc.Learning, AddressOf handler_mc_learning
                RemoveHandler mc.LearnCompleted, AddressOf handler_mc_learning_completed

                If f_progress.canceled Then
                    last_received_code = "-1"
                    GoTo fin_boucle
                End If

                ' The learned code only gives the transmit form, so this waits until
                ' handler_mc_received sees the button once more and stores the receive form in
                ' last_received_code, or the user cancels on the progress form still shown.
                While last_received_code = "" And f_progress.canceled = False
                    Application.DoEvents()
fin_boucle:
                End While

            Catch ex As Exception
                Exit Function
            End Try

            ' On cancel both fields stay Nothing, so learn_action returns False.
            If Not f_progress.canceled Then
                wait_for_code.code_to_send = args.Code
                wait_for_code.code_to_receive = last_received_code
            End If

            f_progress.Close()

            Return wait_for_code

        Catch ex As Exception
            MsgBox("Erreur lors de l'initialisation de l'USB UIRT. Etes vous sur d'avoir installé les pilotes ?", MsgBoxStyle.OkOnly)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Transmits a stored code_to_send in the same Pronto format that learning uses.
    ''' </summary>
    Public Sub send_code(ByVal ir_code As String)
        mc.Transmit(ir_code, code_format, 1, TimeSpan.Zero)
    End Sub
#End Region

#Region "Receive"
    Private Sub handler_mc_received(ByVal sender As Object, ByVal e As UsbUirt.ReceivedEventArgs)
        last_received_code = e.IRCode
        Dim l_action As String
        Dim l_action_time As Long
        Dim le_action As enum_action_commands
        Dim l_passed As Boolean

        ' For an unknown code, Select returns an empty array, so indexing (0) throws and the code
        ' is ignored. last_received_code has already been set for wait_for_code.
        Try
            'Get action associated to received code
            l_action = ds.Tables(0).Select("ir_code_to_receive = '" & e.IRCode & "'")(0).Item("ir_action").ToString
        Catch ex As Exception
            Exit Sub
        End Try

        ' ir_action must hold an enum_action_commands member name, or Parse throws.
        le_action = CType([Enum].Parse(GetType(enum_action_commands), l_action), enum_action_commands)

        'Update action informations
        l_passed = True
        l_action_time = Environment.TickCount
        last_action_received_time = l_action_time
        last_action_received = l_action
        action_repetition_count = action_repetition_count + 1

        'Validate the new action if old one has passed
        If l_passed AndAlso Environment.TickCount - last_action_validated_time > min_interval Then
            ' Throttle example: with min_interval 100 and the last validated action at tick 5000,
            ' a code at 5080 gives 80 and is dropped. A code at 5150 gives 150, so it goes to the
            ' base class and is raised as usbuirt_code_received.
            last_action_validated_time = l_action_time
            launch_evt_action_received(le_action)
            RaiseEvent usbuirt_code_received(le_action.ToString)
        End If

    End Sub

#End Region

#Region "Learn handlers"

    Private Sub handler_mc_learning(ByVal sender As Object, ByVal e As UsbUirt.LearningEventArgs)
        Try
            ' Any error from the progress form is swallowed so reporting cannot stop the learn.
            f_progress.set_progress(e.Progress)
        Catch
        End Try
    End Sub

    Private Sub handler_mc_learning_completed(ByVal sender As Object, ByVal e As UsbUirt.LearnCompletedEventArgs)
        ' Setting args ends the first polling loop in wait_for_code.
        args = e
        Beep()
        Beep()

    End Sub
#End Region

#Region "Ir codes"

    Private Function get_ircode_to_send_from_action(ByVal e_action As String) As String
        Try
            ' Returns the first matching row's send code, or an empty string when no row matches.
            Return ds.Tables("tbl_ircode").Select("ir_action = '" & e_action & "'")(0).Item("ir_code_to_send").ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function does_action_exist(ByVal e_action As String) As Boolean
        If ds.Tables("tbl_ircode").Select("ir_action = '" & e_action & "'").Length = 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the action already bound to a receive code, or an empty string if there is none.
    ''' learn_action uses this to refuse a button that is already taken.
    ''' </summary>
    Private Function does_code_to_receive_exist(ByVal e_code As String) As String
        Dim dr() As DataRow = ds.Tables("tbl_ircode").Select("ir_code_to_receive = '" & e_code & "'")

        If dr.Length = 0 Then
            Return ""
        End If

        Return dr(0).Item("ir_action").ToString
    End Function

    Public Sub reset()
        ' Clears only the in-memory table. The XML file changes only on the next save.
        ds.Tables("tbl_ircode").Rows.Clear()
        ds.Tables("tbl_ircode").AcceptChanges()
    End Sub

    Public Sub reset_action(ByVal e_action As String)
        Try
            ' Deletes the first row for the action. When there is none, the index throws and the
            ' call does nothing. Like reset, it does not write the file.
            ds.Tables("tbl_ircode").Select("ir_action = '" & e_action & "'")(0).Delete()
            ds.Tables("tbl_ircode").AcceptChanges()
        Catch
        End Try
    End Sub

    Public Sub save()
        Dim dt As DataTable = ds.Tables("tbl_parameter")

        ' Updates par_repeat in the single parameter row, or creates that row when the loaded file
        ' had none.
        If dt.Rows.Count > 0 Then
            dt.Rows(0).Item("par_repeat") = min_interval
        Else
            Dim dr As DataRow = ds.Tables("tbl_parameter").NewRow
            dr(0) = min_interval
            dt.Rows.Add(dr)
        End If

        dt = Nothing

        ds.WriteXml(xml_code_path)
    End Sub

    Public Function learn_action(ByVal e_action As String) As Boolean
        Dim ircode As ircodeinfo = wait_for_code(e_action)

        ' VB compares Nothing as equal to an empty string, so both a cancelled learn and a failed
        ' wait_for_code reach this return.
        If ircode.code_to_receive = "" And ircode.code_to_send = "" Then
            Return False
        End If

        Dim l_duplicate_action As String = does_code_to_receive_exist(ircode.code_to_receive)
        If l_duplicate_action <> "" Then
            MsgBox("Ce code est déja utilisé pour: " & l_duplicate_action)
            Return False
        End If


        If Not IsNothing(ircode) Then
            ' Each action keeps at most one row, so relearning overwrites its codes instead of
            ' adding a row.
            If does_action_exist(e_action) Then
                Dim dr As DataRow = ds.Tables("tbl_ircode").Select("ir_action = '" & e_action & "'")(0)
                dr.Item("ir_code_to_receive") = ircode.code_to_receive
                dr.Item("ir_code_to_send") = ircode.code_to_send
                dr = Nothing
            Else
                Dim dr As ds_ircode.tbl_ircodeRow = ds.tbl_ircode.Newtbl_ircodeRow
                dr.ir_action = e_action
                dr.ir_code_to_receive = ircode.code_to_receive
                dr.ir_code_to_send = ircode.code_to_send
                ds.Tables("tbl_ircode").Rows.Add(dr)
            End If

            ds.AcceptChanges()
            save()
        End If
        Return True
    End Function
#End Region

#Region "Generic sub"

    Public Overrides Sub configure()
        Dim fc As New frm_usbuirt_config
        fc.obj = Me
        fc.ShowDialog()
    End Sub

    Public Overrides Sub finish()
        Try
            ' After this, learning, sending, receiving and save can no longer use the controller
            ' or dataset.
            mc = Nothing
            ds = Nothing
        Catch
        End Try
    End Sub

    Public Overrides Sub init()
        name = "Usb UIRT"

        ' save and learn_action write to this path, so init must run before them.
        xml_code_path = Application.StartupPath & "\pref\usbuirt.xml"

        If File.Exists(xml_code_path) Then
            ds.ReadXml(xml_code_path)
            Try
                min_interval = CInt(ds.Tables("tbl_parameter").Rows(0).Item("par_repeat"))
            Catch ex As Exception
            End Try
        Else
            ' A missing file is first created from the empty dataset. A blank parameter row is
            ' then added in memory so that save later updates it instead of adding a second row.
            ds.WriteXml(xml_code_path)

            Dim dt As DataTable = ds.Tables("tbl_parameter")
            If dt.Rows.Count = 0 Then
                Dim dr As DataRow = dt.NewRow
                dt.Rows.Add(dr)
                dt.AcceptChanges()
            End If
            dt = Nothing
        End If

        'Check if driver is installed
        Dim driver_path As String

        Try
            driver_path = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\uuirtdrv.dll"

            ' Without the driver DLL, mc stays Nothing: receiving never starts, and learning ends
            ' in wait_for_code's driver message.
            If Not File.Exists(driver_path) Then Exit Sub
            mc = New UsbUirt.Controller()
        Catch ex As Exception
            Exit Sub
        End Try

        AddHandler mc.Received, AddressOf handler_mc_received
    End Sub

    Public Overrides Function enable_keyboard_control() As Boolean
        Return True
    End Function

#End Region

End Class
