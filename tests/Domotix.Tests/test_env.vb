Imports ZalviVo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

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
        cls_log.init_log()
        is_ready = True
    End Sub

    ''' <summary>
    ''' Port of the web stand-in for this copy of the program: one per checkout, so that two
    ''' checkouts testing at once each reach their own.
    ''' </summary>
    Public Shared ReadOnly Property web_port() As Integer
        Get
            Dim l_sum As Integer = 0
            For Each l_char As Char In Application.StartupPath
                l_sum = (l_sum * 31 + AscW(l_char)) Mod 1000
            Next
            Return 18080 + l_sum
        End Get
    End Property

    ''' <summary>
    ''' Starts the web stand-in (bin/stub_web.exe) unless it already listens, and points http_proxy
    ''' at it, as the README's start command does for the program.
    ''' </summary>
    Public Shared Sub start_web()
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & web_port)
        For l_try As Integer = 0 To 50
            Try
                Using New Net.Sockets.TcpClient("127.0.0.1", web_port)
                End Using
                Exit Sub
            Catch ex As Exception
            End Try
            If l_try = 0 Then Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, "stub_web.exe") & """ " & web_port) With {.UseShellExecute = False})
            Threading.Thread.Sleep(200)
        Next
    End Sub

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
