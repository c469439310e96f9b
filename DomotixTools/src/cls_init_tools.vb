Public Class cls_init_tools

    ''' <summary>
    ''' Makes the program's folder the current one, so that the relative paths of the tools (module
    ''' files, pref\) resolve there.
    ''' </summary>
    Public Shared Sub init_tools()
        IO.Directory.SetCurrentDirectory(Application.StartupPath)
    End Sub

End Class
