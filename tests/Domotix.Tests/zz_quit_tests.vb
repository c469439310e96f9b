Imports AlriLor

''' <summary>
''' Quitting from home_menu ends the program (the last test class to run).
''' </summary>
Public Class zz_quit_tests

    <Fact>
    Public Sub quit_from_home_menu_unloads_the_modules_and_closes_the_log()
        test_env.start_program()
        ZalviVo.cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
        ZalviVo.cls_binder.execute("navigator.quit_domotix", "", Nothing)

        Assert.True(test_env.wait_for(Function() test_env.program_has_ended, 30))
        Assert.Contains("== FIN ==", File.ReadAllText(Path.Combine(Application.StartupPath, "lorvelor_log_autosave.txt")))
    End Sub

End Class
