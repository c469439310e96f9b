' Plain data holder for one recipe: whole-number difficulty, cost and rating, text fields for
' times, servings, ingredients and steps, an optional picture, and a favourite flag.
Imports System.Drawing
Public Class cls_receipt

    Public num As Int32
    Public name As String = ""
    Public difficulty As Int32
    Public cost As Int32
    Public note As Int32
    ''' <summary>
    ''' The three times are kept as text, not numbers, so they are copied into list rows unchanged.
    ''' </summary>
    Public time_prepare As String = ""
    Public time_burn As String = ""
    Public time_pause As String = ""
    Public summary As String = ""
    Public ingredients As String = ""
    Public explanation As String = ""
    Public person_count As String = ""
    Public image As Image
    Public is_favorite As Boolean

    Public category As String
    Public type As String

End Class
