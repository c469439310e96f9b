Imports ZalviVo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("Domotix.Tests.collection_orderer", "Domotix.Tests")>

''' <summary>
''' Runs the test classes in the order of their names, so that the one that quits the program
''' (zz_quit_tests) comes last; before them, notes what bin/ holds (test_env.keep_bin).
''' </summary>
Public Class collection_orderer
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal e_collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        test_env.keep_bin()
        Return e_collections.OrderBy(Function(c) c.DisplayName)
    End Function
End Class

''' <summary>
''' Runs the tests as the program runs: its folder (Application.StartupPath, taken by Mono from the
''' command line) is bin/, where the build puts AlriLor.exe, and the log is opened first (cls_log
''' shows a message box until then), as main.vb does.
''' </summary>
Public Class test_env
    Private Shared is_ready As Boolean

    <Runtime.InteropServices.DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    Public Shared Sub init()
        If is_ready Then Exit Sub
        mono_runtime_set_main_args(1, New String() {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AlriLor.exe")})
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & web_port)
        ' The test host may have read the default proxy already: it is read again from http_proxy.
        Net.WebRequest.DefaultWebProxy = Net.WebRequest.GetSystemWebProxy()
        cls_log.init_log()
        is_ready = True
    End Sub

    Private Shared _web_port As Integer
    Private Shared web_process As Process

    ''' <summary>
    ''' Port of this test run's own web stand-in: a free one, taken once. The TCP tests use ports
    ''' above it.
    ''' </summary>
    Public Shared ReadOnly Property web_port() As Integer
        Get
            If _web_port = 0 Then
                Dim l_listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
                l_listener.Start()
                _web_port = CType(l_listener.LocalEndpoint, Net.IPEndPoint).Port
                l_listener.Stop()
            End If
            Return _web_port
        End Get
    End Property

    ''' <summary>
    ''' Starts this run's web stand-in (bin/stub_web.exe), stopped when the tests end; init points
    ''' http_proxy at it, as the README's start command does for the program.
    ''' </summary>
    Public Shared Sub start_web()
        If Not IsNothing(web_process) Then Exit Sub
        web_process = start_stub("stub_web.exe", CStr(web_port))
        wait_for(Function() listening(web_port))
    End Sub

    ''' <summary>
    ''' Tells whether a program of this machine listens on the TCP port e_port (without connecting).
    ''' </summary>
    Public Shared Function listening(ByVal e_port As Integer) As Boolean
        Return Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.GetActiveTcpListeners.Any(Function(e) e.Port = e_port)
    End Function

    ''' <summary>
    ''' Starts a stand-in of bin/ (mono e_exe e_arguments) with a watcher that ends it once this test
    ''' process is gone: the test host is killed at the end of a run, so no exit handler runs.
    ''' </summary>
    Public Shared Function start_stub(ByVal e_exe As String, ByVal e_arguments As String) As Process
        Dim l_command As String = "mono '" & Path.Combine(Application.StartupPath, e_exe) & "' " & e_arguments & " > /dev/null & p=$!; " & _
            "while kill -0 " & Process.GetCurrentProcess.Id & " && kill -0 $p; do sleep 1; done 2>/dev/null; kill $p"
        stubs.Add(Process.Start(New ProcessStartInfo("bash", "-c """ & l_command & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}))
        Return stubs.Last
    End Function

    Private Shared stubs As New List(Of Process)

    Private Shared program_thread As Threading.Thread

    ''' <summary>
    ''' Starts the program (main.Main, as AlriLor.exe runs it) on its own thread once, and waits for
    ''' home_menu; the tests then drive it through its modules, as the skin does.
    ''' </summary>
    Public Shared Sub start_program()
        init()
        If Not IsNothing(program_thread) Then Exit Sub
        start_web()
        ' A catalogue skin installed by an earlier run is removed, so that the program starts as built.
        If Directory.Exists(Path.Combine(Application.StartupPath, "skin/dark")) Then Directory.Delete(Path.Combine(Application.StartupPath, "skin/dark"), True)
        cls_log.finalize_log()
        Trace.Listeners.Clear()
        program_thread = New Threading.Thread(Sub() GetType(AlriLor.cls_navigator).Assembly.GetType("AlriLor.main").GetMethod("Main").Invoke(Nothing, New Object() {New String() {}}))
        program_thread.SetApartmentState(Threading.ApartmentState.STA)
        program_thread.IsBackground = True
        program_thread.Start()
        wait_for(Function() Not IsNothing(AlriLor.cls_navigator.current_screen) AndAlso AlriLor.cls_navigator.main_form.Visible, 60)
    End Sub

    Public Shared ReadOnly Property program_has_ended() As Boolean
        Get
            Return Not IsNothing(program_thread) AndAlso Not program_thread.IsAlive
        End Get
    End Property

    ''' <summary>
    ''' Waits (at most e_seconds, long enough for a busy machine) until e_condition holds, and tells
    ''' whether it did.
    ''' </summary>
    Public Shared Function wait_for(ByVal e_condition As Func(Of Boolean), Optional ByVal e_seconds As Integer = 60) As Boolean
        Dim l_end As Date = Now.AddSeconds(e_seconds)
        While Not e_condition() And Now < l_end
            Threading.Thread.Sleep(50)
        End While
        Return e_condition()
    End Function

    ''' <summary>
    ''' Drops the module as the program does when it quits; the next use creates it again from its
    ''' files, as a new start of the program does.
    ''' </summary>
    Public Shared Sub restart(ByVal e_module As String)
        Dim l_referer = cls_binder.h_modules.get_item_by_name(e_module)
        l_referer.objet.Dispose()
        l_referer.objet = Nothing
        l_referer.is_loaded = False
    End Sub

    ''' <summary>
    ''' The private field e_name of e_object (a module's worker thread or timer).
    ''' </summary>
    Public Shared Function field(ByVal e_object As Object, ByVal e_name As String) As Object
        Return e_object.GetType.GetField(e_name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(e_object)
    End Function

    Private Shared temp_dirs As New List(Of String)

    Public Shared Function new_temp_dir() As String
        Dim l_dir As String = Path.Combine(Path.GetTempPath, "dmtx_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(l_dir)
        temp_dirs.Add(l_dir)
        Return l_dir
    End Function

    Private Shared bin_entries As HashSet(Of String)
    Private Shared bin_copy As String
    Private Shared kept_at As Date

    ''' <summary>
    ''' Notes what bin/ holds and keeps a copy of it, as the tests find it, for clean_up.
    ''' </summary>
    Public Shared Sub keep_bin()
        Dim l_bin As String = AppDomain.CurrentDomain.BaseDirectory
        bin_entries = New HashSet(Of String)(Directory.GetFileSystemEntries(l_bin, "*", SearchOption.AllDirectories))
        bin_copy = new_temp_dir()
        Process.Start("cp", "-a """ & Path.Combine(l_bin, ".") & """ """ & bin_copy & """").WaitForExit()
        kept_at = Date.UtcNow
    End Sub

    ''' <summary>
    ''' At the end of the run: stops the tests' print server and stand-ins, gives bin/ back as
    ''' keep_bin found it (what the tests changed or deleted, bin/pref among them, put back, what they
    ''' added removed) and deletes the tests' temporary folders.
    ''' </summary>
    Public Shared Sub clean_up()
        Dim l_bin As String = AppDomain.CurrentDomain.BaseDirectory
        Process.Start("pkill", "-f """ & Path.Combine(l_bin, "cups/cupsd.conf") & """").WaitForExit()
        Process.Start("pidwait", "-f """ & Path.Combine(l_bin, "cups/cupsd.conf") & """").WaitForExit()
        For Each l_stub As Process In stubs
            Process.Start("pkill", "-P " & l_stub.Id).WaitForExit()
            l_stub.WaitForExit()
        Next
        For Each l_file As String In Directory.GetFiles(l_bin, "*", SearchOption.AllDirectories).Where(Function(f) File.GetLastWriteTimeUtc(f) > kept_at)
            File.Delete(l_file)
        Next
        Process.Start("cp", "-a -n """ & Path.Combine(bin_copy, ".") & """ """ & l_bin & """").WaitForExit()
        For Each l_entry As String In Directory.GetFileSystemEntries(l_bin, "*", SearchOption.AllDirectories).Except(bin_entries).Concat(temp_dirs)
            If Directory.Exists(l_entry) Then
                Directory.Delete(l_entry, True)
            ElseIf File.Exists(l_entry) Then
                File.Delete(l_entry)
            End If
        Next
    End Sub
End Class

''' <summary>
''' A control as the skin binds it: it keeps the last value pushed for each source.
''' </summary>
Public Class test_target
    Implements i_bindable_target

    Public values As New Dictionary(Of String, Object)
    Private sources As New col_source

    Public Property h_sources() As col_source Implements i_bindable_target.h_sources
        Get
            Return sources
        End Get
        Set(ByVal value As col_source)
            sources = value
        End Set
    End Property

    Public Sub update_my_information(ByVal e_name As String, ByRef e_value As Object) Implements i_bindable_target.update_my_information
        values(e_name) = e_value
    End Sub

    Public Function get_bind_parameters() As DomotixTools.col_sh_data Implements i_bindable_target.get_bind_parameters
        Return New DomotixTools.col_sh_data
    End Function

    Public ReadOnly Property target_id() As Integer Implements i_bindable_target.target_id
        Get
            Return GetHashCode()
        End Get
    End Property
End Class

''' <summary>
''' Answers the dialogs as a user would: each question takes the next of answers, whatever its
''' kind, else the next of the queue of its kind, else the cancelled answer (no, -1, "", the value
''' offered); an answer that is a Func(Of ArrayList, Object) is given the values shown. Each dialog
''' is kept in calls ("kind:message"), each info in infos. A strict one throws when a question
''' finds no answer, as none was expected.
''' </summary>
Public Class test_dialog
    Implements i_dialog, IDisposable

    Public answers, keyboard, choices, yes_no, directories, files, images As New Queue(Of Object)
    Public calls, infos As New List(Of String)
    Public searched_image As Drawing.Image
    Public strict, waiting As Boolean
    Private previous As i_dialog

    ''' <summary>
    ''' Answers in place of the dialogs answering now (the program's, once started) until Dispose.
    ''' </summary>
    Public Sub install()
        If Not cls_binder.dialog_manager Is Me Then previous = cls_binder.dialog_manager
        cls_binder.dialog_manager = Me
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If cls_binder.dialog_manager Is Me Then cls_binder.dialog_manager = previous
    End Sub

    ''' <summary>
    ''' Drops the answers left and queues e_answers.
    ''' </summary>
    Public Sub answer_with(ByVal ParamArray e_answers As Object())
        answers = New Queue(Of Object)(e_answers)
    End Sub

    Public Function has_call(ByVal e_start As String) As Boolean
        SyncLock calls
            Return calls.Exists(Function(c) c.StartsWith(e_start))
        End SyncLock
    End Function

    Private Function answer(ByVal e_call As String, ByVal e_queue As Queue(Of Object), ByVal e_cancel As Object, Optional ByVal e_values As ArrayList = Nothing) As Object
        Dim l_answer As Object = e_cancel
        SyncLock calls
            calls.Add(e_call)
            If answers.Count > 0 Then
                l_answer = answers.Dequeue
            ElseIf Not IsNothing(e_queue) AndAlso e_queue.Count > 0 Then
                l_answer = e_queue.Dequeue
            ElseIf strict Then
                Throw New InvalidOperationException("No answer for " & e_call)
            End If
        End SyncLock
        If TypeOf l_answer Is Func(Of ArrayList, Object) Then Return CType(l_answer, Func(Of ArrayList, Object))(e_values)
        Return l_answer
    End Function

    ''' <summary>
    ''' Keeps a dialog that asks nothing, and e_info when it is an info.
    ''' </summary>
    Private Sub tell(ByVal e_call As String, Optional ByVal e_info As String = Nothing)
        SyncLock calls
            calls.Add(e_call)
            If Not IsNothing(e_info) Then infos.Add(e_info)
        End SyncLock
    End Sub

    Public Function show_yes_no(ByVal e_msg As String) As Boolean Implements i_dialog.show_yes_no
        Return CBool(answer("yes_no:" & e_msg, yes_no, False))
    End Function
    Public Sub show_wait(ByVal e_msg As String) Implements i_dialog.show_wait
        tell("wait:" & e_msg)
        waiting = True
    End Sub
    Public Sub close_wait() Implements i_dialog.close_wait
        tell("close_wait")
        waiting = False
    End Sub
    Public Function show_choice(ByVal e_msg As String, ByVal e_choices As ArrayList) As Integer Implements i_dialog.show_choice
        Return CInt(answer("choice:" & e_msg, choices, -1, e_choices))
    End Function
    Public Function show_numeric(ByVal e_msg As String, ByVal e_min As Integer, ByVal e_max As Integer, ByVal e_default_value As Integer, ByVal e_unity As String, ByVal e_step As Integer) As Integer Implements i_dialog.show_numeric
        Return Math.Min(e_max, CInt(answer("numeric:" & e_msg, Nothing, e_default_value)))
    End Function
    Public Sub show_info(ByVal e_msg As String) Implements i_dialog.show_info
        tell("info:" & e_msg, e_msg)
    End Sub
    Public Function show_keyboard(ByVal e_msg As String, ByVal e_default_value As String) As String Implements i_dialog.show_keyboard
        Return CStr(answer("keyboard:" & e_msg, keyboard, ""))
    End Function
    Public Sub show_alert(ByVal e_img As Drawing.Image, ByVal e_msg As String, ByVal e_delay As Integer) Implements i_dialog.show_alert
        tell("alert:" & e_msg)
    End Sub
    Public Function show_date(ByVal e_msg As String, ByVal e_default_value As Date) As Date Implements i_dialog.show_date
        Return CDate(answer("date:" & e_msg, Nothing, e_default_value))
    End Function
    Public Function show_hour(ByVal e_msg As String, ByVal e_default_value As Date) As Date Implements i_dialog.show_hour
        Return CDate(answer("hour:" & e_msg, Nothing, e_default_value))
    End Function
    Public Function show_selector(ByVal e_msg As String, ByVal e_choices As ArrayList, Optional ByVal e_selected_items As ArrayList = Nothing) As ArrayList Implements i_dialog.show_selector
        Return CType(answer("selector:" & e_msg, Nothing, New ArrayList, e_choices), ArrayList)
    End Function
    Public Function show_directory_selector(ByVal e_msg As String) As String Implements i_dialog.show_directory_selector
        Return CStr(answer("directory:" & e_msg, directories, ""))
    End Function
    Public Function show_file_selector(ByVal e_msg As String) As String Implements i_dialog.show_file_selector
        Return CStr(answer("file:" & e_msg, files, ""))
    End Function
    Public Function show_image_selector(ByVal e_msg As String) As String Implements i_dialog.show_image_selector
        Return CStr(answer("image:" & e_msg, images, ""))
    End Function
    Public Function show_shortcut(ByVal e_msg As String, ByVal e_default_shortcut As String) As String Implements i_dialog.show_shortcut
        Return CStr(answer("shortcut:" & e_msg, Nothing, e_default_shortcut))
    End Function
    Public Sub show_sound() Implements i_dialog.show_sound
        tell("sound")
    End Sub
    Public Function show_sorter(ByVal e_msg As String, ByVal e_values As ArrayList) As ArrayList Implements i_dialog.show_sorter
        Return CType(answer("sorter:" & e_msg, Nothing, e_values, e_values), ArrayList)
    End Function
    Public Function show_image_searcher(ByVal e_msg As String, ByVal e_keyword As String) As Drawing.Image Implements i_dialog.show_image_searcher
        Return CType(answer("image_searcher:" & e_msg, Nothing, searched_image), Drawing.Image)
    End Function
End Class
