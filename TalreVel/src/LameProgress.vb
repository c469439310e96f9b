' Exposes the fields of one regular-expression match over an encoder progress line as typed
' properties. The match is kept as given, and each property reads one numbered capture group on
' every access. Groups 1–3 are converted with CInt and group 8 with CSng. The time and ETA groups
' are returned as raw text.
Imports System.Text.RegularExpressions

Public Class LameProgress

    Private _m As Match
    Public ReadOnly Property FrameCurrent() As Integer
        Get
            Return CInt(_m.Groups(1).Value)
        End Get
    End Property
    Public ReadOnly Property FrameMax() As Integer
        Get
            Return CInt(_m.Groups(2).Value)
        End Get
    End Property
    Public ReadOnly Property PercentDone() As Integer
        Get
            Return CInt(_m.Groups(3).Value)
        End Get
    End Property
    Public ReadOnly Property CPUTime() As String
        Get
            Return _m.Groups(4).Value
        End Get
    End Property
    Public ReadOnly Property CPUEstimate() As String
        Get
            Return _m.Groups(5).Value
        End Get
    End Property
    Public ReadOnly Property REALTime() As String
        Get
            Return _m.Groups(6).Value
        End Get
    End Property
    Public ReadOnly Property REALEstimate() As String
        Get
            Return _m.Groups(7).Value
        End Get
    End Property
    Public ReadOnly Property PlayCPU() As Single
        Get
            Return CSng(_m.Groups(8).Value)
        End Get
    End Property

    Public ReadOnly Property ETA() As String
        Get
            Return _m.Groups(9).Value
        End Get
    End Property

    ''' <summary>
    ''' Conversion is deferred to each property read, so group text that CInt or CSng cannot parse
    ''' throws from that property rather than from here.
    ''' </summary>
    Public Sub New(ByVal m As Match)
        _m = m
    End Sub


End Class
