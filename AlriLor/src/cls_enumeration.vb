''' <summary>
''' Holds the display enumerations.
''' </summary>
Public Class cls_enumeration

	Public Enum enum_screen_type
		normal = 0
		dialog = 1
		alert = 2
	End Enum

	Public Enum enum_control_navigation_direction
		horizontal = 0
		vertical = 1
		all = 2
		none = 3
	End Enum

	Public Enum enum_img_size
		normal = 0
		stretch = 1
		zoom = 2
		scaled_zoom = 3
	End Enum

	Public Enum enum_v_text_align
		top = 0
		center = 1
		bottom = 2
	End Enum

	Public Enum enum_h_text_align
		left = 0
		center = 1
		right = 2
	End Enum

	''' <summary>
	''' No explicit values, so normal=0 up to first_maj=3. Reordering these members changes
	''' their numbers.
	''' </summary>
	Public Enum enum_text_case
		normal
		upper
		lower
		first_maj
	End Enum

	Public Enum enum_function_event
		validate = 0
		[option] = 1
		file = 2
		up = 3
		down = 4
		deeper_folder = 5
		selection_change = 6
	End Enum

	Public Enum enum_listview_display_layout
		list = 0
		icon = 1
		circle = 2
		pyramid = 3
	End Enum


End Class
