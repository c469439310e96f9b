' Stand-in for the DwellNet CM11A library: the X10 powerline interface on a serial port is a
' device that can't be attached here. Cm11 takes the commands sent to it ("A3 On", "A3 Off",
' "A3 Dim25", "A3 Brighten25"), keeps each unit's level (0 to 100) in levels, and reports what
' the other transmitters of the line send (a bell push, a remote) through its notification events,
' as the interface does: those commands are handed to hear(), or written one a line to the file
' x10_<port>.txt beside the program, which is read every half second while the port is open.
Public Delegate Sub Cm11DeviceNotificationEventDelegate(ByVal address As String)
Public Delegate Sub Cm11BrightenOrDimNotificationEventDelegate(ByVal address As String, ByVal percent As Integer)

Public Class Cm11
    Public Event OnReceived As Cm11DeviceNotificationEventDelegate
    Public Event OffReceived As Cm11DeviceNotificationEventDelegate
    Public Event DimReceived As Cm11BrightenOrDimNotificationEventDelegate
    Public Event BrightenReceived As Cm11BrightenOrDimNotificationEventDelegate

    ''' <summary>
    ''' Level of each unit on the line, by address ("A3"): the line outlives the interface.
    ''' </summary>
    Public Shared levels As New Hashtable
    Public Shared opened As Cm11

    Private WithEvents tim_line As System.Windows.Forms.Timer
    Private line_file As String
    Private line_read As Long

    Public Sub Open(ByVal e_port As String)
        opened = Me
        line_file = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "x10_" & e_port & ".txt")
        If IO.File.Exists(line_file) Then line_read = New IO.FileInfo(line_file).Length
        tim_line = New System.Windows.Forms.Timer With {.Interval = 500, .Enabled = True}
    End Sub

    ''' <summary>
    ''' Sends a command on the line; the interface reports nothing of what it sends itself.
    ''' </summary>
    Public Sub Execute(ByVal e_command As String)
        apply(e_command)
    End Sub

    Public Sub WaitUntilIdle()
    End Sub

    ''' <summary>
    ''' A command sent by another transmitter of the line: the unit takes it and it is reported.
    ''' </summary>
    Public Sub hear(ByVal e_command As String)
        Dim l_match = apply(e_command)
        If IsNothing(l_match) Then Exit Sub
        Dim l_address As String = l_match.Groups(1).Value.ToUpper
        Select Case l_match.Groups(2).Value.ToLower
            Case "on" : RaiseEvent OnReceived(l_address)
            Case "off" : RaiseEvent OffReceived(l_address)
            Case "dim" : RaiseEvent DimReceived(l_address, CInt(l_match.Groups(3).Value))
            Case Else : RaiseEvent BrightenReceived(l_address, CInt(l_match.Groups(3).Value))
        End Select
    End Sub

    Private Shared Function apply(ByVal e_command As String) As Text.RegularExpressions.Match
        Dim l_match = Text.RegularExpressions.Regex.Match(e_command.Trim, "^([A-Pa-p]\d+) (On|Off|Dim|Brighten) ?(\d*)$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not l_match.Success Then Return Nothing
        Dim l_address As String = l_match.Groups(1).Value.ToUpper
        Dim l_level As Integer = If(levels.ContainsKey(l_address), CInt(levels(l_address)), 0)
        Dim l_amount As Integer = If(l_match.Groups(3).Value = "", 0, CInt(l_match.Groups(3).Value))
        Select Case l_match.Groups(2).Value.ToLower
            Case "on" : l_level = 100
            Case "off" : l_level = 0
            Case "dim" : l_level = Math.Max(0, l_level - l_amount)
            Case Else : l_level = Math.Min(100, l_level + l_amount)
        End Select
        levels(l_address) = l_level
        Return l_match
    End Function

    Private Sub tim_line_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tim_line.Tick
        If Not IO.File.Exists(line_file) OrElse New IO.FileInfo(line_file).Length <= line_read Then Exit Sub
        Using l_stream As New IO.FileStream(line_file, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            l_stream.Seek(line_read, IO.SeekOrigin.Begin)
            Dim l_text As String = New IO.StreamReader(l_stream).ReadToEnd
            line_read = l_stream.Length
            For Each l_line As String In l_text.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                hear(l_line)
            Next
        End Using
    End Sub
End Class
