' Stand-in for the outside players that the program starts and embeds and that can't be had here:
' Media Player Classic (mplayerc.exe, DalsaZa cls_video_player_mpc) and the TV viewers K!TV (K!TV.exe,
' MimeLorSourceKtv), ProgDVB (ProgDvb.exe, MimeLorSourceProgDvb) and PouchinTV (PouchinTVMod.exe, MimeLorSourcePouchin). One program, built under
' each of these names, plays the part its file name gives: it takes that program's command line
' and shows one window titled as the source looks it up, which the user32 stand-in finds and puts
' inside the source's control.
' - mplayerc.exe /play "<file>" /minimized: "<file name> - Media Player Classic", the film played
'   through Debian's libvlc (DomotixVlc); space pauses and resumes. It is not minimized: a minimized
'   window would be embedded unseen.
' - K!TV.exe -mtv -mnb -x=<left> -y=<top> (where it opens), PouchinTVMod.exe: "K!TV",
'   "Pouchin TV Mod", the channel whose number is typed (digits typed within two seconds make one
'   number), by the name its channel file gives (K!TV: Plugins\S_WDM or S_Bt8x8\*.set beside it;
'   PouchinTV: chaines.xml in the user's application data folder). K!TV's ZoomOut plug-in:
'   Ctrl+Space records the picture shown into ZoomOut.avi in the PathAviFile folder of
'   Plugins\ZoomOut\ZoomOut.ini, Ctrl+Enter ends it.
' - ProgDvb.exe: "ProgDVB", the channels of Channels\Channels.dat beside it. A start with /CH:<n>
'   hands the number to the running one (through the file ProgDvb.exe.channel beside it) and ends.
Imports System.Drawing
Imports System.IO

Public Module stub_viewer
    Private form As Form
    Private picture As Label
    ''' <summary>
    ''' Its own path, written the Windows way when the source started it so (Mono then looks for
    ''' the libraries beside it in no folder).
    ''' </summary>
    Private exe_path As String = Reflection.Assembly.GetEntryAssembly.Location.Replace("\"c, Path.DirectorySeparatorChar)
    Private exe_dir As String = Path.GetDirectoryName(exe_path)
    Private channels As New Dictionary(Of String, String)
    Private typed As String = ""
    Private last_typed As Date
    Private player As Object
    Private recorder As Object

    Public Sub Main(ByVal e_args As String())
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(s, e) Reflection.Assembly.LoadFrom(Path.Combine(exe_dir, New Reflection.AssemblyName(e.Name).Name & ".dll"))
        Dim l_name As String = Path.GetFileName(exe_path).ToLower
        Dim l_channel As String = Array.Find(e_args, Function(a) a.ToUpper.StartsWith("/CH:"))
        If l_name = "progdvb.exe" AndAlso Not IsNothing(l_channel) Then
            File.WriteAllText(exe_path & ".channel", l_channel.Substring(4))
            Exit Sub
        End If
        form = New Form With {.BackColor = Color.Black, .FormBorderStyle = FormBorderStyle.None, .KeyPreview = True, .Size = New Size(320, 240)}
        picture = New Label With {.Dock = DockStyle.Fill, .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(FontFamily.GenericSansSerif, 28)}
        AddHandler form.KeyDown, AddressOf key_down
        Select Case l_name
            Case "mplayerc.exe"
                Dim l_file As String = e_args(Array.IndexOf(e_args, "/play") + 1)
                form.Text = Path.GetFileName(l_file) & " - Media Player Classic"
                AddHandler form.Shown, Sub() play(l_file)
            Case "k!tv.exe"
                form.Text = "K!TV"
                read_ktv_channels()
                Dim l_x As String = Array.Find(e_args, Function(a) a.StartsWith("-x="))
                Dim l_y As String = Array.Find(e_args, Function(a) a.StartsWith("-y="))
                If Not IsNothing(l_x) And Not IsNothing(l_y) Then form.StartPosition = FormStartPosition.Manual : form.Location = New Point(CInt(l_x.Substring(3)), CInt(l_y.Substring(3)))
            Case "pouchintvmod.exe"
                form.Text = "Pouchin TV Mod"
                For Each l_node As Xml.XmlNode In load_xml(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Pouchin TV Mod", "chaines.xml")).DocumentElement.ChildNodes
                    channels(l_node("Numero").InnerText) = l_node("Nom").InnerText
                Next
            Case Else
                form.Text = "ProgDVB"
                read_progdvb_channels()
                File.Delete(exe_path & ".channel")
                Dim l_timer As New Timer With {.Interval = 250, .Enabled = True}
                AddHandler l_timer.Tick, Sub() If File.Exists(exe_path & ".channel") Then show_channel(File.ReadAllText(exe_path & ".channel").Trim) : File.Delete(exe_path & ".channel")
        End Select
        If l_name <> "mplayerc.exe" Then form.Controls.Add(picture)
        Application.Run(form)
    End Sub

    Private Function load_xml(ByVal e_path As String) As Xml.XmlDocument
        Dim l_doc As New Xml.XmlDocument
        l_doc.Load(e_path)
        Return l_doc
    End Function

    ''' <summary>
    ''' The first channel file of K!TV's tuner plug-ins: "[Channel n]" headers, each with its
    ''' "name=" line.
    ''' </summary>
    Private Sub read_ktv_channels()
        Dim l_number As String = Nothing
        For Each l_plugin As String In {"S_WDM", "S_Bt8x8"}
            Dim l_dir As String = Path.Combine(exe_dir, "Plugins", l_plugin)
            If channels.Count > 0 Or Not Directory.Exists(l_dir) Then Continue For
            For Each l_line As String In Directory.GetFiles(l_dir, "*.set").SelectMany(AddressOf File.ReadAllLines)
                If l_line.StartsWith("[Channel ") Then l_number = l_line.Substring(9).TrimEnd("]"c)
                If l_line.StartsWith("name=") And Not IsNothing(l_number) Then channels(l_number) = l_line.Substring(5)
            Next
        Next
    End Sub

    Private Sub read_progdvb_channels()
        Dim l_table As New Dvb.DvbTable
        If Not l_table.Load(Path.Combine(exe_dir, "Channels", "Channels.dat")) Then Exit Sub
        For Each l_channel As Dvb.DvbChannel In l_table.Table.Values
            channels(l_channel.Num.ToString) = l_channel.Name
        Next
    End Sub

    Private Sub show_channel(ByVal e_number As String)
        If channels.ContainsKey(e_number) Then picture.Text = e_number & vbCrLf & channels(e_number)
    End Sub

    Private Sub play(ByVal e_file As String)
        Dim l_vlc As New DomotixVlc.cls_vlc With {.VideoOutput = form}
        l_vlc.Initialize()
        l_vlc.AddTarget(e_file)
        l_vlc.Play()
        player = l_vlc
    End Sub

    Private Sub key_down(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Space And e.Modifiers = Keys.None And Not IsNothing(player) Then
            player.Pause()
        ElseIf e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9 Or e.KeyCode >= Keys.NumPad0 And e.KeyCode <= Keys.NumPad9 Then
            If Now > last_typed.AddSeconds(2) Then typed = ""
            typed &= ChrW(AscW("0"c) + (e.KeyCode - If(e.KeyCode >= Keys.NumPad0, Keys.NumPad0, Keys.D0)))
            last_typed = Now
            show_channel(typed)
        ElseIf e.Control And e.KeyCode = Keys.Space And form.Text = "K!TV" And IsNothing(recorder) Then
            record(Path.Combine(zoomout_folder(), "ZoomOut.avi"))
        ElseIf e.Control And e.KeyCode = Keys.Enter And Not IsNothing(recorder) Then
            recorder.Stop()
            recorder = Nothing
        End If
    End Sub

    ''' <summary>
    ''' ZoomOut's PathAviFile, written the Windows way.
    ''' </summary>
    Private Function zoomout_folder() As String
        Dim l_line As String = File.ReadAllLines(Path.Combine(exe_dir, "Plugins", "ZoomOut", "ZoomOut.ini")).First(Function(l) l.StartsWith("PathAviFile="))
        Return l_line.Substring(12).Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Records the picture shown, as MPEG-2 video in AVI, until stopped.
    ''' </summary>
    Private Sub record(ByVal e_file As String)
        Dim l_picture As String = Path.Combine(Path.GetTempPath, "ktv_picture.png")
        Using l_bitmap As New Bitmap(form.Width, form.Height)
            form.DrawToBitmap(l_bitmap, form.ClientRectangle)
            l_bitmap.Save(l_picture, Imaging.ImageFormat.Png)
        End Using
        Dim l_vlc As New DomotixVlc.cls_vlc
        l_vlc.Initialize()
        l_vlc.AddTarget(l_picture, {":image-duration=-1", ":sout=#transcode{vcodec=mp2v,fps=25}:std{access=file,mux=avi,dst=""" & e_file & """}"})
        l_vlc.Play()
        recorder = l_vlc
    End Sub
End Module
