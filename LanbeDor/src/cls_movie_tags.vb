' Holds one film's data as plain fields filled by a source or the cache, and formats them as
' display text. get_text_small returns exactly what get_text returns.
Imports System.Drawing

Public Class cls_movie_tags
    Public num As Integer
    Public title As String
    Public synopsis As String
    Public year As Integer
    Public image As Image
    Public duration As String
    Public realisator As String
    Public actors As String
    Public category As String
    Public url As String
    Public path As String
    Public seen_duration As String
    Public cinema_hours As String
    Public cinema As String
    Public trailer_url As String

    ''' <summary>
    ''' Builds the lines year - category, duration, director and actors, then an optional showtimes
    ''' block, then the synopsis. Every &amp;nbsp; entity is replaced with a space.
    ''' </summary>
    Public Function get_text() As String
        Dim result As String

        result = ""
        result &= Me.year & " - " & Me.category & vbNewLine
        result &= Me.duration & vbNewLine
        result &= "De " & Me.realisator & vbNewLine
        result &= "Avec " & Me.actors & vbNewLine & vbNewLine

        ' In Visual Basic, Nothing <> "" is False, so a cinema that is either unset or empty omits
        ' the showtimes block.
        If Me.cinema <> "" Then
            result &= vbNewLine & "Horaire pour " & Me.cinema & vbNewLine & cinema_hours & vbNewLine
        End If

        result &= vbNewLine & Me.synopsis & vbNewLine

        result = result.Replace("&nbsp;", " ")

        Return result
    End Function

    Public Function get_text_small() As String
        Return get_text()
    End Function
End Class
