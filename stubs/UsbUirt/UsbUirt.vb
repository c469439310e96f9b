' Stand-in for the USB-UIRT infrared transceiver library, a device that can't be had here: the
' members cls_usbuirt calls, with no receiver attached, so no code is received or learned.
Public Enum CodeFormat
    Uuirt
    Pronto
End Enum

Public Enum LearnCodeModifier
    None
    ForceRaw
    ForceStruct
End Enum

Public Class ReceivedEventArgs
    Inherits EventArgs
    Public IRCode As String
End Class

Public Class LearningEventArgs
    Inherits EventArgs
    Public Progress As Integer
End Class

Public Class LearnCompletedEventArgs
    Inherits EventArgs
    Public Code As String
End Class

Public Class Controller
    Public Event Received As EventHandler(Of ReceivedEventArgs)
    Public Event Learning As EventHandler(Of LearningEventArgs)
    Public Event LearnCompleted As EventHandler(Of LearnCompletedEventArgs)

    ''' <summary>
    ''' Starts listening for a code to learn; with no receiver, none ever comes.
    ''' </summary>
    Public Sub LearnAsync(ByVal codeFormat As CodeFormat, ByVal learnCodeModifier As LearnCodeModifier, ByVal userState As Object)
    End Sub

    Public Sub Transmit(ByVal irCode As String, ByVal codeFormat As CodeFormat, ByVal repeatCount As Integer, ByVal inactivityWaitTime As TimeSpan)
    End Sub
End Class
