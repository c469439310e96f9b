' Maps a file key, a code and the shared current language to a string from an XML document loaded
' by register_file. get_translation builds an XPath over translation and language elements and
' reads the value attribute, then fills numbered placeholders. Found strings are cached for the
' life of the process, so later edits to the XML file are not seen. Because language is shared,
' changing it affects every caller at once.
Imports System.Xml
Imports System.IO

''' <summary>
''' Looks up strings in XML files registered under a key. Results are cached by "filekey.code.language".
''' </summary>
Public Class cls_translation
    Enum enum_languages
        francais
        espanol
        english
    End Enum

    Public Shared language As enum_languages = cls_translation.enum_languages.francais
    Private Shared xmldocs As New Hashtable
    Private Shared cache As New Hashtable

    Public Shared Sub set_language(ByVal e_language As String)
        ' Enum.Parse is case-sensitive here: "english" works and "English" throws, while a numeric
        ' string such as "2" also parses, to english.
        language = CType([Enum].Parse(GetType(cls_translation.enum_languages), e_language), cls_translation.enum_languages)
    End Sub

    Public Shared Function get_language() As String
        Return language.ToString
    End Function

    Public Shared Function get_translation(ByVal e_file_key As String, ByVal e_code As String, ByVal ParamArray params As String()) As String

        Dim key_code As String
        Dim s As String = e_code
        Dim doc As XmlDocument
        Dim str As String
        Dim node As XmlNode
        Dim i As Integer

        ' Including the language in the key keeps each language's entries apart, e.g.
        ' "menu.title.english".
        key_code = e_file_key & "." & e_code & "." & language.ToString

        If cache.ContainsKey(key_code) = True Then
            s = cache.Item(key_code).ToString
        Else
            doc = CType(xmldocs.Item(e_file_key), XmlDocument)
            ' For an unregistered file key, s still holds e_code, so the code itself comes back
            ' with its placeholders filled.
            If IsNothing(doc) = True Then
                'qd le fichier n'est pas loadé on sort
                GoTo _unload_file
            End If

            str = "/translations/translation[@code='" & e_code & "']/language[@lang='" & language.ToString & "']"
            node = doc.SelectSingleNode(str)

            If IsNothing(node) = False Then
                ' The matched element must carry a value attribute for this read to succeed.
                s = node.Attributes("value").Value
                'on l'ajout dans le cache
                Try
                    cache.Add(key_code, s)
                Catch ex As Exception
                    'le code existe déjà
                End Try
            Else
                'traduction de la cle non trouvee
            End If
        End If
_unload_file:
        ' Replacements run in index order, so "Hello {0}, {1} new" with ("user", "3") gives "Hello
        ' user, 3 new", and a param that itself contains "{1}" is replaced in the next pass.
        For i = 0 To params.Length - 1
            s = s.Replace("{" & i & "}", params(i))
        Next

        Return s
    End Function

    Public Shared Sub register_file(ByVal e_key As String, ByVal e_xml_path As String)
        Dim doc As XmlDocument
        ' A missing file is ignored silently, and a key that is already registered keeps its first
        ' document even if another path is passed.
        If File.Exists(e_xml_path) = False Then Exit Sub
        If xmldocs.ContainsKey(e_key) = False Then
            doc = New XmlDocument
            ' With no resolver, external DTDs and entities are not fetched while loading.
            doc.XmlResolver = Nothing
            doc.Load(e_xml_path)
            xmldocs.Add(e_key, doc)
        Else
                'fichier deja register
        End If
    End Sub

End Class
