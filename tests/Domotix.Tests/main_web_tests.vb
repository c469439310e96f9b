Imports ZalviVo

''' <summary>
''' The main program's network jobs, against the web stand-in.
''' </summary>
Public Class main_web_tests

    Public Sub New()
        test_env.init()
        test_env.start_web()
    End Sub

    <Fact>
    Public Sub connection_log_and_unlog_reach_the_log_service()
        Dim l_calls As String = Path.Combine(Application.StartupPath, "web_data/ws_log/calls.txt")
        If File.Exists(l_calls) Then File.Delete(l_calls)

        cls_binder.log_connexion()
        cls_binder.unlog_connexion()

        Dim l_wait As Integer = 0
        While (Not File.Exists(l_calls) OrElse File.ReadAllText(l_calls).Split(ChrW(10)).Length < 3) And l_wait < 50
            Threading.Thread.Sleep(100)
            l_wait += 1
        End While
        Dim l_lines As String() = File.ReadAllText(l_calls).Trim.Split(ChrW(10))
        Assert.Contains(l_lines, Function(l) l.EndsWith(" log"))
        Assert.Contains(l_lines, Function(l) l.EndsWith(" unlog"))
    End Sub

End Class
