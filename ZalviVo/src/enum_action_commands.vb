''' <summary>
''' Command codes for remote control buttons, numbered consecutively from 0 to 52. The first ten
''' values equal their digit, so for a digit button the value is the number itself, e.g.
''' remote_btn_7 is 7. The other values are only distinct codes with no arithmetic meaning.
''' remote_btn_none is 32, in the middle of the list rather than at its start.
''' </summary>
Public Enum enum_action_commands

    remote_btn_0 = 0
    remote_btn_1 = 1
    remote_btn_2 = 2
    remote_btn_3 = 3
    remote_btn_4 = 4
    remote_btn_5 = 5
    remote_btn_6 = 6
    remote_btn_7 = 7
    remote_btn_8 = 8
    remote_btn_9 = 9
    remote_btn_exit = 10
    remote_btn_menu = 11
    remote_btn_fullscreen = 12
    remote_btn_speak = 13
    remote_btn_mute = 14
    remote_btn_pref = 15
    remote_btn_help = 16
    remote_btn_menu_next = 17
    remote_btn_menu_prev = 18
    remote_btn_volume_plus = 19
    remote_btn_volume_minus = 20
    remote_btn_top = 21
    remote_btn_bottom = 22
    remote_btn_left = 23
    remote_btn_right = 24
    remote_btn_ok = 25
    remote_btn_stop = 26
    remote_btn_pause = 27
    remote_btn_play = 28
    remote_btn_backward = 29
    remote_btn_forward = 30
    remote_btn_record = 31
    remote_btn_none = 32
    remote_btn_tv = 33
    remote_btn_video = 34
    remote_btn_epg = 35
    remote_btn_music = 36
    remote_btn_pictures = 37
    remote_btn_radio = 38
    remote_btn_red_a = 39
    remote_btn_green_b = 40
    remote_btn_yellow_c = 41
    remote_btn_blue_d = 42
    remote_btn_dvd = 43
    remote_btn_web = 44
    remote_btn_timer = 45
    remote_btn_home = 46
    remote_btn_teletext = 47
    remote_btn_tv_records = 48
    remote_btn_sharp = 49
    remote_btn_star = 50
    remote_btn_subtitle = 51
    remote_btn_find = 52
End Enum
