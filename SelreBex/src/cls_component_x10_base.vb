''' <summary>
''' Maps X10 devices onto components. The abstract base at the end turns a stored "address" such as
''' "B12" into a module object bound to one controller shared by every instance; that controller is
''' created lazily from two shared settings. The concrete classes map on, off, ok, plus, minus and
''' level requests onto the module: switching types only turn it on or off, while dimming types step
''' or set its level. Levels flow both ways: module level changes are written back to the "level"
''' data, and commands received by the controller update the matching component and are re-raised as
''' a text event.
''' </summary>
Public Class cls_comp_x10_am12 : Inherits cls_component_x10_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.appliance

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Without dimming, minus switches fully off and plus fully on.
    ''' </summary>
    Public Overrides Sub do_minus()

        If IsNothing(x10_module) = False Then
            x10_module.Off()
        End If

    End Sub

    ''' <summary>
    ''' Ok toggles, and any level above 0 counts as on, so a module at level 30 goes off and one at
    ''' 0 goes on.
    ''' </summary>
    Public Overrides Sub do_ok()

        If IsNothing(x10_module) = False Then
            If x10_module.level > 0 Then
                x10_module.Off()
            Else
                x10_module.On()
            End If
        End If

    End Sub

    Public Overrides Sub do_plus()

        If IsNothing(x10_module) = False Then
            x10_module.On()
        End If

    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()

        ' x10_module stays Nothing when the stored address could not be parsed; the base handler
        ' still runs before this check.
        If IsNothing(x10_module) Then Exit Sub

        x10_module.On()

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.Off()

    End Sub

    Public Overrides Function get_type() As String
        Return "X10 AM12"
    End Function

End Class

''' <summary>
''' Same behaviour as the AM12 class; only the type label differs.
''' </summary>
Public Class cls_comp_x10_aw12 : Inherits cls_comp_x10_am12

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_type() As String
        Return "X10 AW12"
    End Function

End Class

Public Class cls_comp_x10_lm12 : Inherits cls_component_x10_base

    Const dim_step As Integer = 30

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.light

    End Function

    ''' <summary>
    ''' Reports dimming support; for this type plus and minus step the level instead of switching.
    ''' </summary>
    Public Overrides Function dimmer_management() As Boolean
        Return True
    End Function

    Public Overrides Sub do_minus()

        If IsNothing(x10_module) = False Then
            ' Each press moves the level by one Decrease step as the module defines it.
            x10_module.Decrease()
        End If

    End Sub

    Public Overrides Sub do_ok()

        If IsNothing(x10_module) = False Then
            If x10_module.level > 0 Then
                x10_module.Off()
            Else
                x10_module.On()
            End If
        End If

    End Sub

    Public Overrides Sub do_plus()

        If IsNothing(x10_module) = False Then
            x10_module.Increase()
        End If

    End Sub

    Public Overrides Sub do_level(ByVal e_level As Long)

        If IsNothing(x10_module) = False Then
            ' CInt narrows the Long to the Integer that SetLevel takes.
            x10_module.SetLevel(CInt(e_level))
        End If

    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.On()

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.Off()

    End Sub

    Public Overrides Function get_type() As String
        Return "X10 LM12"
    End Function

End Class

Public Class cls_comp_x10_lm15 : Inherits cls_component_x10_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.light

    End Function

    ''' <summary>
    ''' Same result as the base get_state: the module level, or the Integer default 0 when no module
    ''' was built.
    ''' </summary>
    Public Overrides Function get_state() As Integer

        If IsNothing(x10_module) = False Then
            Return x10_module.level
        End If

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return False
    End Function

    Public Overrides Sub do_minus()

        If IsNothing(x10_module) = False Then
            x10_module.Off()
        End If

    End Sub

    Public Overrides Sub do_ok()

        If IsNothing(x10_module) = False Then
            If x10_module.level > 0 Then
                x10_module.Off()
            Else
                x10_module.On()
            End If
        End If

    End Sub

    Public Overrides Sub do_plus()

        If IsNothing(x10_module) = False Then
            x10_module.On()
        End If

    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.On()

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.Off()

    End Sub

    Public Overrides Function get_type() As String
        Return "X10 LM15"
    End Function

End Class

''' <summary>
''' Reuses all of the LM12 dimming behaviour under another type label.
''' </summary>
Public Class cls_comp_x10_lw12 : Inherits cls_comp_x10_lm12

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_type() As String
        Return "X10 LW12"
    End Function

End Class

Public Class cls_comp_x10_sw10 : Inherits cls_component_x10_base

    Const dim_step As Integer = 30

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    ''' <summary>
    ''' Controlled exactly like the LM12 class, but reports nature store.
    ''' </summary>
    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.store

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return True
    End Function

    Public Overrides Sub do_minus()

        If IsNothing(x10_module) = False Then
            x10_module.Decrease()
        End If

    End Sub

    Public Overrides Sub do_ok()

        If IsNothing(x10_module) = False Then
            If x10_module.level > 0 Then
                x10_module.Off()
            Else
                x10_module.On()
            End If
        End If

    End Sub

    Public Overrides Sub do_plus()

        If IsNothing(x10_module) = False Then
            x10_module.Increase()
        End If

    End Sub

    Public Overrides Sub do_level(ByVal e_level As Long)

        If IsNothing(x10_module) = False Then
            x10_module.SetLevel(CInt(e_level))
        End If

    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.On()

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()

        If IsNothing(x10_module) Then Exit Sub

        x10_module.Off()

    End Sub

    Public Overrides Function get_type() As String
        Return "X10 SW10"
    End Function

End Class

''' <summary>
''' Inherits all SW10 behaviour; only the type label differs.
''' </summary>
Public Class cls_comp_x10_swm1p : Inherits cls_comp_x10_sw10

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_type() As String
        Return "X10 SWM1P"
    End Function

End Class

Public MustInherit Class cls_component_x10_base : Inherits cls_component_base

    ''' <summary>
    ''' Raw address text as stored, for example "B12", kept even when it could not be parsed into a
    ''' module.
    ''' </summary>
    Public x10_address As String

    ''' <summary>
    ''' Nothing when the address was too short or its unit part was not numeric, which is why every
    ''' action checks for it. WithEvents lets x10_module_OnLevelChanged receive its level changes.
    ''' </summary>
    Public WithEvents x10_module As BelnoVex.X10Application

    Public Shared Property cm11_com_port As String
        Get
            Return _cm11_com_port
        End Get
        Set(ByVal value As String)
            ' Clearing _controller makes the next read of controller build a new one with the
            ' changed port.
            _cm11_com_port = value
            _controller = Nothing
        End Set
    End Property
    Private Shared _cm11_com_port As String

    Public Shared Property controller_type As String
        Get
            Return _controller_type
        End Get
        Set(ByVal value As String)
            ' Clearing _controller forces the next read to build the controller of the newly
            ' chosen type.
            _controller_type = value
            _controller = Nothing
        End Set
    End Property
    Private Shared _controller_type As String

    ''' <summary>
    ''' Shared by every X10 component and declared WithEvents, so the shared CommandReceived handler
    ''' below gets commands from whichever controller is current.
    ''' </summary>
    Public Shared WithEvents _controller As BelnoVex.IX10Controller

    Public Shared Property controller() As BelnoVex.IX10Controller
        Get
            ' Built on first read. An unlisted type, or a constructor that fails (which is also
            ' reported and logged), leaves _controller Nothing, so the next read tries again.
            If IsNothing(_controller) Then
                Try

                    ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Initialisation du controler X10")
                    ' "CM11" uses the shared port setting; "CM15" takes no arguments.
                    Select Case _controller_type

                        Case "CM11"
                            _controller = New BelnoVex.X10CM11Controller(cm11_com_port)

                        Case "CM15"
                            _controller = New BelnoVex.X10CM15PROController


                    End Select
                Catch ex As Exception

                    ZalviVo.cls_binder.dialog_manager.show_alert(Nothing, "Controlleur introuvable", 5)
                    ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de l'initialisation du controller x10: " & ex.Message)

                End Try
            End If
            Return _controller
        End Get
        Set(ByVal value As BelnoVex.IX10Controller)
            _controller = value
        End Set
    End Property

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)


        Dim code_house As String
        Dim unit_code As String

        ' The address is a house letter followed by a unit number: "b12" gives house b and unit
        ' 12, while "b" (too short) or "bx" (non-numeric unit) builds no module.
        x10_address = obj_component_manager.get_component_data(Me, "address")
        If x10_address.Length > 1 Then
            code_house = x10_address(0)
            unit_code = x10_address.Substring(1)
            If IsNumeric(unit_code) Then
                ' Reading controller here creates the shared controller on the first X10 component
                ' constructed, if it does not exist yet.
                x10_module = New BelnoVex.X10Application(controller, get_code_house_from_letter(code_house), CInt(unit_code))
                Dim level_txt As String

                level_txt = obj_component_manager.get_component_data(Me, "level")
                ' Restores the last saved level; a missing or non-numeric value starts the module
                ' at 0.
                If IsNumeric(level_txt) Then
                    x10_module.level = CInt(level_txt)
                Else
                    x10_module.level = 0
                End If

            End If
        End If

    End Sub

    Public Overrides Function get_state() As Integer

        ' Returns the Integer default 0 when no module exists.
        If IsNothing(x10_module) = False Then
            Return x10_module.level
        End If

    End Function

    Public Overrides Function configure_component() As Boolean

        Dim txt_res As String

        txt_res = obj_component_manager.get_component_data(Me, "address")
        txt_res = ZalviVo.cls_binder.dialog_manager.show_keyboard("Adresse X10:", txt_res)
        ' Only the address text is saved; x10_module is built only in the constructor, so the new
        ' address is used when the component is next constructed.
        If txt_res <> "" Then
            obj_component_manager.set_component_data(Me, "address", txt_res)
            Return True
        Else
            Return False
        End If

    End Function

    Private Function get_code_house_from_letter(ByVal e_string As String) As BelnoVex.HouseCode

        ' The letter is lowered first, so "B" and "b" both give HouseCode.b.
        Select Case e_string.ToLower
            Case "a" : Return BelnoVex.HouseCode.a
            Case "b" : Return BelnoVex.HouseCode.b
            Case "c" : Return BelnoVex.HouseCode.c
            Case "d" : Return BelnoVex.HouseCode.d
            Case "e" : Return BelnoVex.HouseCode.e
            Case "f" : Return BelnoVex.HouseCode.f
            Case "g" : Return BelnoVex.HouseCode.g
            Case "h" : Return BelnoVex.HouseCode.h
            Case "i" : Return BelnoVex.HouseCode.i
            Case "j" : Return BelnoVex.HouseCode.j
            Case "k" : Return BelnoVex.HouseCode.k
            Case "l" : Return BelnoVex.HouseCode.l
            Case "m" : Return BelnoVex.HouseCode.m
            Case "n" : Return BelnoVex.HouseCode.n
            Case "o" : Return BelnoVex.HouseCode.o
            Case "p" : Return BelnoVex.HouseCode.p
        End Select

    End Function

    Private Sub x10_module_OnLevelChanged(ByVal Level As Integer) Handles x10_module.OnLevelChanged

        ' Saves the module's own level rather than the event argument, so the stored "level"
        ' matches what get_state returns.
        obj_component_manager.set_component_data(Me, "level", x10_module.level.ToString)

    End Sub

    Private Shared Sub _controller_CommandReceived(ByVal Device As String, ByVal Command As String) Handles _controller.CommandReceived

        Dim comp As cls_component_base
        Dim new_level As Integer
        Dim evt_cmd As String

        ' Device is compared with the stored address text, so a component is found only when its
        ' saved address equals the text the controller reports.
        comp = obj_component_manager.get_component_by_data_value("address", Device)
        If IsNothing(comp) = False Then
            ' "0" and "100" are absolute levels; any other value is a signed change added to the
            ' current level and clamped to 0..100. For example, level 40 with "-50" gives 0, and
            ' with "30" gives 70.
            Select Case Command
                Case "0" : new_level = 0
                Case "100" : new_level = 100
                Case Else

                    new_level = CType(comp, cls_component_x10_base).x10_module.level + CInt(Command)
                    If new_level > 100 Then
                        new_level = 100
                    End If
                    If new_level < 0 Then
                        new_level = 0
                    End If
            End Select
            CType(comp, cls_component_x10_base).x10_module.level = new_level
            ' Signals that component data changed after the level update.
            obj_component_manager.raise_evt_component_list_has_change()
        End If

        ' Raised even when no component matched; for example, Device "A3" with Command "100" gives
        ' "x10 a3 100".
        evt_cmd = "x10 " & Device.ToLower & " " & Command
        raise_evt_event(evt_cmd)

    End Sub

End Class
