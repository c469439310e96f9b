Imports AlriLor

''' <summary>
''' Quitting from home_menu ends the program (the last test class to run); the run's data is then
''' cleaned up (test_env.clean_up).
''' </summary>
Public Class zz_quit_tests
    Implements IDisposable

    <Fact>
    Public Sub quit_from_home_menu_unloads_the_modules_and_closes_the_log()
        test_env.start_program()
        ZalviVo.cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
        ZalviVo.cls_binder.execute("navigator.quit_domotix", "", Nothing)

        Assert.True(test_env.wait_for(Function() test_env.program_has_ended, 30))
        Assert.Contains("== FIN ==", File.ReadAllText(Path.Combine(Application.StartupPath, "lorvelor_log_autosave.txt")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        test_env.clean_up()
    End Sub

End Class
