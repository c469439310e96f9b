''' <summary>
''' Started by navigator.restart_domotix with the process id of the Domotix that is closing: waits
''' for that process to end, then starts AlriLor.exe again from the same folder.
''' </summary>
Module main
    Sub Main(ByVal e_args As String())
        If e_args.Length > 0 Then
            Try
                ' Mono's WaitForExit returns at once for a process that is not this one's child: the
                ' process is looked for again until it is gone, which throws.
                Do
                    Process.GetProcessById(CInt(e_args(0))).WaitForExit()
                    Threading.Thread.Sleep(200)
                Loop
            Catch ex As ArgumentException
            End Try
        End If
        ' The folder is taken from this program's own path, which the caller may write with "\".
        Dim l_folder As String = IO.Path.GetDirectoryName(GetType(main).Assembly.Location.Replace("\"c, IO.Path.DirectorySeparatorChar))
        Dim l_start As New ProcessStartInfo(IO.Path.Combine(l_folder, "AlriLor.exe"))
        l_start.UseShellExecute = False
        l_start.WorkingDirectory = l_folder
        Process.Start(l_start)
    End Sub
End Module
