' Stand-in for LorvelorMce.exe, the MCE remote's helper that the MCE remote (MimeTec cls_mce_remote)
' starts beside the program: the helper reads the MCE infrared receiver and sends each button to
' Domotix as the registered message "LorvelorMce". There is no such receiver here, so no button is
' ever sent; the helper runs until it is killed or the Domotix that started it has ended.
Module main
    Sub Main()
        ' The process that started this one is the fourth field of /proc/self/stat.
        Dim l_parent As Integer = CInt(IO.File.ReadAllText("/proc/self/stat").Split(" "c)(3))
        Try
            Do
                Process.GetProcessById(l_parent).Dispose()
                Threading.Thread.Sleep(1000)
            Loop
        Catch ex As ArgumentException
        End Try
    End Sub
End Module
