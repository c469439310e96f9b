Imports System.Drawing.Printing

''' <summary>
''' Prints a recipe on the default printer: its name and picture, times, cost, difficulty, persons,
''' summary, then the ingredients and the steps, running on as many pages as they need.
''' </summary>
Public Class cls_print_receipt

    Private receipt As cls_receipt
    Private WithEvents document As PrintDocument
    Private text_left As String
    Private page_number As Integer

    Public Sub New(ByVal e_receipt As cls_receipt)
        receipt = e_receipt
        document = New PrintDocument
        document.DocumentName = e_receipt.name
    End Sub

    Public Sub print()
        text_left = receipt.summary & vbCrLf & vbCrLf & "Ingrédients :" & vbCrLf & receipt.ingredients & vbCrLf & vbCrLf & "Préparation :" & vbCrLf & receipt.explanation
        page_number = 0
        document.Print()
    End Sub

    Private Sub document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles document.PrintPage
        ' Drawn in points (the margins come in hundredths of an inch), the unit every printer
        ' driver keeps for text and pictures alike.
        e.Graphics.PageUnit = GraphicsUnit.Point
        Dim l_area As New RectangleF(e.MarginBounds.X * 0.72F, e.MarginBounds.Y * 0.72F, e.MarginBounds.Width * 0.72F, e.MarginBounds.Height * 0.72F)
        page_number += 1
        Using l_title_font As New Font(FontFamily.GenericSansSerif, 18, FontStyle.Bold), l_font As New Font(FontFamily.GenericSerif, 11)
            If page_number = 1 Then
                Dim l_top As Single = l_area.Top
                e.Graphics.DrawString(receipt.name, l_title_font, Brushes.Black, l_area.Left, l_top)
                l_top += l_title_font.GetHeight(e.Graphics) * 1.5F
                Dim l_info As String = "Préparation : " & receipt.time_prepare & "    Cuisson : " & receipt.time_burn & "    Repos : " & receipt.time_pause & vbCrLf & _
                    "Coût : " & receipt.cost & "/5    Difficulté : " & receipt.difficulty & "/5    Personnes : " & receipt.person_count
                e.Graphics.DrawString(l_info, l_font, Brushes.Black, New RectangleF(l_area.Left, l_top, l_area.Width, l_area.Height))
                l_top += l_font.GetHeight(e.Graphics) * 3
                If Not IsNothing(receipt.image) Then
                    Dim l_height As Single = Math.Min(receipt.image.Height, l_area.Height / 4)
                    Dim l_width As Single = receipt.image.Width * l_height / receipt.image.Height
                    e.Graphics.DrawImage(receipt.image, l_area.Left, l_top, l_width, l_height)
                    l_top += l_height + l_font.GetHeight(e.Graphics)
                End If
                l_area = RectangleF.FromLTRB(l_area.Left, l_top, l_area.Right, l_area.Bottom)
            End If

            ' What does not fit on this page goes on the next one.
            Dim l_chars, l_lines As Integer
            e.Graphics.MeasureString(text_left, l_font, l_area.Size, StringFormat.GenericTypographic, l_chars, l_lines)
            e.Graphics.DrawString(text_left.Substring(0, l_chars), l_font, Brushes.Black, l_area, StringFormat.GenericTypographic)
            text_left = text_left.Substring(l_chars)
            e.HasMorePages = text_left.Trim <> ""
        End Using
    End Sub

End Class
