''' <summary>
''' Modifier keys as Keys values; their names prefix keyboard shortcut keys.
''' </summary>
Public Class cls_enum_modifier_key

    Public Enum enum_modifier_key
        none = 0
        ctrl = Keys.ControlKey
        alt = Keys.Menu
        shift = Keys.ShiftKey
    End Enum


End Class
