' Performs an update on a worker thread once the form loads. It waits, ends every AlriLor process,
' and copies the startup folder's files subfolder recursively over the parent folder. It then
' restarts AlriLor.exe from that parent folder and closes the form. Each step is logged to
' update_log.txt through the shared writer tw, which copy_files opens and closes, so CopyDirectory
' may only run between those two points. Closing is passed back to the form's thread through
' Invoke.
Imports System.Threading
Imports System.Windows.Forms

Public Class frm_update

    ''' <summary>
    ''' Opened by copy_files and shared with CopyDirectory so the recursive copy logs into the same
    ''' file; it stays Nothing until copy_files runs.
    ''' </summary>
    Dim tw As IO.StreamWriter
    Private Sub copy_files()

        Dim dir_source, dir_target As String

        dir_source = Application.StartupPath() & "\files"
        dir_target = Application.StartupPath() & "\.."

        ' Opening the writer this way replaces any log left by an earlier update.
        tw = New IO.StreamWriter(Application.StartupPath() & "\update_log.txt")

        Try
            tw.WriteLine(Date.Now & " - Répertoire source: " & dir_source)
            tw.WriteLine(Date.Now & " - Répertoire cible: " & dir_target)

            ' Waits ten seconds before looking for processes; this runs on the worker thread, so
            ' the form's thread is not blocked.
            Threading.Thread.Sleep(10000)

            Dim proc As System.Diagnostics.Process
            Dim list As System.Diagnostics.Process()
            Dim l_kill_failed As Boolean = False

            list = System.Diagnostics.Process.GetProcessesByName("AlriLor")

            ' Queries again after each pass and only leaves once no Domotix process remains, or after a
            ' pass where one could not be ended.
            Do Until list.Length <= 0 Or l_kill_failed
                For Each proc In list
                    Try
                        ' Kill ends the process even if it ignores the close request, and
                        ' WaitForExit blocks until it has exited, so the next query no longer
                        ' lists it.
                        proc.CloseMainWindow()
                        proc.Kill()
                        proc.WaitForExit()
                    Catch ex As Exception
                        tw.WriteLine(Date.Now & " - Impossible de killer le process domotix : " & ex.Message)
                        ' One failure marks the whole pass; the remaining processes in the list
                        ' are still tried before the loop stops.
                        l_kill_failed = True
                    End Try
                Next
                list = System.Diagnostics.Process.GetProcessesByName("AlriLor")
            Loop

            If Not l_kill_failed Then tw.WriteLine(Date.Now & " - Domotix a bien été tué :)")
            Application.DoEvents()

            tw.WriteLine(Date.Now & " - début de la copie")

            ' Copying starts only after the loop above, so no Domotix process it could end holds the files
            ' open.
            CopyDirectory(dir_source, dir_target)
            tw.WriteLine(Date.Now & " - fin de la copie")

            Dim exe As String
            exe = Application.StartupPath() & "\..\AlriLor.exe"
            tw.WriteLine(Date.Now & " - relance domotix situé la: " & exe)
            ' The quotes keep a path containing spaces as one command; Shell starts it without
            ' waiting for it to finish.
            Shell("""" & exe & """")
            tw.WriteLine(Date.Now & " - fin de la maj")
        Catch ex As Exception
            ' An exception from any earlier step skips the remaining ones; it is logged and the
            ' form still closes below.
            tw.WriteLine(Date.Now & " - Erreur lors de la mise à jour : " & ex.Message)
        End Try

        tw.Close()

        ' copy_files runs off the form's thread, so Close goes through Invoke; closing the form
        ' ends ShowDialog in main.
        Me.Invoke(New MethodInvoker(AddressOf Me.Close))

    End Sub

    Private Sub frm_update_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts the update on its own thread so the load handler returns and the form can show
        ' while the update runs.
        Dim t As New Thread(AddressOf copy_files)
        t.Start()
    End Sub

    ''' <summary>
    ''' Copies e_source into e_target recursively, overwriting files of the same name; a failure on
    ''' one file or subfolder is logged and copying continues. It requires tw to be open.
    ''' </summary>
    Public Sub CopyDirectory(ByVal e_source As String, ByVal e_target As String)


        Dim dirInfo As IO.DirectoryInfo
        dirInfo = New IO.DirectoryInfo(e_source)

        'copy all files from given directory
        For Each file As IO.FileInfo In dirInfo.GetFiles
            ' This check only matters for the first file; a source folder with no files is not
            ' created here.
            If Not IO.Directory.Exists(e_target) Then
                tw.WriteLine(Date.Now & " = Création du répertoire " & e_target)
                IO.Directory.CreateDirectory(e_target)
            End If
            Try
                tw.WriteLine(Date.Now & " - Copie du fichier " & file.ToString & " vers " & IO.Path.Combine(e_target, file.Name))
                file.CopyTo(IO.Path.Combine(e_target, file.Name), True)
            Catch ex As Exception
                tw.WriteLine(Date.Now & " - Erreur lors de la copie du fichier " & file.ToString & " vers " & IO.Path.Combine(e_target, file.Name) & ": " & ex.Message)
            End Try
        Next


        'create all sub folders and call recurive function
        For Each subDirInfo As IO.DirectoryInfo In dirInfo.GetDirectories
            ' Each subfolder keeps its name under the target; for example, files\lang\fr.xml goes
            ' to ..\lang\fr.xml.
            Dim subTargetDir As String = IO.Path.Combine(e_target, subDirInfo.Name)
            'creating new folder in target
            Try
                If Not IO.Directory.Exists(subTargetDir) Then
                    IO.Directory.CreateDirectory(subTargetDir)
                End If
            Catch ex As Exception
                tw.WriteLine(Date.Now & " - Erreur lors de la création du sous répertoire" & subTargetDir & ": " & ex.Message)
            End Try
            'calling recursion
            CopyDirectory(subDirInfo.FullName, subTargetDir)
        Next

    End Sub

End Class
