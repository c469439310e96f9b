''' <summary>
''' Affiche un texte.
''' Le texte peut etre statique ou provenir d'un objet domotix
''' </summary>
''' <remarks>
''' - Supporte le scrolling de texte circulaire (auto repeat)
''' - Traduit automatiquement le texte via un placeholder <c>'Hello'</c>
''' </remarks>
Public Class cls_control_text : Inherits cls_control

    '--------------------------------------------------------------------------------
    '% v0.9.3 20070830
    '--------------------------------------------------------------------------------

#Region " Texte "

    ''' <summary>Texte traduit à l'affichage - Placeholder automatique : '{value}'</summary>
    Private displayed_text As String

    ''' <summary>Taille du texte dans l'espace graphique</summary>
    Private text_size As Drawing.SizeF

    ''' <summary>Point en cours de scrolling sur x</summary>
    Private myposition As Drawing.Point

    ''' <summary>Assure que la surface graphique de travail ne soit créée qu'une fois</summary>
    Private Shared _working_graphic As Drawing.Graphics

    ''' <summary>
    ''' Lazily creates one 1x1 bitmap surface shared by every text control; it is used only to
    ''' measure strings, never to paint, and this class never disposes it.
    ''' </summary>
    Private Shared ReadOnly Property working_graphic() As Drawing.Graphics
        Get
            If IsNothing(_working_graphic) Then
                Dim bmp As New Drawing.Bitmap(1, 1)
                _working_graphic = Drawing.Graphics.FromImage(bmp)
            End If

            Return _working_graphic
        End Get
    End Property

    ''' <summary>Texte à afficher dans le control</summary>
    Private _text As String
    ''' <summary>
    ''' Only a different value resets scrolling and flags a redraw, so reassigning the same text
    ''' leaves the current scroll offset and repeat count alone.
    ''' </summary>
    Public Property text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            If _text <> Value Then
                _text = Value
                reset()
                has_changes = True
            End If

            _text = Value
        End Set
    End Property

    ''' <summary>Couleur du texte</summary>
    Public color As Drawing.Color = Drawing.Color.Black

    ''' <summary>Ombre active</summary>
    Public shadow As Boolean = False
    ''' <summary>Couleur de l'ombre</summary>
    Public shadow_color As Drawing.Color = Drawing.Color.Black

    ''' <summary>Alignement horizontal</summary>
    Public textalign As cls_enumeration.enum_h_text_align = cls_enumeration.enum_h_text_align.left

    ''' <summary>Type de capitalisation</summary>
    Public text_case As cls_enumeration.enum_text_case = cls_enumeration.enum_text_case.normal

    ''' <summary>Police de caractere utilisee pour l'affichage</summary>
    Private _font As Drawing.Font
    ''' <summary>
    ''' Always resets, because text_width is measured with this font and the scroll timer depends on
    ''' that width.
    ''' </summary>
    Public Property font() As Drawing.Font
        Get
            Return _font
        End Get
        Set(ByVal Value As Drawing.Font)
            _font = Value
            reset()
        End Set
    End Property

    ''' <summary>Largeur du texte</summary>
    Private text_width As Single

#End Region

#Region " Scrolling "

    ''' <summary>Difference traitée à chaque tick (speed)</summary>
    Private Const k_step As Byte = 4

    ''' <summary>Décalage du texte</summary>
    Private offset As Integer = 0

    ''' <summary>Timer de scrolling</summary>
    Private tim_scrolling As System.Threading.Timer

    ''' <summary>Handler pour le timer de scrolling</summary>
    Private timerDelegate As New System.Threading.TimerCallback(AddressOf timer_Tick)

    ''' <summary>Taux de répétition du scrolling en dixièmes de seconde</summary>
    Public scrolling_speed As Short = 1

    ''' <summary>Intervalle en secondes entre 2 répétitions du scrolling</summary>
    Public scrolling_interval As Short = 2

    ''' <summary>Nombre maximum de répétitions exécutées</summary>
    Public scrolling_repeat As Short = -1

    ''' <summary>Nombre de répétitions exécutées</summary>
    Private scrolling_repeat_no As Integer = 0

    ''' <summary>True si le timer est en cours de pause</summary>
    Private scrolling_pause As Boolean = False

    ''' <summary>Ticks de début du scrolling</summary>
    Private scrolling_pause_begining As Long

    ''' <summary>True ou dynamique</summary>
    Public _scrolling_enabled As Boolean = False
    ''' <summary>
    ''' Always resets so the timer is started or stopped at once to match the new setting.
    ''' </summary>
    Public Property scrolling_enabled() As Boolean
        Get
            Return _scrolling_enabled
        End Get
        Set(ByVal e_value As Boolean)
            _scrolling_enabled = e_value
            reset()
        End Set
    End Property

#End Region

    '--------------------------------------------------------------------------------
    '%% Init, Load, Release et Reset
    '--------------------------------------------------------------------------------

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)

        Me.interact_on_clic = False
        Me.transform_boolean_src_to_text = True
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point) : End Sub

    ''' <summary>
    ''' textalign is matched case-insensitively but textcase is case-sensitive; unknown values keep
    ''' the defaults. Non-numeric scrolling attributes make CShort throw.
    ''' </summary>
    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        'Lecture du texte à afficher
        If Not IsNothing(e_node.Attributes("value")) Then
            Me.text = translate(e_node.Attributes("value").Value)
        End If

        If Not IsNothing(e_node.Attributes("forecolor")) Then
            Me.color = cls_skin_tools.get_color(e_node.Attributes("forecolor").Value)
        End If

        If Not IsNothing(e_node.Attributes("textalign")) Then
            Select Case e_node.Attributes("textalign").Value.ToLower
                Case "left" : Me.textalign = cls_enumeration.enum_h_text_align.left
                Case "right" : Me.textalign = cls_enumeration.enum_h_text_align.right
                Case "center" : Me.textalign = cls_enumeration.enum_h_text_align.center
            End Select
        End If

        If Not IsNothing(e_node.Attributes("textcase")) Then
            Select Case e_node.Attributes("textcase").Value
                Case "normal" : Me.text_case = cls_enumeration.enum_text_case.normal
                Case "upper" : Me.text_case = cls_enumeration.enum_text_case.upper
                Case "lower" : Me.text_case = cls_enumeration.enum_text_case.lower
                Case "first_maj" : Me.text_case = cls_enumeration.enum_text_case.first_maj
            End Select
        End If

        For Each xnode As System.Xml.XmlNode In e_node.ChildNodes
            Select Case xnode.Name.ToLower
                '----------
                '--- Font
                '----------
                Case "font"
                    ' Setting the font runs reset, which measures text_width; before any font is
                    ' set the width stays 0 and scrolling cannot start.
                    Me.font = cls_skin_tools.get_font(xnode)
                '----------
                '--- Shadow
                '----------
                Case "shadow"
                    If Not IsNothing(xnode.Attributes("value")) Then
                        Me.shadow = xnode.Attributes("value").Value = "1"
                    End If
                    If Not IsNothing(xnode.Attributes("color")) Then
                        Me.shadow_color = cls_skin_tools.get_color(xnode.Attributes("color").Value)
                    End If
                '----------
                '--- Scrolling du texte
                '----------
                Case "scrolling"
                    'Vitesse de répétition du scroll (j'ai envie de dire "repetition frequency")
                    If Not IsNothing(xnode.Attributes("speed")) Then Me.scrolling_speed = CShort(xnode.Attributes("speed").Value)
                    'Pause entre 2 répétitions de scrolling
                    If Not IsNothing(xnode.Attributes("interval")) Then Me.scrolling_interval = CShort(xnode.Attributes("interval").Value)
                    If Not IsNothing(xnode.Attributes("repeat")) Then Me.scrolling_repeat = CShort(xnode.Attributes("repeat").Value)
                    ' Read last on purpose: the setter runs reset, which needs speed, interval and
                    ' repeat already read from this node.
                    If Not IsNothing(xnode.Attributes("value")) Then Me.scrolling_enabled = xnode.Attributes("value").Value = "1"
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Pas de scrolling à la souris
    ''' </summary>
    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short) : End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread of System.Threading.Timer, not the UI thread, and only moves
    ''' the offset and flags a redraw.
    ''' </summary>
    Private Sub timer_Tick(ByVal state As Object)

        '' -> Sortie prématurée

        If IsNothing(Me.text) Then Exit Sub

        ' The pause lasts scrolling_interval seconds, e.g. interval 2 waits 2000 ms of TickCount
        ' before the next loop starts.
        If Me.scrolling_pause And System.Environment.TickCount - Me.scrolling_pause_begining < (Me.scrolling_interval * 1000) Then
            Exit Sub
        Else
            Me.scrolling_pause = False
        End If

        '----- Scroll
        If Me.text_width > Me.size.Width Then
            Me.offset += k_step
            ' Once the whole text width has scrolled by, the offset wraps to 0 and one loop is
            ' counted. Example: a 400-unit text at 4 per tick takes 100 ticks.
            If Me.offset >= Me.text_width Then
                Me.offset = 0
                Me.scrolling_repeat_no += 1
                ' repeat -1 means endless. Otherwise the timer stops when the count exceeds
                ' repeat, so repeat 0 gives one pass and repeat 2 gives three.
                If Me.scrolling_repeat > -1 And Me.scrolling_repeat_no > Me.scrolling_repeat Then Me.tim_scrolling.Dispose()

                Me.scrolling_pause_begining = System.Environment.TickCount
                Me.scrolling_pause = True
            End If

            Me.has_changes = True
        End If
    End Sub

    ''' <summary>
    ''' Draws the text on one line in the area, cased and aligned as set, moved left by the scroll
    ''' offset; the shadow goes 2 px right and down under it.
    ''' </summary>
    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If conditions.condition_is_satisfied AndAlso Not IsNothing(Me.text) Then
            If IsNothing(Me.font) Then Me.font = New Drawing.Font("arial", 24)
            Select Case Me.text_case
                Case cls_enumeration.enum_text_case.upper : Me.displayed_text = Me.text.ToUpper
                Case cls_enumeration.enum_text_case.lower : Me.displayed_text = Me.text.ToLower
                Case cls_enumeration.enum_text_case.first_maj : Me.displayed_text = StrConv(Me.text, VbStrConv.ProperCase)
                Case Else : Me.displayed_text = Me.text
            End Select
            Me.myposition = New Drawing.Point(e_area.X - Me.offset, e_area.Y)
            If Me.text_width < e_area.Width Then
                Select Case Me.textalign
                    Case cls_enumeration.enum_h_text_align.center : Me.myposition.X = CInt(e_area.X + (e_area.Width - Me.text_width) / 2)
                    Case cls_enumeration.enum_h_text_align.right : Me.myposition.X = CInt(e_area.Right - Me.text_width)
                End Select
            End If
            Dim l_state As Drawing.Drawing2D.GraphicsState = e_g.Save
            e_g.SetClip(e_area, Drawing.Drawing2D.CombineMode.Intersect)
            If Me.shadow Then e_g.DrawString(Me.displayed_text, Me.font, New Drawing.SolidBrush(Me.shadow_color), Me.myposition.X + 2, Me.myposition.Y + 2)
            e_g.DrawString(Me.displayed_text, Me.font, New Drawing.SolidBrush(Me.color), Me.myposition.X, Me.myposition.Y)
            e_g.Restore(l_state)
        End If
        MyBase.draw(e_g, e_area)
    End Sub

    Public Overrides Sub on_resize() : End Sub

    Public Overrides Sub Dispose()
        ' The font is owned by this control and disposed here, so one Font instance must not be
        ' shared with another live control.
        If Not IsNothing(Me.font) Then
            Me.font.Dispose()
            Me.font = Nothing
        End If

        If Not IsNothing(Me.tim_scrolling) Then
            Me.tim_scrolling.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the width, restarts from offset 0 with a fresh repeat count, and disposes any
    ''' previous timer, so at most one scroll timer is alive per control.
    ''' </summary>
    Public Overrides Sub reset()

        'Démarrage du timer responsable du défilement du texte
        ' The players' timer threads reach this too: libgdiplus measures on the shared surface one at a time
        SyncLock working_graphic
            If Not IsNothing(Me.font) Then Me.text_width = working_graphic.MeasureString(Me.text, Me.font).Width
        End SyncLock
        Me.scrolling_repeat_no = 0
        Me.offset = 0
        Me.is_animated = True
        If Not IsNothing(Me.tim_scrolling) Then Me.tim_scrolling.Dispose()

        'Scrolling du texte
        If Me.scrolling_enabled AndAlso Me.text_width > Me.size.Width Then
            ' Due time is interval x 100 ms and the period is speed x 50 ms. With the defaults
            ' (speed 1, interval 2), the first tick comes after 200 ms, then one every 50 ms, i.e.
            ' 80 units per second at 4 per tick.
            Me.tim_scrolling = New System.Threading.Timer(Me.timerDelegate, Nothing, Me.scrolling_interval * 100, Me.scrolling_speed * 50)
            Me.scrolling_pause = True
            Me.is_animated = True
        Else
            Me.scrolling_pause = False
            Me.is_animated = False
        End If
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        ' Without a source template, the text stays as set from XML or set_value.
        If IsNothing(Me.domotix_source) Then Exit Sub

        Dim tmp As String = Me.domotix_source
        Dim svalue As String

        ' Each {name} placeholder takes the current value of its source; a null value becomes an
        ' empty string, and placeholders with no matching source stay as literal text.
        For index As Integer = 0 To Me.h_sources.Count - 1
            If Not IsNothing(Me.h_sources.item(index).value) Then
                svalue = Me.h_sources.item(index).value.ToString
            Else
                svalue = ""
            End If

            tmp = tmp.Replace("{" & Me.h_sources.item(index).name & "}", svalue)
        Next

        If Not IsNothing(tmp) Then
            ' Line breaks become spaces so the text stays on one line, which is what the width
            ' measurement and horizontal scroll assume.
            tmp = tmp.Replace(vbNewLine, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End If

        ' Translated before it is set, so only a change of the shown text restarts scrolling from
        ' offset 0 through the text setter.
        Me.text = translate(tmp)
    End Sub

    Public Overrides Sub on_deplacement() : End Sub

    Public Overrides Function get_xml_name() As String
        Return "text"
    End Function

    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        ' Published as "screen.<parent>.<name>.set_value", taking the new text as its single
        ' parameter.
        e_methods.add("screen." & Me.parent_name & "." & Me.name & ".set_value", AddressOf set_value, "Modifier le texte du control", "texte")
    End Sub

    Public Sub set_value(ByVal e_param As Object, ByVal e_param2 As Object)
        ' e_param must not be Nothing, since ToString is called on it; e_param2 is ignored.
        Me.text = e_param.ToString
    End Sub

    Public Overrides Sub do_ok() : End Sub
End Class
