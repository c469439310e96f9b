Imports ZalviVo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("Domotix.Tests.collection_orderer", "Domotix.Tests")>

''' <summary>
''' Runs the test classes in the order of their names, so that the one that quits the program
''' (zz_quit_tests) comes last.
''' </summary>
Public Class collection_orderer
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal e_collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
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
        wait_for(Function()
                     Try
                         Using New Net.Sockets.TcpClient("127.0.0.1", web_port)
                         End Using
                         Return True
                     Catch ex As Exception
                         Return False
                     End Try
                 End Function)
    End Sub

    ''' <summary>
    ''' Starts a stand-in of bin/ (mono e_exe e_arguments) with a watcher that ends it once this test
    ''' process is gone: the test host is killed at the end of a run, so no exit handler runs.
    ''' </summary>
    Public Shared Function start_stub(ByVal e_exe As String, ByVal e_arguments As String) As Process
        Dim l_command As String = "mono '" & Path.Combine(Application.StartupPath, e_exe) & "' " & e_arguments & " & p=$!; " & _
            "while kill -0 " & Process.GetCurrentProcess.Id & " && kill -0 $p; do sleep 1; done 2>/dev/null; kill $p"
        Return Process.Start(New ProcessStartInfo("bash", "-c """ & l_command & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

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
    ''' Waits (at most e_seconds) until e_condition holds, and tells whether it did.
    ''' </summary>
    Public Shared Function wait_for(ByVal e_condition As Func(Of Boolean), Optional ByVal e_seconds As Integer = 10) As Boolean
        Dim l_end As Date = Now.AddSeconds(e_seconds)
        While Not e_condition() And Now < l_end
            Threading.Thread.Sleep(50)
        End While
        Return e_condition()
    End Function

    Public Shared Function new_temp_dir() As String
        Dim l_dir As String = Path.Combine(Path.GetTempPath, "dmtx_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(l_dir)
        Return l_dir
    End Function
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
