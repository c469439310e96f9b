' Picks the film source once, at construction: the Spanish scraper for espanol and the French one
' for every other language, held in current_source.
Imports DomotixTools

Public Class cls_film_search_manager
  Public current_source As cls_film_search_base
  Public Sub New(ByVal e_language As DomotixTools.cls_translation.enum_languages, ByVal e_directory As String)


    'création de la source
    Select Case e_language
      Case cls_translation.enum_languages.espanol
        Me.current_source = New cls_film_search_es(e_directory)
      Case Else
        Me.current_source = New cls_film_search_fr(e_directory)
    End Select

  End Sub
End Class
