Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Sets the system volume and mute through the winmm mixer API. All members are Shared, so the
''' selected line and the current level apply to the whole process.
''' </summary>
Public Class cls_Sound

    ''' <summary>
    ''' Carries the level on the 0-100 scale, not the value sent to the mixer.
    ''' </summary>
    Public Shared Event evt_volume_has_changed(ByVal e_value As Integer)
    ''' <summary>
    ''' Last level passed to SetVolume, on the 0-100 scale. volume_up and volume_down step from this
    ''' value, not from the device's actual volume, and it stays 0 until SetVolume is first called.
    ''' </summary>
    Public Shared current_volume_level As Integer

    ''' <summary>
    ''' "wave", in any case, selects the wave-out source line. Any other string selects the speaker
    ''' destination line, which is also the default. This only affects later SetVolume and SetSound
    ''' calls. A Nothing argument throws on ToLower.
    ''' </summary>
    Public Shared Sub SetControlMode(ByVal e_mode As String)
        Select Case e_mode.ToLower
            Case "wave"
                controlMode = MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT
            Case Else
                controlMode = MIXERLINE_COMPONENTTYPE_DST_SPEAKERS
        End Select
    End Sub

    ''' <summary>
    ''' Level is on a 0-100 scale and is scaled to the control's lMaximum. For example, with
    ''' lMaximum 65535 and Level 50, 65535 * 0.5 = 32767.5, which rounds to even and gives 32768.
    ''' Level is not clamped here; only volume_up and volume_down clamp it.
    ''' </summary>
    Public Shared Sub SetVolume(ByVal Level As Integer)

        ' the maximum value for the volume used in the calculations
        ' below, this is necessary becuase the trackbars actual
        ' maximum value is not the one used to set sound behaviour
        Const maximum As Integer = 100

        Dim mxHandle As Integer
        Dim lSupportedVolumeControl As MIXERCONTROL = New MIXERCONTROL
        Dim volumeLevel As Integer
        Dim nRet As Integer

        ' open the mixer
        nRet = mixerOpen(mxHandle, 0, 0, 0, 0)
        ' Uses mixer device 0 with no callback. If the open fails, the sub returns without
        ' updating current_volume_level or raising the event.
        If Not (nRet = MMSYSERR_NOERROR) Then
            Exit Sub
        End If

        ' Attempt to find a volume control 
        If Not GetVolumeControl(mxHandle, controlMode, MIXERCONTROL_CONTROLTYPE_VOLUME, lSupportedVolumeControl) Then
            mixerClose(mxHandle)
            Exit Sub
        End If

        ' calculate the appropriate volume setting based on the control
        ' range of the soundcard like this we can make allow for trackbars
        ' that don't go to 60000 as well as see our volume setting (vol)
        volumeLevel = lSupportedVolumeControl.lMaximum * (Level / maximum)

        ' Stored before the control is written, so volume_up and volume_down continue from the
        ' requested level.
        current_volume_level = Level

        ' set the volume to the new level
        SetVolumeControl(mxHandle, lSupportedVolumeControl, volumeLevel)
        mixerClose(mxHandle)

        RaiseEvent evt_volume_has_changed(Level)
    End Sub

    ''' <summary>
    ''' Writes to the boolean mute control of the line chosen by controlMode. Neither
    ''' current_volume_level nor the volume event is touched.
    ''' </summary>
    Public Shared Sub SetSound(ByVal boolMute As Boolean)
        Dim mxHandle As Integer
        Dim lSupportedVolumeControl As MIXERCONTROL = New MIXERCONTROL
        Dim volumeLevel As Integer
        Dim nRet As Integer

        ' open the mixer
        nRet = mixerOpen(mxHandle, 0, 0, 0, 0)
        If Not (nRet = MMSYSERR_NOERROR) Then
            Exit Sub
        End If

        ' find a mute control
        If Not GetVolumeControl(mxHandle, controlMode, MIXERCONTROL_CONTROLTYPE_MUTE, lSupportedVolumeControl) Then
            mixerClose(mxHandle)
            Exit Sub
        End If

        ' The mute control takes 1 to mute and 0 to unmute.
        If (boolMute = True) Then
            volumeLevel = 1
        Else
            volumeLevel = 0
        End If

        ' set the volume to the new level
        SetVolumeControl(mxHandle, lSupportedVolumeControl, volumeLevel)
        mixerClose(mxHandle)


    End Sub

    ''' <summary>
    ''' Finds the line of componentType, then the first control of ctrlType on that line, and copies
    ''' it into mxc. Returns True only when both API calls succeed. When the control lookup fails,
    ''' execution falls through to End Function and returns the default False.
    ''' </summary>
    Private Shared Function GetVolumeControl(ByVal hmixer As Integer, ByVal componentType As Integer, ByVal ctrlType As Integer, ByRef mxc As MIXERCONTROL) As Boolean

        Dim mxlc As MIXERLINECONTROLS = New MIXERLINECONTROLS
        Dim mxl As MIXERLINE = New MIXERLINE
        Dim pmxctrl As IntPtr
        ' cbStruct must hold the marshalled size of this layout, because the API checks it before
        ' filling the structure.
        mxl.cbStruct = Marshal.SizeOf(mxl)
        mxl.dwComponentType = componentType

        ' With the COMPONENTTYPE flag, the line is found by the dwComponentType set above, and
        ' dwLineID is filled in for the control lookup.
        Dim rc As Integer = mixerGetLineInfo(hmixer, mxl, MIXER_GETLINEINFOF_COMPONENTTYPE)
        If (MMSYSERR_NOERROR = rc) Then

            mxlc.cbStruct = Marshal.SizeOf(mxlc)
            mxlc.dwLineID = mxl.dwLineID
            mxlc.dwControl = ctrlType
            ' ONEBYTYPE returns a single control, so the buffer is sized for exactly one
            ' MIXERCONTROL.
            mxlc.cControls = 1
            mxlc.cbmxctrl = Marshal.SizeOf(mxc)

            ' alocate buffer for the control
            pmxctrl = Marshal.AllocHGlobal(Marshal.SizeOf(mxc))
            ' The API writes the control into this unmanaged buffer, not into mxc, so it is copied
            ' back with PtrToStructure below.
            mxlc.pamxctrl = pmxctrl
            mxc.cbStruct = Marshal.SizeOf(mxc)

            ' get the control
            rc = mixerGetLineControls(hmixer, mxlc, MIXER_GETLINECONTROLSF_ONEBYTYPE)
            If (MMSYSERR_NOERROR = rc) Then

                ' The copy must happen before FreeHGlobal. Both branches free the buffer.
                mxc = _
                    CType(Marshal.PtrToStructure(mxlc.pamxctrl, GetType(MIXERCONTROL)), MIXERCONTROL)

                ' release the pointer
                Marshal.FreeHGlobal(pmxctrl)

                Return True
            Else
                Marshal.FreeHGlobal(pmxctrl)
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends one unsigned value to control mxc. cChannels = 1 passes a single value for the
    ''' control.
    ''' </summary>
    Private Shared Function SetVolumeControl(ByVal hmixer As Integer, ByVal mxc As MIXERCONTROL, ByVal volume As Integer) As Boolean

        Dim mxcd As MIXERCONTROLDETAILS
        Dim vol As MIXERCONTROLDETAILS_UNSIGNED
        Dim hptr As IntPtr
        Dim mmRes As Integer

        ' item 0 means the value is not addressed to an item of a multiple-item control.
        mxcd.item = 0
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cbStruct = Marshal.SizeOf(mxcd)
        mxcd.cbDetails = Marshal.SizeOf(vol)

        ' allocate a buffer for the control value buffer
        hptr = Marshal.AllocHGlobal(Marshal.SizeOf(vol))

        ' The buffer is freed only after mixerSetControlDetails returns, because the API reads the
        ' value from it during the call.
        mxcd.paDetails = hptr
        mxcd.cChannels = 1
        vol.dwValue = volume

        ' copy the data into the control value buffer 
        Marshal.StructureToPtr(vol, hptr, False)

        ' set the control value
        mmRes = mixerSetControlDetails(hmixer, mxcd, 0)
        ' free the buffer 
        Marshal.FreeHGlobal(hptr)
        If (MMSYSERR_NOERROR = mmRes) Then
            ' success
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Adds volume_step and clamps at 100, then applies. For example, 97 + 5 = 102 becomes 100.
    ''' </summary>
    Public Shared Sub volume_up()
        current_volume_level = current_volume_level + volume_step
        If current_volume_level > 100 Then
            current_volume_level = 100
        End If

        SetVolume(current_volume_level)

    End Sub

    ''' <summary>
    ''' Subtracts volume_step and clamps at 0, then applies. For example, 3 - 5 = -2 becomes 0.
    ''' </summary>
    Public Shared Sub volume_down()
        current_volume_level = current_volume_level - volume_step
        If current_volume_level < 0 Then
            current_volume_level = 0
        End If

        SetVolume(current_volume_level)

    End Sub

    ''' <summary>
    ''' Values mirror the winmm mixer constants. Changing them changes which line or control the API
    ''' selects.
    ''' </summary>
    Const MMSYSERR_NOERROR As Integer = 0
    Const MAXPNAMELEN As Integer = 32
    Const MIXER_LONG_NAME_CHARS As Integer = 64
    Const MIXER_SHORT_NAME_CHARS As Integer = 16

    ' various control types
    Const MIXERCONTROL_CT_CLASS_FADER As Integer = &H50000000
    Const MIXERCONTROL_CT_UNITS_UNSIGNED As Integer = &H30000
    Const MIXERCONTROL_CT_UNITS_BOOLEAN As Integer = &H10000
    Const MIXERCONTROL_CT_CLASS_SWITCH As Integer = &H20000000

    ' component types
    'The documentation on these specifies them as dwComponentType field of the MIXERLINE structure.
    Const MIXERLINE_COMPONENTTYPE_DST_FIRST As Integer = &H0
    Const MIXERLINE_COMPONENTTYPE_SRC_FIRST As Integer = &H1000
    ''' <summary>
    ''' 0x1000 + 8 = 0x1008 for wave-out, and 0 + 4 = 4 for speakers.
    ''' </summary>
    Const MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT As Integer = MIXERLINE_COMPONENTTYPE_SRC_FIRST + 8
    Const MIXERLINE_COMPONENTTYPE_DST_SPEAKERS As Integer = MIXERLINE_COMPONENTTYPE_DST_FIRST + 4

    ' control types
    Const MIXERCONTROL_CONTROLTYPE_FADER As Integer = MIXERCONTROL_CT_CLASS_FADER Or MIXERCONTROL_CT_UNITS_UNSIGNED
    ''' <summary>
    ''' (0x50000000 Or 0x30000) + 1 = 0x50030001.
    ''' </summary>
    Const MIXERCONTROL_CONTROLTYPE_VOLUME As Integer = MIXERCONTROL_CONTROLTYPE_FADER + 1
    Const MIXER_GETLINEINFOF_COMPONENTTYPE As Integer = &H3
    Const MIXER_GETLINECONTROLSF_ONEBYTYPE As Integer = &H2

    Const MIXERCONTROL_CONTROLTYPE_BASS As Integer = MIXERCONTROL_CONTROLTYPE_VOLUME + 1
    Const MIXERCONTROL_CONTROLTYPE_TREBLE As Integer = MIXERCONTROL_CONTROLTYPE_BASS + 1
    Const MIXERCONTROL_CONTROLTYPE_EQUALIZER As Integer = MIXERCONTROL_CONTROLTYPE_TREBLE + 1
    Const MIXERCONTROL_CONTROLTYPE_BOOLEAN As Integer = MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_UNITS_BOOLEAN
    ''' <summary>
    ''' (0x20000000 Or 0x10000) + 2 = 0x20010002.
    ''' </summary>
    Const MIXERCONTROL_CONTROLTYPE_MUTE = MIXERCONTROL_CONTROLTYPE_BOOLEAN + 2

    ''' <summary>
    ''' Step on the 0-100 scale, so 20 steps cover the full range.
    ''' </summary>
    Private Const volume_step As Integer = 5


    ''' <summary>
    ''' Offsets are set by hand, and cbStruct is taken from Marshal.SizeOf of this layout. Moving a
    ''' field therefore changes both where the API writes and the size it is told.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Private Structure MIXERLINE
        <FieldOffset(0)> _
        Public cbStruct As Integer         'DWORD  cbStruct;      /* size of MIXERLINE structure */
        <FieldOffset(4)> _
        Public dwDestination As Integer    'DWORD  dwDestination; /* zero based destination index */
        <FieldOffset(8)> _
        Public dwSource As Integer         'DWORD  dwSource;      /* zero based source index (if source) */
        <FieldOffset(12)> _
        Public dwLineID As Integer         'DWORD  dwLineID;      /* unique line id for mixer device */
        <FieldOffset(16)> _
        Public fdwLine As Integer          'DWORD  fdwLine;       /* state/information about line */
        <FieldOffset(20)> _
        Public dwUser As Integer           'DWORD_PTR dwUser;     /* driver specific information */
        <FieldOffset(24)> _
        Public dwComponentType As Integer  'DWORD  dwComponentType; /* component type line connects to */
        <FieldOffset(28)> _
        Public cChannels As Integer        'DWORD  cChannels;     /* number of channels line supports */
        <FieldOffset(32)> _
        Public cConnections As Integer     'DWORD  cConnections;  /* number of connections (possible) */
        <FieldOffset(36)> _
        Public cControls As Integer        'DWORD  cControls;     /* number of controls at this line */
        <FieldOffset(40)> _
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=MIXER_SHORT_NAME_CHARS)> _
        Public szShortName As String       'CHAR   szShortName[MIXER_SHORT_NAME_CHARS];
        <FieldOffset(56)> _
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=MIXER_LONG_NAME_CHARS)> _
        Public szName As String            'CHAR   szName[MIXER_LONG_NAME_CHARS];
        <FieldOffset(120)> _
        Public dwType As Integer           'DWORD  dwType;
        <FieldOffset(124)> _
        Public dwDeviceID As Integer       'DWORD  dwDeviceID; 
        <FieldOffset(128)> _
        Public wMid As Integer             'WORD   wMid;          /* product specifics */
        <FieldOffset(132)> _
        Public wPid As Integer             'WORD   wPid;
        <FieldOffset(136)> _
        Public vDriverVersion As Integer   'MMVERSION vDriverVersion;
        <FieldOffset(168)> _
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=MAXPNAMELEN)> _
        Public szPname As String           'CHAR   szPname[MAXPNAMELEN];
    End Structure

    <StructLayout(LayoutKind.Explicit)> _
    Private Structure MIXERLINECONTROLS
        <FieldOffset(0)> _
        Public cbStruct As Integer         'DWORD  cbStruct;       /* size in Byte of MIXERLINECONTROLS */
        <FieldOffset(4)> _
        Public dwLineID As Integer         'DWORD  dwLineID;       /* line id to get controls for */
        <FieldOffset(8)> _
        Public dwControl As Integer        'DWORD  dwControl;      /* MIXER_GETLINECONTROLSBYxxx, one control type */
        <FieldOffset(12)> _
        Public cControls As Integer        'DWORD  cControls;      /* count of controls pmxctrl points to */
        <FieldOffset(16)> _
        Public cbmxctrl As Integer         'DWORD  cbmxctrl;       /* size in Byte of _one_ MIXERCONTROL */
        <FieldOffset(20)> _
        Public pamxctrl As IntPtr          'LPMIXERCONTROL pamxctrl;/* pointer to first MIXERCONTROL array */
    End Structure

    ''' <summary>
    ''' lMinimum and lMaximum at offsets 100 and 104 give the range that SetVolume scales into.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Private Structure MIXERCONTROL
        <FieldOffset(0)> _
        Public cbStruct As Integer       ' DWORD  cbStruct;           /* size in Byte of MIXERCONTROL */
        <FieldOffset(4)> _
        Public dwControlID As Integer    ' DWORD  dwControlID;        /* unique control id for mixer device */
        <FieldOffset(8)> _
        Public dwControlType As Integer  ' DWORD  dwControlType;      /* MIXERCONTROL_CONTROLTYPE_xxx */
        <FieldOffset(12)> _
        Public fdwControl As Integer     'DWORD  fdwControl;          /* MIXERCONTROL_CONTROLF_xxx */
        <FieldOffset(16)> _
        Public cMultipleItems As Integer 'DWORD  cMultipleItems;      /* if MIXERCONTROL_CONTROLF_MULTIPLE set */
        <FieldOffset(20)> _
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=MIXER_SHORT_NAME_CHARS)> _
        Public szShortName As String     'CHAR   szShortName[MIXER_SHORT_NAME_CHARS];
        <FieldOffset(36)> _
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=MIXER_LONG_NAME_CHARS)> _
        Public szName As String          'CHAR   szName[MIXER_LONG_NAME_CHARS];
        <FieldOffset(100)> _
        Public lMinimum As Integer       'LONG   lMinimum;            /* MIXERCONTROL_CONTROLF_BOUNDED */
        <FieldOffset(104)> _
        Public lMaximum As Integer       'LONG   lMaximum;            /* MIXERCONTROL_CONTROLF_BOUNDED */
        <FieldOffset(108)> _
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=11)> _
        Public reserved() As Integer     'DWORD  reserved[10];
    End Structure

    ''' <summary>
    ''' paDetails points to cChannels entries, each cbDetails bytes long.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Private Structure MIXERCONTROLDETAILS
        <FieldOffset(0)> _
        Public cbStruct As Integer          'DWORD      cbStruct;       /* size in Byte of MIXERCONTROLDETAILS */
        <FieldOffset(4)> _
        Public dwControlID As Integer       'DWORD      dwControlID;    /* control id to get/set details on */
        <FieldOffset(8)> _
        Public cChannels As Integer         'DWORD      cChannels;      /* number of channels in paDetails array */
        <FieldOffset(12)> _
        Public item As Integer              'DWORD      item;           /* hwndOwner or cMultipleItems (r) */
        <FieldOffset(16)> _
        Public cbDetails As Integer         'DWORD      cbDetails;      /* size of _one_ details_XX struct */
        <FieldOffset(20)> _
        Public paDetails As IntPtr          'LPVOID     paDetails;      /* pointer to array of details_XX structs */
    End Structure

    <StructLayout(LayoutKind.Explicit)> _
    Private Structure MIXERCONTROLDETAILS_UNSIGNED
        <FieldOffset(0)> _
        Public dwValue As Integer    ' DWORD    dwValue; 
    End Structure


    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mixerOpen", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function mixerOpen(ByRef phmx As Integer, _
                                    <MarshalAs(UnmanagedType.U4)> ByVal uMxId As Integer, _
                                    ByVal dwCallback As Integer, ByVal dwInstance As Integer, _
                                    ByVal fdwOpen As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mixerClose", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function mixerClose(<MarshalAs(UnmanagedType.I4)> ByVal hmx As Integer) As Integer
    End Function

    ''' <summary>
    ''' The A entry points take single-byte strings, matching CharSet.Ansi and the ByValTStr fields.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mixerGetLineInfoA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function mixerGetLineInfo( _
                            <MarshalAs(UnmanagedType.I4)> ByVal hmxobj As Integer, _
                            ByRef pmxl As MIXERLINE, ByVal fdwInfo As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mixerGetLineControlsA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function mixerGetLineControls(<MarshalAs(UnmanagedType.I4)> ByVal hmxobj As Integer, _
                                                 ByRef pmxlc As MIXERLINECONTROLS, _
                                                 ByVal fdwControls As Integer) As Integer

    End Function

    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mixerSetControlDetails", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function mixerSetControlDetails(<MarshalAs(UnmanagedType.I4)> ByVal hmxobj As Integer, _
                                                    ByRef pmxcd As MIXERCONTROLDETAILS, _
                                                    ByVal fdwDetails As Integer) As Integer
    End Function

    ''' <summary>
    ''' Speakers until SetControlMode("wave") is called.
    ''' </summary>
    Private Shared controlMode As Integer = MIXERLINE_COMPONENTTYPE_DST_SPEAKERS
End Class
