' Holds one external program that the host can launch, with its settings read from and written
' back to a per-program XML file, a companion image beside it with the .img extension, and a list
' of remote-command shortcuts. create_program_from_xml_file builds an instance from the file's
' child elements. save, set_shortcut and create_xml write the file, and fill_shortcut_list
' rebuilds shortcut_list from its commands element. launch starts the process and polls for a
' top-level window titled window_name, then either hands off to the waiter program and quits, or
' blocks until that window disappears while remote commands become key strokes. The window handle
' and a cached XPath view of the file are shared by launch, the command handler and the writers;
' the writers drop the cache so the next lookup rereads the file.
Imports DomotixTools
Imports System.Xml
Imports MimeTec
Imports System.Windows.Forms
Imports ZalviVo.DomotixProperties
Imports System.Xml.XPath
Imports ZalviVo

Public Class cls_program

    ''' <summary>
    ''' Full path of the backing XML file; every settings read and write, shortcut lookup and
    ''' companion image path is derived from it.
    ''' </summary>
    Public xml_path As String
    Public name, path As String
    ''' <summary>
    ''' Stays Nothing when no companion image file exists.
    ''' </summary>
    Public img As System.Drawing.Image

    Public category As String
    ''' <summary>
    ''' In the file these are stored as "1" for true; any other text reads as false.
    ''' </summary>
    Public hide_domotix, quit_domotix As Boolean
    Public window_name As String
    ''' <summary>
    ''' Persisted under the hook_keyboard element, not under its own name.
    ''' </summary>
    Public hook_application As Boolean
    ''' <summary>
    ''' Filled by fill_shortcut_list; each row holds the shortcut, the command value, and the
    ''' command value without its remote_btn_ prefix.
    ''' </summary>
    Public shortcut_list As New col_listview_data("col_pour_shortcut_list_pour_programme")
    ''' <summary>
    ''' Set by launch once the window is found and used by perform_command_for_program to aim key
    ''' strokes; it is zero again after launch's close-wait loop ends.
    ''' </summary>
    Private window_handle As System.IntPtr

    ''' <summary>
    ''' Started by launch when quit_domotix is set, with the window title and this application's
    ''' path as two quoted arguments.
    ''' </summary>
    Public Shared DomotixProgramsWaiterPath As String

    ''' <summary>
    ''' Loads the whole file with XmlDocument, so a missing or malformed file throws to the caller.
    ''' Unknown child elements are ignored, and a missing element leaves its field at Nothing or
    ''' False.
    ''' </summary>
    Public Shared Function create_program_from_xml_file(ByVal e_xml_path As String) As cls_program

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(e_xml_path)

        Dim xmlNode As XmlNode

        Dim r_Program As New cls_program
        r_Program.xml_path = e_xml_path

        For Each xmlNode In xmlDoc.DocumentElement.ChildNodes
            Select Case xmlNode.Name
                Case "name" : r_Program.name = xmlNode.InnerText
                Case "path" : r_Program.path = xmlNode.InnerText
                Case "category" : r_Program.category = xmlNode.InnerText
                Case "hide_domotix" : r_Program.hide_domotix = (xmlNode.InnerText = "1")
                Case "window_name" : r_Program.window_name = xmlNode.InnerText
                Case "hook_keyboard" : r_Program.hook_application = (xmlNode.InnerText = "1")
                Case "quit_domotix" : r_Program.quit_domotix = (xmlNode.InnerText = "1")
            End Select
        Next

        ' The text up to the last ".xml" plus ".img", so programs\Foo.xml gives programs\Foo.img;
        ' a path without ".xml" makes LastIndexOf return -1 and Substring throw.
        Dim img_path As String = r_Program.xml_path.Substring(0, r_Program.xml_path.LastIndexOf(".xml")) & ".img"
        If System.IO.File.Exists(img_path) Then
            r_Program.img = cls_image.load_image(img_path, True)
        End If

        Return r_Program

    End Function

    ''' <summary>
    ''' Does not start anything when the executable is missing or no window title is set; a
    ''' translated message is shown instead.
    ''' </summary>
    Public Sub launch()
        If Not System.IO.File.Exists(path) Then
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "error_program_path_incorrect"))
            Exit Sub
        End If
        If window_name = "" Then
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "error_program_window_name_not_set"))
            Exit Sub
        End If

        ' The host is hidden before the start; the timeout path below restores it.
        If hide_domotix Then cls_binder.execute("navigator.hide_domotix", Nothing, Nothing)

        Dim path_dir As String = System.IO.Path.GetDirectoryName(path)

        ' With UseShellExecute off, FileName must be an executable; the working directory is set
        ' to the executable's own folder.
        Dim proc As New Process()
        With proc.StartInfo
            .FileName = path
            .UseShellExecute = False
            .WorkingDirectory = path_dir
        End With
        proc.Start()

        ' Environment.TickCount counts milliseconds, so the window has 20000 ms (20 s) to appear;
        ' DoEvents keeps this UI thread pumping messages while it polls.
        Dim timeStart As Long = Environment.TickCount
        window_handle = IntPtr.Zero

        While window_handle.Equals(IntPtr.Zero)
            Application.DoEvents()
            ' A null class name makes FindWindow match any top-level window whose title is exactly
            ' window_name, whether or not proc owns it.
            window_handle = cls_api.FindWindow(Nothing, window_name)

            If Environment.TickCount - timeStart > 20000 Then
                'countdown is up. stop waiting
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "error_unable_to_find_window", window_name))
                proc.Kill()
                If hide_domotix Then
                    cls_binder.execute("navigator.restore_domotix", Nothing, Nothing)
                End If
                Exit Sub
            End If

        End While

        If window_handle.Equals(IntPtr.Zero) Then
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "error_program_do_not_open"))
            proc.Kill()
            Exit Sub
        End If

        ' Only the reference is dropped; the started process keeps running.
        proc = Nothing

        If quit_domotix Then
            ' Chr(34) wraps each argument in double quotes so a title or path with spaces stays
            ' one argument; Shell does not wait, so the host is asked to quit right after starting
            ' the waiter.
            Shell(DomotixProgramsWaiterPath & " " & Chr(34) & Me.window_name & Chr(34) & " " & Chr(34) & Application.ExecutablePath & Chr(34))
            cls_binder.execute("navigator.quit_domotix", Nothing, Nothing)
        Else
            ' The handler is registered under the key "prog", the same key removed once the
            ' program's window is gone.
            If hook_application Then
                'hook the keyboard to send all commands to application
                cls_control.add_action_received_handler("prog", AddressOf perform_command_for_program)
                cls_keyboard_remote.hook_external_application(window_handle)
            End If


            ' Block until no window with this title is found, meaning the program has closed. The
            ' handle is kept for the unhook below.
            Dim hooked_handle As IntPtr = window_handle
            ' Polling every 200 ms with DoEvents keeps messages pumped on this thread while it
            ' waits.
            While Not window_handle.Equals(IntPtr.Zero)
                window_handle = cls_api.FindWindow(Nothing, window_name)
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)
            End While

            ' The saved handle is used because window_handle is zero once the loop has ended.
            If hook_application Then
                cls_keyboard_remote.unhook_external_application(hooked_handle)
                cls_control.remove_action_received_handler("prog")
            End If

            'wait some times to be sure foreground is domotix
            System.Threading.Thread.Sleep(2000)

            'put domotix as foreground
            cls_binder.execute("navigator.restore_domotix", Nothing, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Handler for remote actions while the program is hooked; commands without a configured
    ''' shortcut are ignored, and keys are sent only if the program's window is foreground after the
    ''' request.
    ''' </summary>
    Public Sub perform_command_for_program(ByVal e_cmd As String)
        Dim shortcut As String = get_shortcut_for_command(e_cmd)

        If shortcut = "" Then Exit Sub

        cls_api.SetForegroundWindow(window_handle)
        If cls_api.GetForegroundWindow.Equals(window_handle) Then
            ' SendWait types into whatever window has focus, using SendKeys syntax such as "^s"
            ' for Ctrl+S.
            SendKeys.SendWait(shortcut)
        End If
    End Sub

    ''' <summary>
    ''' Read-only view of the XML file, built on the first lookup and set to Nothing by save and
    ''' set_shortcut so it is rebuilt from the saved file.
    ''' </summary>
    Private xpathdoc_program As XPathDocument
    Private xmlNav As XPathNavigator
    Private xmlNI As XPathNodeIterator

    ''' <summary>
    ''' Returns the shortcut attribute of the first command element whose value attribute equals
    ''' e_cmd; GetAttribute gives "" when the attribute is absent. With no match the result stays
    ''' unassigned, which Visual Basic compares as equal to "", so the caller skips the command
    ''' either way.
    ''' </summary>
    Private Function get_shortcut_for_command(ByVal e_cmd As String) As String
        Dim r_shortcut As String

        Dim xmlnode As XPathNavigator
        If IsNothing(xpathdoc_program) Then
            xpathdoc_program = New XPathDocument(xml_path)
            xmlNav = xpathdoc_program.CreateNavigator()
        End If

        xmlNI = xmlNav.Select("/program/commands/command[@value='" & e_cmd & "']")
        While xmlNI.MoveNext()
            xmlnode = xmlNI.Current

            Try
                r_shortcut = xmlnode.GetAttribute("shortcut", "")
            Catch ex As Exception
                GoTo error_no_shortcut
            End Try

            ' Only the first matching command is used.
            Exit While
        End While

        Return r_shortcut

error_no_shortcut:

    End Function


    ''' <summary>
    ''' Lists and combo boxes show the program by its name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function

    ''' <summary>
    ''' Rewrites only setting elements already in the file; a missing element is not added, and the
    ''' commands element is left as it is.
    ''' </summary>
    Public Sub save()
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(xml_path)

        Dim xmlNode As XmlNode

        For Each xmlNode In xmlDoc.DocumentElement.ChildNodes
            Select Case xmlNode.Name
                Case "name" : xmlNode.InnerText = name
                Case "path" : xmlNode.InnerText = path
                Case "category" : xmlNode.InnerText = category
                ' IIf returns Object, hence ToString; true becomes "1" and false "0", matching how
                ' create_program_from_xml_file reads them.
                Case "hide_domotix" : xmlNode.InnerText = IIf(hide_domotix, "1", "0").ToString
                Case "window_name" : xmlNode.InnerText = window_name
                Case "hook_keyboard" : xmlNode.InnerText = IIf(hook_application, "1", "0").ToString
                Case "quit_domotix" : xmlNode.InnerText = IIf(quit_domotix, "1", "0").ToString
            End Select
        Next

        ' Drops the XPath cache so the next shortcut lookup reads the saved file.
        xpathdoc_program = Nothing
        xmlDoc.Save(xml_path)
    End Sub

    ''' <summary>
    ''' Writes a new file at xml_path, replacing any existing one, with every setting element and
    ''' one command per enum_action_commands name, each with an empty shortcut. name takes the
    ''' current field; path and window_name are written empty; category and hide_domotix are also
    ''' set on this object, while hook_keyboard "1" and quit_domotix "0" are written to the file
    ''' only.
    ''' </summary>
    Public Function create_xml() As Boolean
        Dim doc_xml_program As New XmlDocument
        doc_xml_program.LoadXml("<?xml version=""1.0"" standalone=""yes"" ?>" & vbCrLf & _
        "<program></program>")

        Dim node_info As XmlElement = doc_xml_program.CreateElement("name")
        node_info.InnerText = name
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("img")
        node_info.InnerText = "" ' image
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("path")
        node_info.InnerText = "" ' path
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("category")
        node_info.InnerText = "Divers"
        category = "Divers"
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("hide_domotix")
        node_info.InnerText = "1"
        hide_domotix = True
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("window_name")
        node_info.InnerText = ""
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("hook_keyboard")
        node_info.InnerText = "1"
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("quit_domotix")
        node_info.InnerText = "0"
        doc_xml_program.DocumentElement.AppendChild(node_info)

        node_info = doc_xml_program.CreateElement("commands")
        node_info.InnerText = ""
        ' Enum.GetNames returns the member names sorted by value, so commands appear in that order
        ' and each value attribute is a member name.
        Dim t_commands As Array = System.Enum.GetNames(GetType(enum_action_commands))
        For i As Integer = 0 To t_commands.Length - 1
            Dim node_command As XmlElement = doc_xml_program.CreateElement("command")
            Dim node_value As XmlAttribute = doc_xml_program.CreateAttribute("value")
            node_value.Value = t_commands.GetValue(i).ToString
            node_command.Attributes.Append(node_value)
            Dim node_shortcut As XmlAttribute = doc_xml_program.CreateAttribute("shortcut")
            node_shortcut.Value = ""
            node_command.Attributes.Append(node_shortcut)
            node_info.AppendChild(node_command)
        Next

        doc_xml_program.DocumentElement.AppendChild(node_info)

        doc_xml_program.Save(xml_path)
    End Function

    ''' <summary>
    ''' Updates the first command whose value equals e_cmd, or appends a new command to the commands
    ''' element when none matches; then saves, drops the XPath cache and rebuilds shortcut_list. A
    ''' command lacking a value or shortcut attribute makes the attribute access throw.
    ''' </summary>
    Public Sub set_shortcut(ByVal e_cmd As String, ByVal e_shortcut As String)
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(xml_path)

        Dim xmlNode As XmlNode
        Dim found As Boolean = False
        Dim dnode As XmlNode, att, att2 As XmlAttribute, parentNode As XmlNode

        For Each xmlNode In xmlDoc.DocumentElement.ChildNodes
            Select Case xmlNode.Name
                Case "commands"
                    For Each dnode In xmlNode.ChildNodes
                        If dnode.Attributes("value").Value = e_cmd.ToString Then
                            dnode.Attributes("shortcut").Value = e_shortcut
                            found = True
                            Exit For
                        End If
                    Next
                    ' This Exit For leaves the loop over the root's children once the update is
                    ' done; without a match the code falls through to append a new command.
                    If found Then Exit For
                    'if not created, create a new node
                    parentNode = xmlDoc.CreateElement("command")
                    att = xmlDoc.CreateAttribute("value")
                    att.Value = e_cmd.ToString
                    att2 = xmlDoc.CreateAttribute("shortcut")
                    att2.Value = e_shortcut
                    parentNode.Attributes.Append(att)
                    parentNode.Attributes.Append(att2)
                    xmlNode.AppendChild(parentNode)

            End Select
        Next
        ' Saved even when no commands element exists, in which case the file content is unchanged.
        xmlDoc.Save(xml_path)

        xpathdoc_program = Nothing

        fill_shortcut_list()
    End Sub

    ''' <summary>
    ''' Clears and refills shortcut_list from each commands element, matched case-insensitively; a
    ''' command missing either attribute throws.
    ''' </summary>
    Public Sub fill_shortcut_list()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(xml_path)

        Dim xmlNode As XmlNode

        shortcut_list.Clear()
        For Each xmlNode In xmlDoc.DocumentElement.ChildNodes
            If xmlNode.Name.ToLower = "commands" Then
                Dim dnode As XmlNode
                For Each dnode In xmlNode.ChildNodes
                    Dim new_list_item As New cls_listview_data
                    new_list_item.t_info.Add("list_item_shortcut", dnode.Attributes("shortcut").Value)
                    new_list_item.t_info.Add("list_item_command", dnode.Attributes("value").Value)
                    ' The label drops the remote_btn_ prefix, so a value remote_btn_X is shown as
                    ' X.
                    new_list_item.t_info.Add("list_item_command_lib", dnode.Attributes("value").Value.Replace("remote_btn_", ""))

                    shortcut_list.add(new_list_item)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the chosen picture beside the XML file under the .img name, overwriting any earlier
    ''' image, and loads img from the copy, the same file create_program_from_xml_file loads.
    ''' </summary>
    Public Sub set_image(ByVal e_img_path As String)
        Dim new_img_path As String = xml_path.Substring(0, xml_path.LastIndexOf(".xml")) & ".img"

        System.IO.File.Copy(e_img_path, new_img_path, True)

        img = cls_image.load_image(new_img_path, True)
    End Sub

    ''' <summary>
    ''' Offers two ways to fill window_name: detect it by running the program, or type it. In both,
    ''' the title is stored and saved only when non-empty.
    ''' </summary>
    Public Sub set_window_name()
        If Not System.IO.File.Exists(path) Then
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "error_program_path_incorrect"))
            Exit Sub
        End If

        Dim t_choice As New ArrayList
        t_choice.Add(cls_translation.get_translation("programs", "let_domotix_to_find_window_name"))
        t_choice.Add(cls_translation.get_translation("programs", "type_window_name"))
        Dim result_choice As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("programs", "window_name"), t_choice)

        ' Choice 0 starts the program and waits 5 s before reading its main window's title. The
        ' title is empty if no main window exists by then, and the process is killed either way.
        If result_choice = 0 Then
            'demander à charger le programme pour lire son nom de fenêtre
            Dim proc As New Process()
            With proc.StartInfo
                .FileName = path
                .UseShellExecute = False
                .WorkingDirectory = System.IO.Path.GetDirectoryName(path)
            End With
            proc.Start()
            System.Threading.Thread.Sleep(5000)
            ' The title is looked up through the process id, not by matching a window title as
            ' launch does.
            Dim new_window_name As String = cls_api.get_main_window_title(proc.Id)
            proc.Kill()
            cls_binder.dialog_manager.close_wait()
            If new_window_name = "" Then
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "error_unable_to_find_window_name"))
            Else
                'window name trouvé!
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("programs", "domotix_found_window_name", new_window_name))
                window_name = new_window_name
                save()
            End If
        End If

        ' Any choice other than 0 or 1 changes nothing.
        If result_choice = 1 Then
            'type window name
            Dim new_window_name As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("programs", "window_name"), "")
            ' An empty answer keeps the current title.
            If new_window_name <> "" Then
                window_name = new_window_name
                save()
            End If
        End If

    End Sub
End Class
