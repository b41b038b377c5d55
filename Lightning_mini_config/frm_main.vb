Option Explicit On 

Imports lm_ctrl
Imports System.ComponentModel

Public Class frm_main

#Region "Windows Generated Code"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Form height minus client height, measured at load. UpdateGui adds it to a control's Y so the
    ''' client area ends at that control. Example: with a 34 px border, expert mode off gives 347 +
    ''' 34 = 381.
    ''' </summary>
    Private my_border_height As Integer
    Private lbl_lamp_on_default_width As Integer
    ''' <summary>
    ''' Last nonzero pre-pulse delay, restored when "use pulse delay" is checked again. UpdateGui
    ''' updates it only while the device delay is nonzero and shutter mode is off, so unchecking
    ''' (which writes 0) keeps the old value.
    ''' </summary>
    Private m_pulse_delay_us_retain As Integer = 10
    'variables to let the gui and functions synx
    Private mAutoSync As Boolean = True
    ''' <summary>
    ''' Its Set calls take mAutoSync as the second argument. Dispose calls ShutDown on it.
    ''' </summary>
    Private WithEvents lm As New lm_ctrl.Cl_Lightning_Ctrl
    'variables to handle the file read/save handling
    Friend WithEvents dlg_set_read_file As New OpenFileDialog
    Friend WithEvents Dlg_set_save_file As New SaveFileDialog
    Private m_load_file_path As String
    Private m_save_file_path As String

#End Region

    'handle the com port (get information about possible connected devices and store them in the listbox control
    'contains the information of all available devices
    Private ListOfdevices() As lm_ctrl.strDeviceProps

    'memory about the connected device. If -1 no device is connected
    Private ConnectedDevice As Integer = -1

    'update the dialog with all the new values of the parameters
    Public Sub UpdateGui()
        ' Batches the many size and position changes below into one layout pass, ended by
        ' ResumeLayout at the end.
        Me.SuspendLayout()
        If lm.connected Then
            'enable gui
            gb_pulse_timing.Enabled = True
            gb_setting_profile.Enabled = True
            gbx_limit_settings.Enabled = True
            gbx_pulse_mode_type.Enabled = lm.options.has_shutter_mode
            gbx_set_current_pct.Enabled = True
            gbx_working_mode.Enabled = True
            cb_use_pot.Enabled = lm.options.has_potentiometer

            btn_connect_disconnect.Text = "disconnect"
            TB_device_Status.Text = "Connected; " & lm.GetDeviceStatus()

            'working mode and trigger source
            If lm.GetWorkingMode(False) = lm_ctrl.eWorkingMode.e_WorkingMode_Continuous Then
                rb_wm_continous.Checked = True
                rb_wm_pulse_mode.Checked = False
                RB_trigger_from_enable.Checked = True
                rb_trigger_from_cam.Checked = False
                gb_trig_source.Enabled = False

                If lm.GetUsePotentiometer(False) Then
                    ' The TrackBar throws if Value is outside Minimum..Maximum, here 0..100. The
                    ' percentage from the device must stay in that range. Only with the
                    ' potentiometer in use is the getter called with True.
                    sld_current_pct.Value = lm.GetIoutContPct(True)
                Else
                    sld_current_pct.Value = lm.GetIoutContPct(False)
                End If
                smartlbl_current_pct.Value = sld_current_pct.Value

                gbx_limitations.Visible = False
            Else
                rb_wm_continous.Checked = False
                rb_wm_pulse_mode.Checked = True

                If lm.GetTriggerMode(False) = lm_ctrl.eTriggerMode.e_TriggerMode_cam_trigger Then
                    RB_trigger_from_enable.Checked = False
                    rb_trigger_from_cam.Checked = True
                Else
                    RB_trigger_from_enable.Checked = True
                    rb_trigger_from_cam.Checked = False
                End If
                gb_trig_source.Enabled = lm.options.has_trigger_from_cam

                If lm.GetUsePotentiometer(False) Then
                    sld_current_pct.Value = lm.GetIoutPulsePct(True)
                Else
                    sld_current_pct.Value = lm.GetIoutPulsePct(False)
                End If
                smartlbl_current_pct.Value = sld_current_pct.Value

                gbx_limitations.Visible = True
            End If

            'limit settings
            smartlbl_max_cont_current.Value = lm.GetContinuousCurrentLimitMa(False)
            smartlbl_max_pulse_current.Value = lm.GetPulseCurrentLimitMa(False)
            smartlbl_max_voltage.Value = lm.GetVBufferMv(False)

            'shutter mode
            If lm.GetShutterMode(False) Then
                rb_shutter_mode_on.Checked = True
                rb_shutter_mode_off.Checked = False
                lbl_end_trig.Visible = True
                ' In shutter mode the "on" bar spans the trigger high time, from rise edge to fall
                ' edge. With the designer positions that is 200 - 136 = 64 px.
                lbl_lamp_on.Width = lbl_trig_edge_fall.Left - lbl_trig_edge_rise.Left
                lbl_ton_is_max.Visible = True
                cb_use_pulse_delay.Enabled = False
                cb_use_pulse_delay.Checked = False
            Else
                rb_shutter_mode_on.Checked = False
                rb_shutter_mode_off.Checked = True
                lbl_end_trig.Visible = False
                lbl_lamp_on.Width = lbl_lamp_on_default_width
                lbl_ton_is_max.Visible = False
                cb_use_pulse_delay.Enabled = True
            End If

            'potentiometer
            If lm.GetUsePotentiometer(False) Then
                sld_current_pct.Enabled = False
                cb_use_pot.Checked = True
                smartlbl_current_pct.Enabled = False
            Else
                sld_current_pct.Enabled = True
                cb_use_pot.Checked = False
                smartlbl_current_pct.Enabled = True
            End If

            'pulse delay
            Dim i_pulse_delay_us As Integer = lm.GetPrePulseDelayUs(False)
            ' Or evaluates both sides. A zero delay or shutter mode both leave the box unchecked
            ' and keep the remembered delay.
            If i_pulse_delay_us = 0 Or lm.GetShutterMode(False) Then
                cb_use_pulse_delay.Checked = False
            Else
                cb_use_pulse_delay.Checked = True
                m_pulse_delay_us_retain = i_pulse_delay_us
            End If

            'arrange the timing diagram
            If lm.GetShutterMode(False) Or Not cb_use_pulse_delay.Checked Then
                lbl_lamp_delay.Visible = False
                smartlbl_t_delay.Visible = False
                lbl_lamp_on.Left = lbl_trig_edge_rise.Left
            Else
                lbl_lamp_delay.Visible = True
                smartlbl_t_delay.Visible = True
                lbl_lamp_on.Left = lbl_lamp_delay.Left + lbl_lamp_delay.Width
            End If

            lbl_lamp_cooldown.Left = lbl_lamp_on.Left + lbl_lamp_on.Width
            lbl_post_off.Left = lbl_lamp_cooldown.Left + lbl_lamp_cooldown.Width
            lbl_post_off.Width = gb_pulse_timing.Width - lbl_post_off.Left
            lbl_ignore_trigger.Width = lbl_post_off.Left - lbl_ignore_trigger.Left

            smartlbl_t_delay.Value = lm.GetPrePulseDelayUs(False)
            smartlbl_t_on.Value = lm.GetPulseDurationUs(False)
            smartlbl_t_cooldown.Value = lm.GetCooldownDurationUs(False)

            ' Each value box sits 4 px inside the bar it labels, so it follows the bar when the
            ' bar moves.
            smartlbl_t_delay.Left = lbl_lamp_delay.Left + 4
            smartlbl_t_on.Left = lbl_lamp_on.Left + 4
            smartlbl_t_cooldown.Left = lbl_lamp_cooldown.Left + 4

            'resulting limitations
            smartlbl_max_lamp_volt.Value = lm.GetMaxLampVoltageMv(False)
        Else
            btn_connect_disconnect.Text = "connect"
            TB_device_Status.Text = "No connection"
            'disable gui
            gb_pulse_timing.Enabled = False
            gb_setting_profile.Enabled = False
            gb_trig_source.Enabled = False
            gbx_limit_settings.Enabled = False
            gbx_pulse_mode_type.Enabled = False
            gbx_set_current_pct.Enabled = False
            gbx_working_mode.Enabled = False

            rb_wm_continous.Checked = False
            rb_wm_pulse_mode.Checked = False


            ' The slider range starts at 0, so 0 is always a valid reset value.
            sld_current_pct.Value = 0
            smartlbl_current_pct.Value = sld_current_pct.Value

            rb_shutter_mode_on.Checked = False
            rb_shutter_mode_off.Checked = False

            cb_use_pot.Checked = False
            smartlbl_max_cont_current.Value = 0
            smartlbl_max_pulse_current.Value = 0
            smartlbl_max_voltage.Value = 0
            smartlbl_t_delay.Value = 0
            smartlbl_t_on.Value = 0
            smartlbl_t_cooldown.Value = 0

        End If

        'enable or lock expert mode
        If cb_enable_expert_mode.Checked = True Then
            'resize dialog box
            Me.Height = lbl_bottom_line.Location.Y + my_border_height

        Else

            'resize dialog box
            Me.Height = lbl_start_expert_area.Location.Y + my_border_height
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub frm_main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'register the handler to add diagnostic data
        lm.RegisterHandlerAddDiagsText(AddressOf Me.HandleAddDiagText)

        'save the border height
        my_border_height = Me.Height - ClientSize.Height

        ' Must be read before the first UpdateGui call, which may change this width in shutter
        ' mode.
        lbl_lamp_on_default_width = lbl_lamp_on.Width


        'start with scanning for devices and update the gui
        ScanForDevices()

        'start the updating of the gui
        tmr_UpdateGui.Interval = 50
        ' Ticks every 50 ms on the UI thread. Each tick pushes the slider value and redraws only
        ' when lm reports data_changed.
        tmr_UpdateGui.Enabled = True
        tmr_UpdateGui.Start()

        Dim sCommands() As String = System.Environment.GetCommandLineArgs

        'check for parameters
        For Each sCmd As String In sCommands
            ' Substring match, case-sensitive, on every argument. The first element of
            ' GetCommandLineArgs is the program path, so a path that contains the text also
            ' enables expert mode.
            If sCmd.IndexOf("doexpert") >= 0 Then
                cb_enable_expert_mode.Checked = True
            End If
        Next

        'redraw the gui
        UpdateGui()


        'connect to a device if this helps
        ConnectToSelectedDevice()

    End Sub

    ''' <summary>
    ''' The handler is registered in Load, and this check covers a call made before the text box
    ''' exists.
    ''' </summary>
    Public Sub HandleAddDiagText(ByRef i_text As String)
        If Not tb_diags Is Nothing Then

            tb_diags.AppendText(i_text)
        Else
            'not initialised yet
        End If

    End Sub

    ''' <summary>
    ''' Handles Click, not CheckedChanged, so only user clicks write to the device. The Checked
    ''' assignments made in UpdateGui do not fire it. Checked already holds the new state when Click
    ''' runs. The other radio and checkbox handlers below work the same way.
    ''' </summary>
    Private Sub cb_enable_expert_mode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_enable_expert_mode.Click
        'redraw gui
        UpdateGui()
    End Sub

    Private Sub rb_wm_pulse_mode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_wm_continous.Click, rb_wm_pulse_mode.Click
        'update the lightning driver or pulse generator
        If sender Is rb_wm_continous Then
            lm.SetWorkingMode(lm_ctrl.eWorkingMode.e_WorkingMode_Continuous, mAutoSync)
        Else
            lm.SetWorkingMode(lm_ctrl.eWorkingMode.e_WorkingMode_PulseMode, mAutoSync)
        End If

        'redraw the gui
        UpdateGui()
    End Sub

    Private Sub rb_wm_Trigger_mode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_trigger_from_enable.Click, rb_trigger_from_cam.Click
        'update the lightning driver or pulse generator
        If sender Is RB_trigger_from_enable Then
            lm.SetTriggerMode(lm_ctrl.eTriggerMode.e_TriggerMode_enable_input, mAutoSync)
        Else
            lm.SetTriggerMode(lm_ctrl.eTriggerMode.e_TriggerMode_cam_trigger, mAutoSync)
        End If
        'redraw the gui
        UpdateGui()
    End Sub


    Private Sub rb_shutter_mode_off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_shutter_mode_off.Click, rb_shutter_mode_on.Click
        'update the lightning driver or pulse generator

        'update the settings
        If rb_shutter_mode_on.Checked = True Then
            'shutter mode enabled
            lm.SetShutterMode(True, mAutoSync)

            'we cannot use the pulse delay in this mode
            cb_use_pulse_delay.Checked = False
            cb_use_pulse_delay.Enabled = False
        Else
            'disable shutter mode
            lm.SetShutterMode(False, mAutoSync)
            'enable the possibilty to use the pulse delay in lamp mode
            cb_use_pulse_delay.Enabled = True

        End If
        'redraw the gui
        UpdateGui()
    End Sub

    ''' <summary>
    ''' Only mirrors the slider into the label. The timer tick sends the slider value to the device
    ''' when it differs from the stored value.
    ''' </summary>
    Private Sub sld_current_pct_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sld_current_pct.Scroll
        'assign the new value to the label for forther handling
        smartlbl_current_pct.Value = sld_current_pct.Value
    End Sub


    'this tmr handler should handle all automatic updates
    Private Sub tmr_update_gui_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_UpdateGui.Tick

        'only do this if a device is connected
        If lm.connected = False Then Exit Sub

        'update the current setting if the cursor value has changed
        If lm.GetWorkingMode(False) = lm_ctrl.eWorkingMode.e_WorkingMode_PulseMode Then
            'pulsed mode with or without shutter
            If lm.GetIoutPulsePct(False) <> sld_current_pct.Value Then lm.SetIoutPulsePct(sld_current_pct.Value, mAutoSync)
        Else
            'continuous mode
            If lm.GetIoutContPct(False) <> sld_current_pct.Value Then lm.SetIoutContPct(sld_current_pct.Value, mAutoSync)
        End If

        'register each setting change on the device, so the dialog should be more robust agains multiple devices
        'connected
        If lm.data_changed = True Then UpdateGui()

    End Sub

    Private Sub cb_use_pulse_delay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_use_pulse_delay.Click

        'this box is unchecked, so the value must be set to 0
        If cb_use_pulse_delay.Checked = False Then
            lm.SetPrePulseDelayUs(0, mAutoSync)
        Else
            'set the pulse delay
            lm.SetPrePulseDelayUs(m_pulse_delay_us_retain, mAutoSync)
        End If

        'redraw the gui
        UpdateGui()
    End Sub

    Private Sub cb_use_pot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_use_pot.Click
        If cb_use_pot.Checked = True Then
            'tell the driver, that we want to change the pot setting
            lm.SetUsePotentiometer(True, mAutoSync)

        Else
            'disable use of potentiometer
            lm.SetUsePotentiometer(False, mAutoSync)

        End If

        'redraw the gui
        UpdateGui()
    End Sub

    ''' <summary>
    ''' Runs for any of these fields and writes every value that differs from the device, not only
    ''' the sender. CInt rounds to nearest with ties to even, so a stored 99.99999999999999 µs
    ''' becomes 100.
    ''' </summary>
    Private Sub value_entered(ByVal sender As Object) Handles _
        smartlbl_max_voltage.ValueChanged, smartlbl_max_pulse_current.ValueChanged, smartlbl_t_on.ValueChanged, smartlbl_t_delay.ValueChanged, smartlbl_t_cooldown.ValueChanged, smartlbl_max_cont_current.ValueChanged

        'handle the values, that the new value is different from the one stored in the device
        If lm.GetContinuousCurrentLimitMa(False) <> CInt(smartlbl_max_cont_current.Value) Then
            lm.SetContinuousCurrentLimitMa(CInt(smartlbl_max_cont_current.Value), mAutoSync)
        End If

        If lm.GetPulseCurrentLimitMa(False) <> CInt(smartlbl_max_pulse_current.Value) Then
            lm.SetPulseCurrentLimitMa(CInt(smartlbl_max_pulse_current.Value), mAutoSync)
        End If

        If lm.GetVBufferMv(False) <> CInt(smartlbl_max_voltage.Value) Then
            lm.SetVBufferMv(CInt(smartlbl_max_voltage.Value), mAutoSync)
        End If

        If lm.GetPrePulseDelayUs(False) <> CInt(smartlbl_t_delay.Value) Then
            lm.SetPrePulseDelayUs(CInt(smartlbl_t_delay.Value), mAutoSync)
        End If

        If lm.GetPulseDurationUs(False) <> CInt(smartlbl_t_on.Value) Then
            lm.SetPulseDurationUs(CInt(smartlbl_t_on.Value), mAutoSync)
        End If

        If lm.GetCooldownDurationUs(False) <> CInt(smartlbl_t_cooldown.Value) Then
            lm.SetCooldownDurationUs(CInt(smartlbl_t_cooldown.Value), mAutoSync)
        End If

        'redraw the gui
        UpdateGui()
    End Sub

    ''' <summary>
    ''' The percentage goes to the continuous or pulse setting, depending on the device's current
    ''' working mode.
    ''' </summary>
    Private Sub smartlbl_current_pct_ValueChanged(ByVal sender As Object) Handles smartlbl_current_pct.ValueChanged
        'handle the values, that the new value is different from the one stored in the device

        If lm.GetWorkingMode(False) = lm_ctrl.eWorkingMode.e_WorkingMode_Continuous Then
            If lm.GetIoutContPct(False) <> CInt(smartlbl_current_pct.Value) Then
                lm.SetIoutContPct(CInt(smartlbl_current_pct.Value), mAutoSync)
            End If
        Else
            If lm.GetIoutPulsePct(False) <> CInt(smartlbl_current_pct.Value) Then
                lm.SetIoutPulsePct(CInt(smartlbl_current_pct.Value), mAutoSync)
            End If
        End If

        'redraw the gui
        UpdateGui()
    End Sub

    Private Sub btn_connect_disconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_connect_disconnect.Click
        'connect or disconnect the selected device
        If lm.connected = False Then
            'we want to connect
            ConnectToSelectedDevice()
        Else
            'disconnect
            lm.Disconnect()

            'redraw the gui
            UpdateGui()

            'delete selected device display
            tb_current_device.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' ListOfdevices(i) and lb_devices item i describe the same device, because ScanForDevices
    ''' fills both in the same order. An empty list exits before the array is indexed.
    ''' </summary>
    Public Sub ConnectToSelectedDevice()
        If lm.connected = False Then
            'we want to connect


            'are there any items listed?
            If lb_devices.Items.Count = 0 Then
                'no devices
                HandleAddDiagText("Cannot connect: no devices to connect to" & vbCrLf)
                Exit Sub
            End If

            'is anything selected?
            If (lb_devices.SelectedIndex < 0) Or (lb_devices.SelectedIndex > lb_devices.Items.Count - 1) Then
                'no device selected
                'select 0
                lb_devices.SelectedIndex = 0
            End If


            'try to connect to selection
            lm.Connect(ListOfdevices(lb_devices.SelectedIndex).ComName)

            ' The device text is filled in even when Connect failed. UpdateGui then shows the
            ' status as not connected.
            Dim connTo As lm_ctrl.strDeviceProps
            'update the text box
            connTo = ListOfdevices(lb_devices.SelectedIndex)

            tb_current_device.Text = connTo.ComName & ": " & connTo.DeviceDesc & " V" & connTo.DeviceVersion

        End If
        'if successful, synchronise settings with divice
        If lm.connected = True Then
            'sync all device parameters
            lm.SyncFromDevice()
            'save the device to that the id number still fits in case that the list changes
            ConnectedDevice = lb_devices.SelectedIndex
        End If

        'redraw the gui
        UpdateGui()

    End Sub

    Private Sub btn_detect_com_port_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_detect_com_port.Click
        ScanForDevices()
    End Sub

    Public Sub ScanForDevices()

        ' The list is cleared first, so when DetectValidDevices returns Nothing or an empty array,
        ' nothing is left to select.
        lb_devices.Items.Clear()
        TB_device_Status.Clear()


        'scan for available devcices
        ListOfdevices = lm.DetectValidDevices()


        'did we find anything usefull
        If ListOfdevices Is Nothing = False Then
            Dim item As lm_ctrl.strDeviceProps
            Dim i As Integer
            Dim s_text As String


            If ListOfdevices.Length > 0 Then
                'fill the listbox control
                For i = 0 To ListOfdevices.Length - 1
                    'make a entry for each available device
                    item = ListOfdevices(i)

                    s_text = item.ComName & ": " & item.DeviceDesc & " V" & item.DeviceVersion

                    'add it to the device list
                    lb_devices.Items.Add(s_text)
                Next
            End If

        End If

        UpdateGui()

    End Sub

    ''' <summary>
    ''' The timer is stopped before disconnecting so no tick runs against the link during shutdown.
    ''' </summary>
    Private Sub frm_main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'disable periodical update of the gui because we are closing down
        tmr_UpdateGui.Stop()

        'close and unload all objects
        lm.Disconnect()

    End Sub

    Private Sub btn_sync_from_device_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lm.SyncFromDevice()
        UpdateGui()
    End Sub

    Private Sub btn_defaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_defaults.Click
        ' The device is read back after the restore so the form shows the values the device now
        ' holds.
        lm.RestoreFactoryDefaults()
        lm.SyncFromDevice()
        UpdateGui()
        System.Threading.Thread.Sleep(100)
    End Sub

    Private Sub lbl_ton_is_max_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_ton_is_max.Click

    End Sub

    Private Sub frm_main_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        lm.Disconnect()
    End Sub

    Private Sub btn_read_settings_from_file_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btn_write_settings_to_file_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btn_dev2comp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_dev2comp.Click
        lm.SyncFromDevice()
        UpdateGui()
    End Sub

    ''' <summary>
    ''' The dialog reopens until the write succeeds or the user cancels. The last chosen path is
    ''' offered again.
    ''' </summary>
    Private Sub btn_comp2storage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_comp2storage.Click
        Dim b_done As Boolean = False
        Dim i_result As DialogResult

        'writxe data to disk
        Do
            'make the dialog fast accessible to the users by showing the last entered path
            Dlg_set_save_file.FileName = m_save_file_path

            'filter only the files that are needed in this software
            Dlg_set_save_file.Filter = "settings data | *.ini"

            'show the dialog
            i_result = Dlg_set_save_file.ShowDialog()

            'handle the outcome
            If i_result = Windows.Forms.DialogResult.Abort Or i_result = Windows.Forms.DialogResult.Cancel Then
                'get out of here
                b_done = True
            End If

            If b_done = False Then
                'make a hidden copy of the selection
                m_save_file_path = Dlg_set_save_file.FileName

                'save the file
                If lm.WriteSettingsToFile(m_save_file_path) = True Then
                    b_done = True
                Else
                    'retry
                    b_done = False
                End If

            End If

        Loop Until b_done = True

    End Sub

    ''' <summary>
    ''' The dialog reopens until the read succeeds or the user cancels. With auto sync off, the
    ''' loaded settings stay in lm until sent with the "----&gt;" button.
    ''' </summary>
    Private Sub btn_storage2comp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_storage2comp.Click

        Dim b_done As Boolean = False
        Dim i_result As DialogResult

        'read data from disk
        Do
            'make the dialog fast accessible to the users by showing the last entered path
            dlg_set_read_file.FileName = m_load_file_path

            'filter only the files that are needed in this software
            dlg_set_read_file.Filter = "settings data | *.ini"

            'show the dialog
            i_result = dlg_set_read_file.ShowDialog()

            'handle the outcome
            If i_result = Windows.Forms.DialogResult.Abort Or i_result = Windows.Forms.DialogResult.Cancel Then
                'get out of here
                b_done = True
            End If

            If b_done = False Then
                'make a hidden copy of the selection
                m_load_file_path = dlg_set_read_file.FileName

                'read the file
                If lm.ReadSettingsFromFile(m_load_file_path) = True Then
                    'write the syncronised settings on the divice if requested
                    If mAutoSync = True Then
                        lm.SyncToDevice()
                    End If

                    'redraw the gui
                    UpdateGui()

                    b_done = True
                Else
                    'retry
                    b_done = False
                End If

            End If

        Loop Until b_done = True


    End Sub

    Private Sub btn_comp2dev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_comp2dev.Click
        lm.SyncToDevice()
    End Sub

    ''' <summary>
    ''' Uses CheckedChanged because no device write happens here. The designer's initial Checked =
    ''' True matches mAutoSync's initial value.
    ''' </summary>
    Private Sub cb_Auto_sync_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Auto_sync.CheckedChanged
        'automatic sync?
        mAutoSync = cb_Auto_sync.Checked


    End Sub

    ''' <summary>
    ''' Double-clicking the port that is already connected does nothing. A different port
    ''' disconnects first and then connects to the selection.
    ''' </summary>
    Private Sub lb_devices_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lb_devices.MouseDoubleClick
        Dim do_reconnect As Boolean = False

        'handle the reconnect //////////////////////////////////

        'nothing listed, nothing to connect to
        If lb_devices.Items.Count = 0 Then Exit Sub

        'make sure something is selected
        If (lb_devices.SelectedIndex < 0) Or (lb_devices.SelectedIndex > lb_devices.Items.Count - 1) Then
            'no device selected
            'select 0
            lb_devices.SelectedIndex = 0
        End If

        'is there a connection around?
        If lm.connected = True Then
            'check for a new connection
            If lm.m_comm_port.PortName = Me.ListOfdevices(lb_devices.SelectedIndex).ComName Then
                'we have the same device. Do nothing if it's the same device
            Else
                'disconnect from old connection and force new connection
                do_reconnect = True
                lm.Disconnect()
            End If
        Else
            'if not connected, do reconnect
            do_reconnect = True
        End If


        'do the connection handling
        If do_reconnect = True Then
            'delete old texts
            tb_current_device.Text = ""
            ' UpdateGui inside ConnectToSelectedDevice overwrites this when the connection
            ' succeeds.
            TB_device_Status.Text = "Disconnected"

            'reconnect
            ConnectToSelectedDevice()
        End If


    End Sub
End Class
