''' <summary>
''' Holds two shared helpers: one formats a second count as text and one picks a random integer.
''' </summary>
Public Class cls_tools

    Public Shared Function second_to_time(ByVal e_seconds As Integer, Optional ByVal e_show_chars As Boolean = True, Optional ByVal e_show_hours As Boolean = True) As String
        ' For 3725 seconds: 1 hour, (3725-3600)\60 = 2 minutes, and 125-120 = 5 seconds, giving
        ' "1h 2min" or "01:02:05".
        Dim int_hours As Integer = e_seconds \ 3600
        Dim int_minutes As Integer = (e_seconds - (int_hours * 3600)) \ 60
        Dim int_sencondes As Integer = e_seconds - (int_hours * 3600) - (int_minutes * 60)

        'si e_time_char on affiche par exemple "5min" ou bien "2h 35min"
        'sinon on affichera "1:05:02" ou bien "2:35:02"
        If (e_show_chars = True) Then
            If (e_show_hours = True) Then
                Return int_hours & "h " & int_minutes & "min"
            Else
                ' The hours are dropped here, not folded into the minutes, so 3725 seconds gives
                ' "2min".
                Return int_minutes & "min"
            End If
        Else
            If (e_show_hours = True) Then
                Return Format(int_hours, "00") & ":" & Format(int_minutes, "00") & ":" & Format(int_sencondes, "00")
            Else
                Return Format(int_minutes, "00") & ":" & Format(int_sencondes, "00")
            End If
        End If

    End Function

    Public Shared Function RandomNumber(ByVal MaxNumber As Integer, Optional ByVal MinNumber As Integer = 0) As Integer
        Dim temp As Integer
        ' A new Random is seeded from the current millisecond on every call, so two calls within
        ' the same millisecond return the same number.
        Dim Rnd As New System.Random(System.DateTime.Now.Millisecond)

        If MinNumber > MaxNumber Then
            temp = MinNumber
            MinNumber = MaxNumber
            MaxNumber = temp
        End If
        ' Next excludes the upper bound, so RandomNumber(10) returns 0 to 9; swapped arguments are
        ' reordered first, and equal bounds return that value.
        Return Rnd.Next(MinNumber, MaxNumber)
    End Function

End Class
