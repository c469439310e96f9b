Namespace MimeLor
''' <summary>
''' One programme of the guide, as cls_program_manager reads it from tbl_program.
''' </summary>
Public Class cls_program
    Public num As Integer
    ''' <summary>
    ''' The guide's channel name; tv replaces it with a channel code before a notification.
    ''' </summary>
    Public channel As String
    Public title As String
    Public summary As String
    Public category As String
    Public year As String
    Public actors As String
    Public director As String
    Public age_limit As String
    Public day As Date
    Public time_start As Date
    Public time_stop As Date
    Public picture As Image

    ''' <summary>
    ''' Percentage of the programme already shown, from 0 before it starts to 100 after it ends.
    ''' </summary>
    Public Function get_progress() As Integer
        If Now <= time_start Then Return 0
        If Now >= time_stop Then Return 100
        Return CInt(Now.Subtract(time_start).TotalSeconds * 100 / time_stop.Subtract(time_start).TotalSeconds)
    End Function

    ''' <summary>
    ''' Length in whole minutes.
    ''' </summary>
    Public Function get_duration() As Integer
        Return CInt(DateDiff(DateInterval.Minute, time_start, time_stop))
    End Function
End Class
End Namespace
