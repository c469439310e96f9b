Imports System.Text.RegularExpressions

''' <summary>
''' Runs the LAME encoder on one file: lame.exe in the folder given, else the lame of the system
''' path. Its progress lines are read into last_progress; _isRunning stays True until it has ended.
''' </summary>
Public Class LameShell
    Public InFile As String
    Public OutFile As String
    Public Options As String = ""
    Public _isRunning As Boolean = False
    Public last_progress As LameProgress

    Private lame_folder As String
    Private Shared ReadOnly progress_pattern As New Regex("(\d+)/(\d+)\s+\(\s*(\d+)%\)\|\s*([\d:]+)/\s*([\d:]+)\|\s*([\d:]+)/\s*([\d:]+)\|\s*([\d.]+)x\|\s*([\d:]+)")

    Public Sub New(ByVal e_lame_folder As String)
        lame_folder = e_lame_folder
    End Sub

    Public Sub Start()
        Dim l_exe As String = lame_folder & "lame.exe"
        If Not IO.File.Exists(l_exe) Then l_exe = "lame"
        Dim l_info As New ProcessStartInfo(l_exe, Options & " --nohist """ & native_path(InFile) & """ """ & native_path(OutFile) & """")
        l_info.UseShellExecute = False
        l_info.CreateNoWindow = True
        l_info.RedirectStandardError = True
        Dim l_process As New Process
        l_process.StartInfo = l_info
        l_process.EnableRaisingEvents = True
        AddHandler l_process.ErrorDataReceived, AddressOf lame_output
        AddHandler l_process.Exited, AddressOf lame_exited
        _isRunning = True
        Try
            l_process.Start()
            l_process.BeginErrorReadLine()
        Catch ex As Exception
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de lancer lame: " & ex.Message)
            _isRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' The encoder is a native program, so the path it is given uses the system's separator.
    ''' </summary>
    Private Shared Function native_path(ByVal e_path As String) As String
        Return e_path.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    Private Sub lame_output(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
        If IsNothing(e.Data) Then Exit Sub
        Dim l_match As Match = progress_pattern.Match(e.Data)
        If l_match.Success Then last_progress = New LameProgress(l_match)
    End Sub

    Private Sub lame_exited(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, Process).WaitForExit()
        _isRunning = False
    End Sub
End Class
