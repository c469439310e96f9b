' Declares the contract for a recorder that starts and stops a cls_record, reports whether it is
' recording and signals state changes, plus enums for a record's type and state.
Namespace MimeLor
''' <summary>
''' Recorder Interface
''' </summary>
''' <remarks></remarks>
Public Interface i_recorder
    '' Record manager
    Function start_record(ByVal e_record As cls_record) As Boolean
    Function stop_record(ByVal e_record As cls_record) As Boolean
    Function is_recording() As Boolean
    Event evt_recording_state_change(ByVal e_is_recording As Boolean)
End Interface

Public Enum enum_record_type
    scheduled
    manual
End Enum
Public Enum enum_record_state
    scheduled
    started
    recorded
End Enum

End Namespace
