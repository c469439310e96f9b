''' <summary>
''' Evaluates the layout formulas of the skin: numbers, the variables myheight and mywidth,
''' + - * / and parentheses. The result is rounded to an Integer; Nothing or "" gives 0.
''' </summary>
Public Class cls_calc

    Public Shared Function compute(ByVal e_formula As String, ByVal e_height As Integer, ByVal e_width As Integer) As Integer
        If IsNothing(e_formula) OrElse e_formula.Trim = "" Then Return 0
        Dim l_text As String = e_formula.ToLower.Replace(" ", "").Replace("myheight", "(" & e_height & ")").Replace("mywidth", "(" & e_width & ")")
        Dim l_pos As Integer = 0
        Dim l_result As Double = parse_sum(l_text, l_pos)
        If l_pos < l_text.Length Then Throw New FormatException("Formule invalide: " & e_formula)
        Return CInt(Math.Round(l_result))
    End Function

    Private Shared Function parse_sum(ByVal e_text As String, ByRef e_pos As Integer) As Double
        Dim l_value As Double = parse_product(e_text, e_pos)
        While e_pos < e_text.Length AndAlso (e_text(e_pos) = "+"c Or e_text(e_pos) = "-"c)
            e_pos += 1
            If e_text(e_pos - 1) = "+"c Then
                l_value += parse_product(e_text, e_pos)
            Else
                l_value -= parse_product(e_text, e_pos)
            End If
        End While
        Return l_value
    End Function

    Private Shared Function parse_product(ByVal e_text As String, ByRef e_pos As Integer) As Double
        Dim l_value As Double = parse_factor(e_text, e_pos)
        While e_pos < e_text.Length AndAlso (e_text(e_pos) = "*"c Or e_text(e_pos) = "/"c)
            e_pos += 1
            If e_text(e_pos - 1) = "*"c Then
                l_value *= parse_factor(e_text, e_pos)
            Else
                l_value /= parse_factor(e_text, e_pos)
            End If
        End While
        Return l_value
    End Function

    Private Shared Function parse_factor(ByVal e_text As String, ByRef e_pos As Integer) As Double
        If e_pos >= e_text.Length Then Throw New FormatException("Formule incomplète: " & e_text)
        If e_text(e_pos) = "-"c Then
            e_pos += 1
            Return -parse_factor(e_text, e_pos)
        End If
        If e_text(e_pos) = "("c Then
            e_pos += 1
            Dim l_value As Double = parse_sum(e_text, e_pos)
            If e_pos >= e_text.Length OrElse e_text(e_pos) <> ")"c Then Throw New FormatException("Parenthèse manquante: " & e_text)
            e_pos += 1
            Return l_value
        End If
        Dim l_start As Integer = e_pos
        While e_pos < e_text.Length AndAlso (Char.IsDigit(e_text(e_pos)) Or e_text(e_pos) = "."c)
            e_pos += 1
        End While
        If l_start = e_pos Then Throw New FormatException("Formule invalide: " & e_text)
        Return Double.Parse(e_text.Substring(l_start, e_pos - l_start), Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
