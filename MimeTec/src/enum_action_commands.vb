''' <summary>
''' Byte-backed list of remote-control button commands whose members take implicit values from 0 in
''' declaration order, so inserting or reordering members shifts the numeric value of every later
''' one. The configuration form lists these member names and passes them as text keys to the
''' receiver object, so renaming a member also changes the key used to look up its learned code.
''' </summary>
Public Enum enum_action_commands As Byte
    remote_btn_0
    remote_btn_1
    remote_btn_2
    remote_btn_3
    remote_btn_4
    remote_btn_5
    remote_btn_6
    remote_btn_7
    remote_btn_8
    remote_btn_9
    remote_btn_exit
    remote_btn_menu
    remote_btn_fullscreen
    remote_btn_speak
    remote_btn_mute
    remote_btn_pref
    remote_btn_help
    remote_btn_menu_next
    remote_btn_menu_prev
    remote_btn_volume_plus
    remote_btn_volume_minus
    remote_btn_top
    remote_btn_bottom
    remote_btn_left
    remote_btn_right
    remote_btn_ok
    remote_btn_stop
    remote_btn_pause
    remote_btn_play
    remote_btn_backward
    remote_btn_forward
    remote_btn_record
    remote_btn_char
    remote_btn_none
    remote_btn_tv
    remote_btn_video
    remote_btn_epg
    remote_btn_music
    remote_btn_pictures
    remote_btn_radio
    remote_btn_red_a
    remote_btn_green_b
    remote_btn_yellow_c
    remote_btn_blue_d
    remote_btn_dvd
    remote_btn_web
    remote_btn_timer
    remote_btn_home
    remote_btn_teletext
    remote_btn_tv_records
    remote_btn_sharp
    remote_btn_star
    remote_btn_subtitle
    remote_btn_find

End Enum
