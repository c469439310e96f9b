''' <summary>
''' Plain holder for one video result, filled by cls_trailer.
''' </summary>
Public Class cls_result

  Public image As Drawing.Image
  Public image_url As String
  Public title As String
  Public rank As Decimal
  Public url As String
  Public [date] As String
  Public duration As String

  Public Sub New()

  End Sub
End Class
