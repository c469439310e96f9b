''' <summary>
''' Logs timestamped lines through a trace listener backed by a text file in the application's
''' startup folder, and keeps an in-memory copy of all lines. init_log must succeed first; until
''' then, log only shows a message box with the text. Each log call raises evt_log_has_change with
''' the whole accumulated text, not just the new line. When show_errors is set, error lines are also
''' shown through cls_binder.dialog_manager.
''' </summary>
Public Class cls_log

    Public Enum enum_log_criticity
        debug
        info
        [error]
    End Enum

    Private Shared sw_log As System.IO.StreamWriter
    Private Shared text_logger As System.Diagnostics.TextWriterTraceListener
    Private Shared ev_log As System.Diagnostics.EventLog
    Private Shared ev_logger As System.Diagnostics.EventLogTraceListener

    Public Shared Event evt_log_has_change(ByVal e_log As String)
    ''' <summary>
    ''' Grows for the life of the process and is never cleared; the lock keeps appends and snapshots
    ''' consistent across threads.
    ''' </summary>
    Private Shared txt As New System.Text.StringBuilder
    Public Shared show_errors As Boolean = False

    Private Shared is_inited As Boolean = False
    Public Shared Function init_log() As Boolean
        Try
            sw_log = New System.IO.StreamWriter(System.Windows.Forms.Application.StartupPath & "\lorvelor_log_autosave.txt")
            text_logger = New System.Diagnostics.TextWriterTraceListener(sw_log)
            Diagnostics.Trace.Listeners.Add(text_logger)
            ' Flushes each line to the file as soon as it is written.
            Diagnostics.Trace.AutoFlush = True
            is_inited = True
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Shared Sub log(ByVal e_criticity As enum_log_criticity, ByVal e_txt As String)
        Try
            If Not is_inited Then
                MsgBox("Objet log non initialisé !!!" & vbCrLf & e_txt)
                Return
            End If

            ' For example, error with "disk full" gives "<Now> - error : disk full".
            Dim log_line As String = Now.ToString & " - " & e_criticity.ToString & " : " & e_txt
            Diagnostics.Trace.WriteLine(log_line)
            Dim log_snapshot As String
            SyncLock txt
                txt.AppendLine(log_line)
                log_snapshot = txt.ToString
            End SyncLock
            ' Raised outside the lock, so handlers do not hold it while they run.
            RaiseEvent evt_log_has_change(log_snapshot)
            Select Case e_criticity
                Case enum_log_criticity.error
                    If show_errors Then
                        If Not IsNothing(cls_binder.dialog_manager) Then
                            cls_binder.dialog_manager.show_info("Erreur: " & e_txt)
                        End If
                    End If
                Case enum_log_criticity.debug
                Case enum_log_criticity.info
                Case Else

            End Select
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub finalize_log()
        Try
            ' If init_log never succeeded, sw_log is Nothing and the exception is swallowed.
            sw_log.Close()
            sw_log = Nothing
        Catch ex As Exception
        End Try
    End Sub
End Class
