' Stand-in for the ActiveHome COM object that drives the CM15 Pro X10 interface (USB), a device
' that can't be attached here; a class with its ProgId, as COM makes it. SendAction("sendplc",
' "A3 dim 25") puts the command on the line: the unit keeps its level (0 to 100) in levels, and the
' command is reported back through RecvAction (action, device, command, amount), as the
' interface reports the traffic of the line.
<Runtime.InteropServices.ProgId("X10.ActiveHome")>
Public Class ActiveHome
    Public Event RecvAction(ByVal bszAction As Object, ByVal bszParm1 As Object, ByVal bszParm2 As Object, ByVal bszParm3 As Object, ByVal bszParm4 As Object, ByVal bszParm5 As Object, ByVal bszReserved As Object)

    ''' <summary>
    ''' Level of each unit on the line, by address ("A3").
    ''' </summary>
    Public Shared levels As New Hashtable

    Public Function SendAction(ByVal bszAction As Object, Optional ByVal bstrParam As Object = "", Optional ByVal vReserved1 As Object = Nothing, Optional ByVal vReserved2 As Object = Nothing) As Object
        Dim l_parts As String() = bstrParam.ToString.Trim.Split(" "c)
        If bszAction.ToString.ToLower <> "sendplc" Or l_parts.Length < 2 Then Return 1
        Dim l_address As String = l_parts(0).ToUpper
        Dim l_level As Integer = If(levels.ContainsKey(l_address), CInt(levels(l_address)), 0)
        Dim l_amount As Integer = If(l_parts.Length > 2, CInt(l_parts(2)), 0)
        Select Case l_parts(1).ToLower
            Case "on" : l_level = 100
            Case "off" : l_level = 0
            Case "dim" : l_level = Math.Max(0, l_level - l_amount)
            Case "bright" : l_level = Math.Min(100, l_level + l_amount)
            Case Else : Return 1
        End Select
        levels(l_address) = l_level
        RaiseEvent RecvAction("recvplc", l_address, l_parts(1), If(l_parts.Length > 2, l_parts(2), ""), "", "", "")
        Return 0
    End Function
End Class
