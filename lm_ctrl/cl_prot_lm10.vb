' Drives an LM10 light controller over a line-based text protocol. Each received line goes through
' HandleMessage, which strips clamp markers, logs the line and copies each recognised KEY=value
' into the shared lm_data. Each SendCommand method claims a wait item naming the reply it expects,
' posts a command, blocks in WaitReply, then releases the item. The constructor fills lm_data's
' identity and option flags, then reads back every variable with PRINT.
Imports Microsoft.VisualBasic.ControlChars

''' <summary>
''' Driver for the LM10 text protocol. Setters return -1 if the command could not be posted, 1 if
''' the expected reply arrived and 0 if it did not. The wait slot is released in every case.
''' </summary>
Public Class Cl_prot_lm10
    Inherits cl_base_prot_lm

    ''' <summary>
    ''' Sets lm_data's fixed identity fields before any traffic and picks option flags from whether
    ''' a device name was already set. It ends with a blocking PRINT readback whose -1/0/1 result is
    ''' discarded.
    ''' </summary>
    Sub New(ByRef i_my_base As Cl_Lightning_Ctrl, ByRef i_lm_data As cl_lm_data)
        MyBase.New(i_my_base, i_lm_data)

        lm_data.ini_device_code = "LM10"
        lm_data.ini_version = "1.0.0"
        lm_data.device_product_code = "1044_04"
        lm_data.device_product_ver = "1.0.0"
        ' An empty device_name gets the plain mini 10 defaults: potentiometer and shutter mode,
        ' but no camera trigger. Any preset name instead gets shutter mode and camera trigger
        ' without a potentiometer.
        If lm_data.device_name = "" Then
            lm_data.device_name = "Lightning Mini 10"
            lm_data.options.has_potentiometer = True
            lm_data.options.has_shutter_mode = True
            lm_data.options.has_trigger_from_cam = False
        Else
            lm_data.options.has_potentiometer = False
            lm_data.options.has_shutter_mode = True
            lm_data.options.has_trigger_from_cam = True

        End If

        ' Runs synchronously, so construction returns only after WaitReply has either seen the
        ' replies or given up.
        SendCommand_RetreiveAllData(True)
    End Sub

    ''' <summary>
    ''' Parses one received line. Clamp markers are cut out first, then the line is dispatched by
    ''' the key it starts with. Val reads the leading number and ignores trailing text, so
    ''' "VOUT_MV=24000" stores 24000.
    ''' </summary>
    Public Overrides Sub HandleMessage(ByVal i_msg As String)
        Dim pos As Integer
        Dim pot_val As String

        ' Only the millisecond part of the clock (0 to 999) is logged, so it orders lines within
        ' one second but not across seconds.
        my_base.AddDiagText(DateTime.Now.Millisecond & ": recvd: " & i_msg & CRLF, Cl_Lightning_Ctrl.enum_diags_level.low)

        ' A line carrying "(=min)" is logged as clamped and the marker is cut out, so that
        ' "IOUT_CONT_PCT=0(=min)" still reaches its branch as "IOUT_CONT_PCT=0".
        pos = i_msg.IndexOf("(=min)")
        If pos >= 0 Then
            my_base.AddDiagText("Illegal value! minimum used instead" & CRLF, Cl_Lightning_Ctrl.enum_diags_level.standard)
            i_msg = i_msg.Remove(pos, "(=min)".Length)
        End If

        pos = i_msg.IndexOf("(=max)")
        If pos >= 0 Then
            my_base.AddDiagText("Illegal value! maximum used instead" & CRLF, Cl_Lightning_Ctrl.enum_diags_level.standard)
            i_msg = i_msg.Remove(pos, "(=max)".Length)
        End If

        ' A line that held only a marker is now empty and is dropped without the unknown-response
        ' log.
        If i_msg = "" Then Exit Sub

        ' Unlike every other key, "ver= " may sit anywhere in the line. Everything after it, to
        ' the end of the line, becomes device_product_ver.
        If i_msg.IndexOf("ver= ") >= 0 Then
            pos = i_msg.IndexOf("ver= ")
            lm_data.device_product_ver = i_msg.Substring(pos + "ver= ".Length)

        ElseIf i_msg.IndexOf("SysStatus=") = 0 Then
            lm_data.device_status = i_msg.Substring("SysStatus=".Length)

        ElseIf i_msg.IndexOf("IOUT_MAX_CONT_MA=") = 0 Then
            ' Val returns 0 for a non-numeric value, so a malformed value stores 0 rather than
            ' raising an error.
            lm_data.max_cont_current_ma = Val(i_msg.Substring("IOUT_MAX_CONT_MA=".Length))

        ElseIf i_msg.IndexOf("IOUT_MAX_PULSE_MA=") = 0 Then
            lm_data.max_pulse_current_ma = Val(i_msg.Substring("IOUT_MAX_PULSE_MA=".Length))

        ElseIf i_msg.IndexOf("VOUT_MV=") = 0 Then
            lm_data.output_voltage_mv = Val(i_msg.Substring("VOUT_MV=".Length))

        ElseIf i_msg.IndexOf("IOUT_CONT_PCT=") = 0 Then
            lm_data.cont_current_pct = Val(i_msg.Substring("IOUT_CONT_PCT=".Length))

        ElseIf i_msg.IndexOf("IOUT_PULSE_PCT=") = 0 Then
            lm_data.pulse_current_pct = Val(i_msg.Substring("IOUT_PULSE_PCT=".Length))

        ElseIf i_msg.IndexOf("PULSE_MODE_ON=") = 0 Then
            lm_data.pulse_mode_on = Val(i_msg.Substring("PULSE_MODE_ON=".Length))

        ElseIf i_msg.IndexOf("PULSE_DURATION_US=") = 0 Then
            lm_data.pulse_duration_us = Val(i_msg.Substring("PULSE_DURATION_US=".Length))

        ElseIf i_msg.IndexOf("COOLDOWN_TIME_US=") = 0 Then
            lm_data.cooldown_duration_us = Val(i_msg.Substring("COOLDOWN_TIME_US=".Length))

        ElseIf i_msg.IndexOf("PULSE_DELAY_US=") = 0 Then
            lm_data.pre_pulse_delay_us = Val(i_msg.Substring("PULSE_DELAY_US=".Length))

        ElseIf i_msg.IndexOf("USE_POTMETER=") = 0 Then
            lm_data.use_pot = Val(i_msg.Substring("USE_POTMETER=".Length))

        ElseIf i_msg.IndexOf("SHUTTER_MODE=") = 0 Then
            lm_data.shutter_mode_on = Val(i_msg.Substring("SHUTTER_MODE=".Length))

        ElseIf i_msg.IndexOf("TRIG_FROM_CAM=") = 0 Then
            lm_data.trigger_from_cam = Val(i_msg.Substring("TRIG_FROM_CAM=".Length))

        ElseIf i_msg.IndexOf("potmeter: ") = 0 Then
            ' Expects a line such as "potmeter: 45%". The text before the percent sign, "45", goes
            ' to the continuous percentage when pulse_mode_on is 0 and to the pulse percentage
            ' otherwise. Without a percent sign, IndexOf gives -1 and Substring throws.
            pot_val = i_msg.Substring("potmeter: ".Length)
            pot_val = pot_val.Substring(0, pot_val.IndexOf("%"))

            If lm_data.pulse_mode_on = 0 Then
                lm_data.cont_current_pct = Val(pot_val)
            Else
                lm_data.pulse_current_pct = Val(pot_val)
            End If

            ' Only this branch and the two below raise DataChanged; the KEY=value branches update
            ' lm_data without an event.
            RaiseEventDataChanged()

        ElseIf i_msg.IndexOf("min pulse voltage will be: ") = 0 Then
            ' The value is scaled by 1000 into the millivolt field, so "12.5" becomes 12500.
            lm_data.max_lamp_voltage_mv = Val(i_msg.Substring("min pulse voltage will be: ".Length)) * 1000
            RaiseEventDataChanged()

        ElseIf i_msg.IndexOf("defaults restored") = 0 Then
            ' Nothing is stored for this line, so lm_data keeps its earlier values until a later
            ' PRINT readback.
            RaiseEventDataChanged()

        Else
            my_base.AddDiagText("unknown response: " & i_msg & CRLF, Cl_Lightning_Ctrl.enum_diags_level.standard)

        End If
    End Sub

    Public Overrides Function SendCommand_RestoreFactorySettings() As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        Call ClaimWaitHandle(myWaitItem, "defaults restored")

        ' In a single-line If, the statements after the colon belong to the Then part. The item is
        ' therefore released and -1 returned only when posting failed; otherwise control falls
        ' through to the wait.
        If Not PostCommand("DEFAULTS") Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            ' Assigning to the function name sets the result without leaving the function, so the
            ' Release below runs on both the 1 and the 0 path.
            SendCommand_RestoreFactorySettings = 1
        Else
            SendCommand_RestoreFactorySettings = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_RetreiveAllData(ByVal i_also_settings As Boolean) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' Claimed without a reply text. Every key added below goes onto this one item, one for
        ' each line the PRINT dump is expected to produce.
        Call ClaimWaitHandle(myWaitItem)

        ' Matched by the "ver= " branch in HandleMessage, which finds the key anywhere in the
        ' line. The pattern is the start that the mini 10 and the mini 10-2 banner share.
        myWaitItem.AddReplyText(" Lightning mini 10")
        myWaitItem.AddReplyText("IOUT_MAX_CONT_MA=")
        myWaitItem.AddReplyText("IOUT_MAX_PULSE_MA=")
        myWaitItem.AddReplyText("VOUT_MV=")
        myWaitItem.AddReplyText("IOUT_CONT_PCT=")
        myWaitItem.AddReplyText("IOUT_PULSE_PCT=")
        myWaitItem.AddReplyText("PULSE_MODE_ON=")
        myWaitItem.AddReplyText("PULSE_DURATION_US=")
        myWaitItem.AddReplyText("COOLDOWN_TIME_US=")
        myWaitItem.AddReplyText("PULSE_DELAY_US=")
        myWaitItem.AddReplyText("USE_POTMETER=")
        myWaitItem.AddReplyText("SHUTTER_MODE=")
        ' This is an exact, case-sensitive match, so TRIG_FROM_CAM is awaited only for that name.
        ' The constructor's default "Lightning Mini 10" never adds it.
        If lm_data.device_name = "Lightning Mini 10-2" Then
            myWaitItem.AddReplyText("TRIG_FROM_CAM=")
        End If

        ' Only this command is posted with a trailing CR; the SETVAR and DEFAULTS strings go to
        ' PostCommand as they are.
        If Not PostCommand("PRINT" & CR) Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_RetreiveAllData = 1
        Else
            SendCommand_RetreiveAllData = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetContinuousCurrentLimitMa(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' The awaited text is the key the answering line starts with, and the same key's branch in
        ' HandleMessage parses that line into max_cont_current_ma.
        Call ClaimWaitHandle(myWaitItem, "IOUT_MAX_CONT_MA=")
        ' Builds "SETVAR KEY value" from the integer, so 350 gives "SETVAR IOUT_MAX_CONT_MA 350".
        ' No range check is done here; an out-of-range value comes back marked "(=min)" or
        ' "(=max)" if the device clamps it.
        If PostCommand("SETVAR IOUT_MAX_CONT_MA " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetContinuousCurrentLimitMa = 1
        Else
            SendCommand_SetContinuousCurrentLimitMa = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetPulseCurrentLimitMa(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        Call ClaimWaitHandle(myWaitItem, "IOUT_MAX_PULSE_MA=")
        If PostCommand("SETVAR IOUT_MAX_PULSE_MA " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetPulseCurrentLimitMa = 1
        Else
            SendCommand_SetPulseCurrentLimitMa = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetVBufferMv(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' The echoed VOUT_MV line is stored by HandleMessage in output_voltage_mv.
        Call ClaimWaitHandle(myWaitItem, "VOUT_MV=")
        If PostCommand("SETVAR VOUT_MV " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetVBufferMv = 1
        Else
            SendCommand_SetVBufferMv = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetIoutContPct(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        Call ClaimWaitHandle(myWaitItem, "IOUT_CONT_PCT=")
        If PostCommand("SETVAR IOUT_CONT_PCT " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetIoutContPct = 1
        Else
            SendCommand_SetIoutContPct = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetIoutPulsePct(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        Call ClaimWaitHandle(myWaitItem, "IOUT_PULSE_PCT=")
        If PostCommand("SETVAR IOUT_PULSE_PCT " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetIoutPulsePct = 1
        Else
            SendCommand_SetIoutPulsePct = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetPulsemode(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' HandleMessage treats a stored pulse_mode_on of 0 as continuous mode when it routes
        ' potentiometer readings, so this value also decides where later "potmeter:" lines land.
        Call ClaimWaitHandle(myWaitItem, "PULSE_MODE_ON=")
        If PostCommand("SETVAR PULSE_MODE_ON " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetPulsemode = 1
        Else
            SendCommand_SetPulsemode = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetTriggerMode(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' Posted whatever options.has_trigger_from_cam says; that flag is only consulted by
        ' callers.
        Call ClaimWaitHandle(myWaitItem, "TRIG_FROM_CAM=")
        If PostCommand("SETVAR TRIG_FROM_CAM " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetTriggerMode = 1
        Else
            SendCommand_SetTriggerMode = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetPulseDurationUs(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' The duration is sent in microseconds as given.
        Call ClaimWaitHandle(myWaitItem, "PULSE_DURATION_US=")
        If PostCommand("SETVAR PULSE_DURATION_US " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetPulseDurationUs = 1
        Else
            SendCommand_SetPulseDurationUs = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetPrePulseDelayUs(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        Call ClaimWaitHandle(myWaitItem, "PULSE_DELAY_US=")
        If PostCommand("SETVAR PULSE_DELAY_US " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetPrePulseDelayUs = 1
        Else
            SendCommand_SetPrePulseDelayUs = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetCooldownDurationUs(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        Call ClaimWaitHandle(myWaitItem, "COOLDOWN_TIME_US=")
        If PostCommand("SETVAR COOLDOWN_TIME_US " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetCooldownDurationUs = 1
        Else
            SendCommand_SetCooldownDurationUs = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetShutterMode(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' Posted whatever options.has_shutter_mode says.
        Call ClaimWaitHandle(myWaitItem, "SHUTTER_MODE=")
        If PostCommand("SETVAR SHUTTER_MODE " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetShutterMode = 1
        Else
            SendCommand_SetShutterMode = 0
        End If
        myWaitItem.Release()
    End Function

    Public Overrides Function SendCommand_SetUsePotentiometer(ByVal i_set_value As Integer) As Integer
        Dim myWaitItem As cl_base_prot_lm.ClWaitItem = Nothing
        ' Posted even when options.has_potentiometer is False; the echoed value goes to use_pot.
        Call ClaimWaitHandle(myWaitItem, "USE_POTMETER=")
        If PostCommand("SETVAR USE_POTMETER " & i_set_value.ToString()) = False Then myWaitItem.Release() : Return -1

        If WaitReply(myWaitItem) Then
            SendCommand_SetUsePotentiometer = 1
        Else
            SendCommand_SetUsePotentiometer = 0
        End If
        myWaitItem.Release()
    End Function
End Class
