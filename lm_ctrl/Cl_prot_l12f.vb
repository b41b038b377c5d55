'*******************************************************************************
' Class implements Lightning Serial Communication protocol
'*******************************************************************************
Public Class Cl_prot_l12f
    Inherits cl_base_prot_lm

    ''' <summary>
    ''' Sets up the protocol object for one device, fills lm_data with model identity and option
    ''' flags, then queries the device at once, so the constructor does not return until
    ''' SendCommand_RetreiveAllData returns; its 1/0 result is discarded, so a failed query leaves
    ''' the values set here in lm_data.
    ''' </summary>
    Sub New(ByRef i_my_base As Cl_Lightning_Ctrl, _
            ByRef i_lm_data As cl_lm_data)
        ' VB requires this call as the constructor's first statement; lm_data and my_base, used
        ' below, are not declared in this class.
        MyBase.New(i_my_base, i_lm_data)

        lm_data.ini_device_code = "L12F"
        lm_data.ini_version = "1.0.0"
        lm_data.device_name = "Lightning 12F"
        lm_data.device_product_code = "104415_01"

        ' Placeholder firmware version; HandleMessage overwrites it when a line containing "ver= "
        ' arrives.
        lm_data.device_product_ver = "1.0.0"
        ' Stays 0 until a USE_POTMETER= reply is parsed.
        lm_data.use_pot = 0

        ' Initialize list of device options
        lm_data.options.has_potentiometer = False
        ' These two flags are True, and the PRINT query in SendCommand_RetreiveAllData registers
        ' the matching SHUTTER_MODE= and TRIG_FROM_CAM= replies.
        lm_data.options.has_shutter_mode = True
        lm_data.options.has_trigger_from_cam = True

        ' Retreive the internal settings and data
        SendCommand_RetreiveAllData(True)
    End Sub
    '===========================================================================
    ' Purpose: This routine parses incoming response messages from the device
    '===========================================================================
    Public Overrides Sub HandleMessage(ByVal i_msg As String)
        ' Reused first for the clamping-tag positions, then for the offset of "ver= ".
        Dim pos_of As Integer

        ' 081021 add time stamp to log file entry
        my_base.AddDiagText(Date.Now.Millisecond.ToString & ": recvd: " & i_msg & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.low)

        ' Strip off "(=min)" or "(=max)" info. This is an error given by the
        ' device when trying to set a variable to an illegal value. The device puts 
        ' the value in range, but then returns the actual used value by a '(=min)' 
        '  or '(=max)' tag. We just inform the user by putting a line in the log
        pos_of = i_msg.IndexOf("(=min)")
        ' Example: "PULSE_DELAY_US=0(=min)" has the tag at index 16, and removing its 6 characters
        ' leaves "PULSE_DELAY_US=0", so the clamped value is still parsed by the branches below.
        If pos_of >= 0 Then
            my_base.AddDiagText("Illegal value! minimum used instead" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
            i_msg = i_msg.Remove(pos_of, "(=min)".Length)
        End If

        ' Checked on the already stripped string; only the first occurrence of each tag is
        ' removed.
        pos_of = i_msg.IndexOf("(=max)")
        If pos_of >= 0 Then
            my_base.AddDiagText("Illegal value! maximum used instead" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
            i_msg = i_msg.Remove(pos_of, "(=max)".Length)
        End If

        ' Branches are tried in order and the first match wins; a line that held nothing but a tag
        ' is empty after stripping and also lands here.
        If (i_msg = "") Then
            ' Blank line, do nothing (the PRINT output uses this when it has printed
            ' all the required data)
        ElseIf (i_msg.IndexOf("ver= ") >= 0) Then
            ' Received the banner message containing the firmware version on boot-up
            pos_of = i_msg.IndexOf("ver= ")
            ' Matches "ver= " anywhere in the line, not only at the start, and is tested before
            ' every prefix branch, so any line containing it is taken as the banner; everything
            ' after the tag is stored, e.g. " Lightning 12F, ver= X" stores "X".
            lm_data.device_product_ver = i_msg.Substring(pos_of + "ver= ".Length)

        ElseIf (i_msg.IndexOf("SysStatus=") = 0) Then
            ' Kept as raw text; unlike the numeric keys it is not passed through Val.
            lm_data.device_status = i_msg.Substring("SysStatus=".Length)

        ElseIf (i_msg.IndexOf("IOUT_MAX_CONT_MA=") = 0) Then
            ' Each numeric branch needs its key at position 0 and converts the rest with Val,
            ' which reads leading digits and stops at the first character it cannot parse, so
            ' trailing text is ignored and text with no leading number gives 0.
            lm_data.max_cont_current_ma = Val(i_msg.Substring("IOUT_MAX_CONT_MA=".Length))

        ElseIf (i_msg.IndexOf("IOUT_MAX_PULSE_MA=") = 0) Then
            lm_data.max_pulse_current_ma = Val(i_msg.Substring("IOUT_MAX_PULSE_MA=".Length))

        ElseIf (i_msg.IndexOf("VOUT_MV=") = 0) Then
            lm_data.output_voltage_mv = Val(i_msg.Substring("VOUT_MV=".Length))

        ElseIf (i_msg.IndexOf("IOUT_CONT_PCT=") = 0) Then
            lm_data.cont_current_pct = Val(i_msg.Substring("IOUT_CONT_PCT=".Length))

        ElseIf (i_msg.IndexOf("IOUT_PULSE_PCT=") = 0) Then
            lm_data.pulse_current_pct = Val(i_msg.Substring("IOUT_PULSE_PCT=".Length))

        ElseIf (i_msg.IndexOf("PULSE_MODE_ON=") = 0) Then
            lm_data.pulse_mode_on = Val(i_msg.Substring("PULSE_MODE_ON=".Length))

        ElseIf (i_msg.IndexOf("PULSE_DURATION_US=") = 0) Then
            lm_data.pulse_duration_us = Val(i_msg.Substring("PULSE_DURATION_US=".Length))

        ElseIf (i_msg.IndexOf("COOLDOWN_TIME_US=") = 0) Then
            lm_data.cooldown_duration_us = Val(i_msg.Substring("COOLDOWN_TIME_US=".Length))

        ElseIf (i_msg.IndexOf("PULSE_DELAY_US=") = 0) Then
            lm_data.pre_pulse_delay_us = Val(i_msg.Substring("PULSE_DELAY_US=".Length))

        ElseIf (i_msg.IndexOf("USE_POTMETER=") = 0) Then
            lm_data.use_pot = Val(i_msg.Substring("USE_POTMETER=".Length))

        ElseIf (i_msg.IndexOf("TRIG_FROM_CAM=") = 0) Then
            lm_data.trigger_from_cam = Val(i_msg.Substring("TRIG_FROM_CAM=".Length))

        ElseIf (i_msg.IndexOf("SHUTTER_MODE=") = 0) Then
            lm_data.shutter_mode_on = Val(i_msg.Substring("SHUTTER_MODE=".Length))

        ElseIf (i_msg.IndexOf("min pulse voltage will be: ") = 0) Then
            ' The number is scaled by 1000 before it goes into this _mv field, e.g. "min pulse
            ' voltage will be: 12.5" stores 12500.
            lm_data.max_lamp_voltage_mv = Val(i_msg.Substring("min pulse voltage will be: ".Length)) * 1000
            ' In this handler only this branch and "defaults restored" raise the data-changed
            ' event; the other branches update lm_data without notifying.
            RaiseEventDataChanged()

        ElseIf (i_msg.IndexOf("defaults restored") = 0) Then
            ' Nothing to do, but notify client
            RaiseEventDataChanged()

        Else
            ' Unknown response message, send to log
            my_base.AddDiagText("unknown response: " & i_msg & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
        End If
    End Sub
    '===========================================================================
    Public Overrides Function SendCommand_RestoreFactorySettings() As Integer
        ' Returns 1 when WaitReply(wi) returns True for the "defaults restored" reply and 0
        ' otherwise; HandleMessage raises the data-changed event on that same reply.
        Dim retval As Integer
        ' Starts as Nothing and must be assigned by ClaimWaitHandle, because wi.Release() below is
        ' called on both outcomes.
        Dim wi As ClWaitItem = Nothing

        ' Every command method in this class follows the same order: claim the wait item, post the
        ' command, wait, release.
        ClaimWaitHandle(wi, "defaults restored")
        PostCommand("DEFAULTS")
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function
    '===========================================================================
    Public Overrides Function SendCommand_RetreiveAllData(ByVal i_also_settings As Boolean) As Integer
        ' Registers twelve expected reply texts, the banner plus eleven settings keys, sends a
        ' single PRINT, and returns 1 or 0 from WaitReply; the values themselves are stored by
        ' HandleMessage as each line is parsed.
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ' Claimed here without a reply text; the expected texts are added one by one below.
        ClaimWaitHandle(wi)
        ' Includes the model name, so it fits only this device's banner; Cl_prot_l20 registers "
        ' Lightning 20, ver= " instead.
        wi.AddReplyText(" Lightning 12F, ver= ")
        wi.AddReplyText("IOUT_MAX_CONT_MA=")
        wi.AddReplyText("IOUT_MAX_PULSE_MA=")
        wi.AddReplyText("VOUT_MV=")
        wi.AddReplyText("IOUT_CONT_PCT=")
        wi.AddReplyText("IOUT_PULSE_PCT=")
        wi.AddReplyText("PULSE_MODE_ON=")
        wi.AddReplyText("PULSE_DURATION_US=")
        wi.AddReplyText("COOLDOWN_TIME_US=")
        wi.AddReplyText("PULSE_DELAY_US=")
        wi.AddReplyText("SHUTTER_MODE=")
        wi.AddReplyText("TRIG_FROM_CAM=")
        ' PRINT is the only command in this class posted with a carriage return appended.
        PostCommand("PRINT" & vbCr)

        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval

    End Function

    ''' <summary>
    ''' Example: 1500 posts "SETVAR IOUT_MAX_CONT_MA 1500" and waits on the IOUT_MAX_CONT_MA= reply,
    ''' the same key HandleMessage stores into max_cont_current_ma.
    ''' </summary>
    Public Overrides Function SendCommand_SetContinuousCurrentLimitMa(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "IOUT_MAX_CONT_MA=")
        PostCommand("SETVAR IOUT_MAX_CONT_MA " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function


    ''' <summary>
    ''' lm_data receives the value echoed by the device, not i_set_value, so a clamped echo stores
    ''' the clamped number.
    ''' </summary>
    Public Overrides Function SendCommand_SetPulseCurrentLimitMa(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "IOUT_MAX_PULSE_MA=")
        PostCommand("SETVAR IOUT_MAX_PULSE_MA " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function


    ''' <summary>
    ''' Example: 12000 posts "SETVAR VOUT_MV 12000"; the VOUT_MV= echo is stored in
    ''' output_voltage_mv.
    ''' </summary>
    Public Overrides Function SendCommand_SetVBufferMv(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "VOUT_MV=")
        PostCommand("SETVAR VOUT_MV " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function


    ''' <summary>
    ''' The IOUT_CONT_PCT= echo is stored in cont_current_pct.
    ''' </summary>
    Public Overrides Function SendCommand_SetIoutContPct(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "IOUT_CONT_PCT=")
        PostCommand("SETVAR IOUT_CONT_PCT " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function


    ''' <summary>
    ''' The IOUT_PULSE_PCT= echo is stored in pulse_current_pct.
    ''' </summary>
    Public Overrides Function SendCommand_SetIoutPulsePct(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "IOUT_PULSE_PCT=")
        PostCommand("SETVAR IOUT_PULSE_PCT " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function


    ''' <summary>
    ''' The value is sent as an integer; the PULSE_MODE_ON= echo goes to pulse_mode_on.
    ''' </summary>
    Public Overrides Function SendCommand_SetPulsemode(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "PULSE_MODE_ON=")
        PostCommand("SETVAR PULSE_MODE_ON " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function

    ''' <summary>
    ''' The device key is TRIG_FROM_CAM, and its echo is stored in trigger_from_cam.
    ''' </summary>
    Public Overrides Function SendCommand_SetTriggerMode(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "TRIG_FROM_CAM=")
        PostCommand("SETVAR TRIG_FROM_CAM " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function
    ''' <summary>
    ''' The PULSE_DURATION_US= echo is stored in pulse_duration_us.
    ''' </summary>
    Public Overrides Function SendCommand_SetPulseDurationUs(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "PULSE_DURATION_US=")
        PostCommand("SETVAR PULSE_DURATION_US " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function
    ''' <summary>
    ''' The device key is PULSE_DELAY_US, while the lm_data field it fills is pre_pulse_delay_us.
    ''' </summary>
    Public Overrides Function SendCommand_SetPrePulseDelayUs(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "PULSE_DELAY_US=")
        PostCommand("SETVAR PULSE_DELAY_US " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function
    ''' <summary>
    ''' The device key is COOLDOWN_TIME_US, while the field it fills is cooldown_duration_us.
    ''' </summary>
    Public Overrides Function SendCommand_SetCooldownDurationUs(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "COOLDOWN_TIME_US=")
        PostCommand("SETVAR COOLDOWN_TIME_US " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function
    ''' <summary>
    ''' The SHUTTER_MODE= echo is stored in shutter_mode_on.
    ''' </summary>
    Public Overrides Function SendCommand_SetShutterMode(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "SHUTTER_MODE=")
        PostCommand("SETVAR SHUTTER_MODE " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function

    ''' <summary>
    ''' The USE_POTMETER= echo is stored in use_pot, which the constructor started at 0.
    ''' </summary>
    Public Overrides Function SendCommand_SetUsePotentiometer(ByVal i_set_value As Integer) As Integer
        Dim retval As Integer
        Dim wi As ClWaitItem = Nothing

        ClaimWaitHandle(wi, "USE_POTMETER=")
        PostCommand("SETVAR USE_POTMETER " & i_set_value.ToString)
        If WaitReply(wi) Then
            retval = 1
        Else
            retval = 0
        End If
        wi.Release()

        Return retval
    End Function

End Class
