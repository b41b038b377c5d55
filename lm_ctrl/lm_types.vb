''' <summary>
''' Called by the diagnostics thread with the buffered text for the gui.
''' </summary>
Public Delegate Sub DlHandleAddDiagsText(ByRef i_text As String)

''' <summary>
''' Called when the gui is to clear its diagnostics text.
''' </summary>
Public Delegate Sub DlHandleClearDiagsText()

''' <summary>
''' Port and identity of one device found by DetectValidDevices.
''' </summary>
Public Structure strDeviceProps
    Public ComName As String
    Public DeviceDesc As String
    Public DeviceVersion As String
End Structure

''' <summary>
''' Each mode has a library name and a gui name with the same value.
''' </summary>
Public Enum eWorkingMode
    cont
    pulse
    e_WorkingMode_Continuous = cont
    e_WorkingMode_PulseMode = pulse
End Enum

Public Enum eTriggerMode
    FromEnable
    FromCamExposure
    e_TriggerMode_enable_input = FromEnable
    e_TriggerMode_cam_trigger = FromCamExposure
End Enum
