Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports System.Collections
Imports ZalviVo
Imports DomotixTools
Imports System.Data.OleDb
Imports System.Threading
Imports System.Drawing

Imports System.Text.RegularExpressions

Partial Public Class recette
    Inherits cls_module


    Public WithEvents list_menu As cls_property_list_explorer

    Dim t_recette As Thread
    Dim obj_file As cls_explorer_item

    Public Sub New(ByVal e_module_directory As String)
        MyBase.new("recette", e_module_directory)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        Me.list_menu.declare_methods(e_methods)
        e_methods.add("find_receipts", AddressOf find_receipts, "Affiche la liste des recettes", "catégories pour laquelle afficher les recettes")
    End Sub

    Public Sub find_receipts(ByVal e_param As Object)

    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        Me.list_menu = New cls_property_list_explorer("list_menu", Me.module_name, obj_receipt_lib)
        e_properties.add(Me.list_menu)
        Me.list_recettes = New cls_property_list("list_recettes", Me.module_name)
        e_properties.add(Me.list_recettes)
        Me.current_category = New cls_property_string("current_category", Me.module_name)
        e_properties.add(Me.current_category)
        Me.is_downloading = New cls_property_boolean("is_downloading", Me.module_name)
        e_properties.add(Me.is_downloading)
    End Sub

    Public Overrides Sub create_objects()
        Me.obj_receipt_lib = New cls_bd_recette(Me.module_directory)
    End Sub

    Private Sub list_menu_evt_file_selected(ByVal e_obj_file As cls_explorer_item) Handles list_menu.evt_file_selected
        obj_file = e_obj_file
        ' A new selection aborts the link search still in progress before a new one starts.
        ' Background threads do not keep the process alive on exit.
        If Not IsNothing(t_urls) Then
            t_urls.Abort()
            t_urls = Nothing
        End If
        t_urls = New Thread(AddressOf find_urls)
        t_urls.IsBackground = True
        t_urls.Start()
    End Sub

    ''' <summary>
    ''' This runs on the t_urls thread and reads obj_file, which the selection handler may overwrite
    ''' on the next selection. is_downloading is True only while links are gathered, not while
    ''' recipes are read.
    ''' </summary>
    Private Sub find_urls()
        Me.is_downloading.value = True
        If obj_file.path = "search" Then
            Dim keyword As String = cls_binder.dialog_manager.show_keyboard("Rechercher une recette", "")
            current_category.value = "Résultats pour """ + keyword + """"
            Me.list_url = cls_cuisineaz.get_search_urls(keyword)
        Else
            Dim cat As cls_category = obj_file.t_info("list_item_obj")
            Me.list_url = cls_cuisineaz.get_receipts_urls(cat)
            current_category.value = cat.name
        End If
        Me.is_downloading.value = False
        ' Any recipe reader still running from an earlier selection is aborted, so only one
        ' fill_receipt_list thread works at a time.
        If Not IsNothing(t_recette) Then
            t_recette.Abort()
            t_recette = Nothing
        End If
        t_recette = New Thread(AddressOf fill_receipt_list)
        t_recette.IsBackground = True
        t_recette.Start()
    End Sub
End Class


''' <summary>
''' This holds one parsed recipe. The text fields default to "", and the integer ratings stay 0 when
''' their image is not found. Image stays Nothing without a picture, and category is never set by
''' create_receipt.
''' </summary>
Public Class cls_receipt
    Public name As String = ""
    Public difficulty As Integer
    Public cost As Integer
    Public note As Integer
    Public time_prepare As String = ""
    Public time_burn As String = ""
    Public time_pause As String = ""
    Public summary As String = ""
    Public ingredients As String = ""
    Public explanation As String = ""
    Public person_count As String = ""
    Public image As Image
    Public url As String = ""
    Public category As String
End Class

''' <summary>
''' This is a typed wrapper over CollectionBase. The item getter converts the stored object back to
''' cls_receipt.
''' </summary>
Public Class col_receipt
    Inherits CollectionBase
    Public Sub add(ByVal e_value As cls_receipt)
        MyBase.InnerList.Add(e_value)
    End Sub
    Default Public Property item(ByVal e_index As Integer) As cls_receipt
        Get
            Return MyBase.InnerList.Item(e_index)
        End Get
        Set(ByVal value As cls_receipt)
            MyBase.InnerList.Item(e_index) = value
        End Set
    End Property
End Class


Public Class cls_cuisineaz
    ''' <summary>
    ''' e_type is placed both in the match pattern and in each category url, so only links under
    ''' /Categories/&lt;e_type&gt;/ are kept. A page with no match gives an empty collection.
    ''' </summary>
    Public Shared Function get_categories(ByVal e_type As String) As col_category
        Dim obj_return As New col_category
        Dim str_page As String = cls_http.get_url("http://www.cuisineaz.com/Categories/")
        Dim pattern As String = "<li><a href=""/Categories/" + e_type + "/([^""]*)"">([^<]*)</a></li>"
        Dim r As Regex = New Regex(pattern, RegexOptions.IgnoreCase)
        If r.IsMatch(str_page) Then
            For Each mat As Match In r.Matches(str_page)
                Dim obj_cat As New cls_category
                ' Entities are decoded before tags are removed, so the name ends up as plain text.
                obj_cat.name = cls_http.replace_html_entities(mat.Groups(2).Value)
                obj_cat.name = cls_http.remove_html_tags(obj_cat.name)
                obj_cat.url = "http://www.cuisineaz.com/Categories/" + e_type + "/" + mat.Groups(1).Value
                obj_return.add(obj_cat)
            Next
        End If
        Return obj_return
    End Function

    ''' <summary>
    ''' Every /Recettes/ link on the category page is kept in page order, duplicates included. The
    ''' list holds absolute url strings and is empty when nothing matches.
    ''' </summary>
    Public Shared Function get_receipts_urls(ByVal e_cat As cls_category) As ArrayList
        Dim obj_return As New ArrayList
        Dim str_page As String = cls_http.get_url(e_cat.url)
        Dim pattern As String = "<a href=""/Recettes/([^""]*)"">([^<]*)</a>"
        Dim r As Regex = New Regex(pattern, RegexOptions.IgnoreCase)
        If r.IsMatch(str_page) Then
            For Each mat As Match In r.Matches(str_page)
                Dim str_url As String = "http://www.cuisineaz.com/Recettes/" + mat.Groups(1).Value
                obj_return.Add(str_url)
            Next
        End If
        Return obj_return
    End Function

    Public Shared Function get_search_urls(ByVal e_keyword As String) As ArrayList
        Dim obj_return As New ArrayList
        Dim i As Integer = 1
        ' Five result pages are read. Only page 1 sends the keyword, and pages 2 to 5 send just
        ' the page number.
        Do While (i <= 5)
            Dim str_url As String
            If i = 1 Then
                str_url = "http://www.cuisineaz.com/Includes/Recettes/Recherche/Resultat.aspx?" + _
                   "Action=Recherche&Texte=" + Uri.EscapeDataString(e_keyword)
            Else
                str_url = "http://www.cuisineaz.com/Includes/Recettes/Recherche/Resultat.aspx?" + _
                    "Action=ChangePage&NoPage=" & i
            End If
            Dim page As String
            page = cls_http.get_url(str_url)
            page = cls_http.get_url(str_url)
            Dim pattern As String = "<a href=""/Recettes/([^""]*)"">([^<]*)</a>"
            Dim r As Regex
            r = New Regex(pattern, RegexOptions.IgnoreCase)
            If r.IsMatch(page) Then
                For Each mat As Match In r.Matches(page)
                    Dim url As String = "http://www.cuisineaz.com/Recettes/" + mat.Groups(1).Value
                    obj_return.Add(url)
                Next
            End If
            i = (i + 1)
        Loop
        Return obj_return
    End Function

    ''' <summary>
    ''' Each field is filled independently from the downloaded page, so a missing block leaves only
    ''' that field at its default.
    ''' </summary>
    Public Shared Function create_receipt(ByVal e_url As String) As cls_receipt
        Dim recette As New cls_receipt
        Dim page As String = cls_http.get_url(e_url)
        Dim index As Integer
        recette.url = e_url
        Dim r As Regex
        Dim mat As Match
        '   <div id="titre-recette"><h1>Chou farci</h1></div>
        r = New Regex("<div id=""titre-recette""><h1>([^<]*)</h1></div>", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.name = mat.Groups(1).Value
        End If

        '       <li id="preparation">Préparation : <span>45 min</span></li>
        r = New Regex("<li id=""preparation"">([^<]*)<span>([^<]*)</span>", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.time_prepare = mat.Groups(2).Value
        End If

        '       <li id="cuisson">Cuisson : <span>1h05</span></li>
        r = New Regex("<li id=""cuisson"">([^<]*)<span>([^<]*)</span></li>", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.time_burn = mat.Groups(2).Value
        End If

        '       <div class="titre">Résumé :</div>
        '<div class="texte">Son côté populaire est incontestable, c'est pourtant un vrai plat de bistrot gastronomique. Tout son goût est en effet contenu dans les feuilles et il est primordial de veiller à la cuisson du céleri et de l'oignon avant de le consommer.<br /></div>
        r = New Regex("Résumé :</div>(.*)</div>", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.summary = mat.Groups(1).Value
            recette.summary = cls_http.replace_html_entities(recette.summary)
            recette.summary = cls_http.remove_html_tags(recette.summary)
        End If

        '       <div class="titre">Préparation :</div>
        '<div class="texte">Préparer au robot la farce composée de viande de porc et de veau, de lard fumé, de chapelure, de mie de pain coupée en petits dés, d'oeufs légèrement battus, de lait, de sel, poivre et d'épices. 

        '<br />Saisir la farce dans un moule évasé (ou un moule à brioche) en rendant bien uniformes la surface supérieure et les parois.

        '<br />Quadriller le sommet du moule au couteau.

        '<br />Poser la terrine dans un plat à four avec de l'eau froide, remettre au four.

        '<br />Tête de veau, queue, langue, oreilles sont blanchies puis bouillies ensemble avec un pied de veau coupé en deux, 1 carotte épluchée, 3 branches de céleri, 3 gros oignons.

        '<br />Blanchir les feuilles de chou vert à l'eau bouillante.

        '<br />Préparer un beau chou frisé, en ayant relevé les feuilles une à une en ne laissant sur la tête qu'une grosse feuille.

        '<br />Ficeler le chou pour lui donner votre forme très bombée. 

        '<br />Garnir celui-ci avec le minimum de farce, refermer sur celle-ci les feuilles une à une.

        '<br />Maintenir la farce en ficelant à nouveau le chou.

        '<br />Poser le chou farci dans un plat à four, remplir d'eau bouillante.

        '<br />Préparer avec 4 cuillerées à soupe de farce (la même que celle destinée à farcir les choux) 4 galettes rondes de la dimension d'un oeuf central de chou. Pratiquer un coulis de tomates avant cuisson au four.
        '<br /><br /><a href="/Recettes/print.aspx?IDR=454">Imprimer cette recette</a></div>
        index = page.IndexOf("<div class=""titre"">Préparation :</div>") _
            + Len("<div class=""titre"">Préparation :</div>")
        ' IndexOf gives -1 when the heading is missing, and the heading is 38 characters long, so
        ' a missing heading leaves index at 37. Any value above 50 means the heading was found,
        ' and a missing heading sets explanation to "-".
        If index > 50 Then
            Dim index_end As Integer = page.IndexOf("</div>", index)
            If index_end > -1 Then
                recette.explanation = page.Substring(index, index_end - index)
                recette.explanation = cls_http.replace_html_entities(recette.explanation)
                recette.explanation = cls_http.remove_html_tags(recette.explanation)
            End If
        Else
            recette.explanation = "-"
        End If
        '       <div class="titre">Ingrédients :</div>
        '<div class="texte">		Céleri<br />	Feuilles de chou frisé<br />	Carottes<br />	Gros oignon<br /><br />	Pour la farce :<br />	Porc<br />	Ris de veau<br />	Lard fumé<br />	Pain frais<br />	Oeufs<br />	Lait<br />	Persil<br />	Poivre<br />	Sel	</div>
        index = page.IndexOf("<div class=""titre"">Ingrédients :</div>")
        If index > -1 Then
            index = index + Len("<div class=""titre"">Ingrédients :</div>")
            Dim index_end As Integer = page.IndexOf("</div>", index)
            ' This also fails when no closing </div> follows, because index_end is then -1 and
            ' ingredients stays "".
            If index < index_end Then
                recette.ingredients = page.Substring(index, index_end - index)
                recette.ingredients = cls_http.replace_html_entities(recette.ingredients)
                recette.ingredients = cls_http.remove_html_tags(recette.ingredients)
                recette.ingredients = recette.ingredients.Replace(vbTab, "")
                ' Replace does not rescan its own output, so one pass over three CRLFs in a row
                ' still leaves two. The loop repeats until no blank lines remain.
                While recette.ingredients.IndexOf(vbCrLf + vbCrLf) > -1
                    recette.ingredients = recette.ingredients.Replace(vbCrLf + vbCrLf, vbCrLf)
                End While

            End If
        End If

        '       <img src="library/img/intern/recette/p_euros_3.gif" alt="Peu cher" />
        r = New Regex("library/img/intern/recette/p_euros_(\d).gif", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            ' The single captured digit is converted implicitly to Integer, so the value is 0 to
            ' 9. It stays 0 when the page has no match.
            recette.cost = mat.Groups(1).Value
        End If

        '        <img src="library/img/intern/recette/p_difficulte_1.gif" alt="Facile" />
        r = New Regex("library/img/intern/recette/p_difficulte_(\d).gif", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.difficulty = mat.Groups(1).Value
        End If

        '           <img src="library/img/intern/recette/5_5.gif" alt="5/5" />
        r = New Regex("library/img/intern/recette/(\d)_5.gif", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.note = mat.Groups(1).Value
        End If

        '<div id="nb-personnes">4 pers.</div>
        r = New Regex("<div id=""nb-personnes"">([^<]*)</div>", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            recette.person_count = mat.Groups(1).Value
        End If

        r = New Regex("http://images.cuisineaz.com/old/recettes/([\d]*).jpg", RegexOptions.IgnoreCase)
        mat = r.Match(page)
        If mat.Success Then
            Dim img_temp As Image = cls_http.get_picture(mat.Groups(0).Value)
            ' This crops off the leftmost 40 pixels by drawing the picture shifted 40 pixels left
            ' onto a narrower bitmap. A 300×200 picture becomes 260×200. A picture 40 pixels wide
            ' or narrower gives a non-positive width, which the Bitmap constructor rejects.
            recette.image = New Bitmap(img_temp.Width - 40, img_temp.Height)
            Dim graph As Graphics = Graphics.FromImage(recette.image)
            graph.DrawImage(img_temp, New PointF(-40, 0))
            graph.Dispose()
            img_temp.Dispose()
        End If

        ' A page with no recognizable title yields Nothing rather than a partial recipe, so
        ' callers must check for Nothing.
        If recette.name <> "" Then
            Return recette
        Else
            Return Nothing
        End If
    End Function
End Class

Public Class cls_category
    Public name As String
    Public url As String
End Class

''' <summary>
''' This is a typed wrapper over CollectionBase for categories, and it keeps insertion order.
''' </summary>
Public Class col_category
    Inherits CollectionBase
    Public Sub add(ByVal e_value As cls_category)
        MyBase.InnerList.Add(e_value)
    End Sub
    Default Public Property item(ByVal e_index As Integer) As cls_category
        Get
            Return MyBase.InnerList.Item(e_index)
        End Get
        Set(ByVal value As cls_category)
            MyBase.InnerList.Item(e_index) = value
        End Set
    End Property
End Class
