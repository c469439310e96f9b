' Describes one skin and loads its resources from the folder in path, which must end with a
' separator because file names are appended to it directly. install downloads the skin archive,
' removes the old skin folder and unpacks the archive. load_skin_fonts copies the skin's fonts to
' a scratch folder and registers them in a font collection and name table owned by the caller. The
' templates property reads skin_template.xml on first use. Install progress and failures are shown
' through the dialog manager; font and template errors only go to the log.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Collections
Imports System.Xml
Imports ZalviVo
Imports DomotixTools

Public Class cls_skin
    Public name As String
    Public author As String
    Public path As String
    Public screenshot As Image
    Public version As String = "1.0"

    Public is_installed As Boolean = True
    Public newer_version_available As Boolean = False
    Public zip_url As String

    Private col_fonts As Drawing.Text.PrivateFontCollection
    Private t_fonts As Hashtable

    Private _templates As col_template

    Public ReadOnly Property templates() As col_template
        Get
            If IsNothing(_templates) Then
                load_templates()
            End If
            Return _templates
        End Get
    End Property

    ''' <summary>
    ''' Stops and returns False at the first failed step, leaving later steps undone. The archive is
    ''' saved as skin.zip in the skins folder and unpacked there, not into the skin's own folder, so
    ''' the paths inside the archive decide where the files land.
    ''' </summary>
    Public Function install(ByVal e_skins_folder As String) As Boolean
        Me.unload_fonts()
        cls_binder.dialog_manager.show_wait("Téléchargement du skin en cours...")
        Dim zip_file As String = e_skins_folder & "\skin.zip"
        If cls_http.instance.download_file(Me.zip_url, zip_file) = False Then
            cls_binder.dialog_manager.show_info("Impossible de télécharger le skin")
            Return False
        End If
        Dim skin_directory As String = e_skins_folder & "\" & Me.name
        Try
            ' Guards the recursive delete below, so only a folder that resolves strictly under the
            ' skins folder is removed.
            If is_inside_folder(e_skins_folder, skin_directory) = False Then
                cls_binder.dialog_manager.show_info("Impossible de supprimer le dossier du skin")
                Return False
            End If
            If Directory.Exists(skin_directory) = True Then
                Directory.Delete(skin_directory, True)
            End If
        Catch ex As Exception
            cls_binder.dialog_manager.show_info("Impossible de supprimer le dossier du skin")
            Return False
        End Try
        cls_binder.dialog_manager.show_wait("Extraction des fichiers du skin en cours..")
        If cls_zip.unzip(zip_file, e_skins_folder) = False Then
            cls_binder.dialog_manager.show_info("Impossible d'extraire les fichiers du skin")
            Return False
        End If
        cls_binder.dialog_manager.show_wait("Suppression des fichiers temporaires..")
        System.IO.File.Delete(zip_file)
        cls_binder.dialog_manager.close_wait()
        Return True
    End Function

    ''' <summary>
    ''' Disposes the caller's collection and writes a new one back through e_col_fonts, while
    ''' e_t_fonts is filled in place and keyed by lower-case family name. The scratch folder is
    ''' wiped and recreated first and must end with a separator. A font that fails to copy or load
    ''' is logged and skipped. Returns True whenever it finishes.
    ''' </summary>
    Public Function load_skin_fonts(ByRef e_col_fonts As Drawing.Text.PrivateFontCollection, ByRef e_t_fonts As Hashtable, ByVal e_font_directory As String) As Boolean
        col_fonts = e_col_fonts
        t_fonts = e_t_fonts
        If IsNothing(col_fonts) = False Then
            col_fonts.Dispose()
            t_fonts.Clear()
        End If
        If Directory.Exists(e_font_directory) = True Then
            Directory.Delete(e_font_directory, True)
        End If
        Directory.CreateDirectory(e_font_directory)
        col_fonts = New Drawing.Text.PrivateFontCollection()
        Dim fonts_directory As String = Me.path & "fonts"
        If Directory.Exists(fonts_directory) Then
            For Each font_file As String In Directory.GetFiles(fonts_directory)
                Try
                    Dim temp_font_file As String = e_font_directory & System.IO.Path.GetFileName(font_file)
                    System.IO.File.Copy(font_file, temp_font_file)
                    col_fonts.AddFontFile(temp_font_file)
                    ' Families lists every family loaded so far, so all of them are rescanned
                    ' after each file, and a name already in the table keeps its first FontFamily.
                    For Each font_family As Drawing.FontFamily In col_fonts.Families
                        If t_fonts.ContainsKey(font_family.Name.ToLower) = False Then
                            t_fonts.Add(font_family.Name.ToLower, font_family)
                        End If
                    Next font_family
                Catch ex As Exception
                    cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors du chargement de la police " & font_file & " : " & ex.Message)
                End Try
            Next font_file
        End If
        e_col_fonts = col_fonts
        Return True
    End Function

    Public Sub unload_fonts()

    End Sub

    ''' <summary>
    ''' Example: folder C:\skins and path C:\skins\Blue give base C:\skins\ and full C:\skins\Blue,
    ''' so the result is True. An empty skin name gives C:\skins\, which trims to C:\skins and is
    ''' shorter than the base, so False. A name using .. that resolves outside fails the prefix
    ''' test.
    ''' </summary>
    Private Shared Function is_inside_folder(ByVal e_folder As String, ByVal e_path As String) As Boolean
        ' Both paths are compared with the system's separator, whichever the caller wrote.
        e_folder = e_folder.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        e_path = e_path.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        Dim base_path As String = System.IO.Path.GetFullPath(e_folder & "\").TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        Dim full_path As String = System.IO.Path.GetFullPath(e_path).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
        Return full_path.Length >= base_path.Length AndAlso full_path.StartsWith(base_path, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds one template per child of the root's &lt;controls&gt; element, named by its name
    ''' attribute and keeping the XML node. A missing file gives an empty collection. A missing
    ''' &lt;controls&gt; element or name attribute raises an error, which is logged, and any
    ''' templates added before it are kept.
    ''' </summary>
    Public Sub load_templates()
        _templates = New col_template()
        Try
            Dim template_path As String = Me.path & "skin_template.xml"
            If File.Exists(template_path) Then
                'load and read the file
                Dim xdoc As New XmlDocument
                xdoc.Load(template_path)

                'retrieve data from xml document
                Dim xnode_root As XmlNode, xnode_templates_root As XmlNode = Nothing, xnode_template As XmlNode

                'retrieve <controls> node
                For Each xnode_root In xdoc.DocumentElement.ChildNodes
                    If xnode_root.Name.ToLower = "controls" Then xnode_templates_root = xnode_root
                Next

                For Each xnode_template In xnode_templates_root.ChildNodes
                    Dim objTemplate As New cls_template()
                    objTemplate.name = xnode_template.Attributes("name").Value
                    objTemplate.node = xnode_template
                    Me._templates.add(objTemplate)
                Next
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de charger le fichier des template: " & ex.Message)
        End Try
    End Sub

End Class
