Imports System.Reflection
Imports Lightning_mini_config
Imports lm_ctrl
Imports lmsim

''' <summary>
''' The window's jobs, done as the user does them on frm_main against simulated devices.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Created before the window in Open, because the window scans for devices while it loads.
    ''' </summary>
    Private ReadOnly m_devices As New List(Of SimulatedDevice)
    ''' <summary>
    ''' Held so Dispose can close a window that a test left open.
    ''' </summary>
    Private m_form As frm_main

    ''' <summary>
    ''' Serves the devices, then opens the window, which scans and connects while it loads.
    ''' </summary>
    Private Function Open(ParamArray i_models() As String) As frm_main
        For Each model In i_models
            m_devices.Add(New SimulatedDevice(model))
        Next
        m_form = New frm_main
        m_form.Show()
        ' The pause lets the scan and connect done during loading finish before the test looks at
        ' the window.
        Pump()
        Return m_form
    End Function

    ''' <summary>
    ''' Runs the window's message loop for a while: its timer, the log text and the device replies.
    ''' </summary>
    Private Sub Pump(Optional ByVal i_ms As Integer = 300)
        ' Do…Loop While runs at least one pass even for a zero wait; the 5 ms sleep keeps the loop
        ' from spinning between passes.
        Dim until As DateTime = DateTime.Now.AddMilliseconds(i_ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While DateTime.Now < until
    End Sub

    ''' <summary>
    ''' Raises a control's event the way its own input handling does (OnClick, OnKeyDown, ...).
    ''' </summary>
    Private Sub UserEvent(ByVal i_control As Control, ByVal i_on_event As String, ByVal i_args As EventArgs)
        ' The OnXxx methods are protected members of Control, so they are reached by reflection on
        ' the Control type. Invoking them runs the same handlers a real click or key press would,
        ' and for radio buttons and check boxes OnClick also changes Checked.
        GetType(Control).GetMethod(i_on_event, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(i_control, {i_args})
        ' The pump lets the handler's device traffic, its replies and the window's updates settle
        ' before the test asserts.
        Pump()
    End Sub

    Private Sub UserClick(ByVal i_control As Control)
        UserEvent(i_control, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Types a value into a field and confirms it with Enter.
    ''' </summary>
    Private Sub Type(ByVal i_field As LabelText, ByVal i_text As String)
        ' The text must be in place before Enter, since Enter is what makes the field take it.
        i_field.Textbox.Text = i_text
        UserEvent(i_field.Textbox, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    Private Function ItemOf(ByVal i_device As SimulatedDevice) As String
        ' Builds the line the device list should show. For example, model "mini10" on a port
        ' becomes "<port>: Mini10 V1.0", and "12F" is left as it is.
        Return i_device.PortName & ": " & i_device.Model.Replace("mini", "Mini") & " V1.0"
    End Function

    Private Function Lm() As Cl_Lightning_Ctrl
        ' The window's controller is the private field _lm, read by reflection so tests can call
        ' it directly.
        Return CType(GetType(frm_main).GetField("_lm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_form), Cl_Lightning_Ctrl)
    End Function

    <Fact>
    Public Sub SearchListsEveryDevice()
        Dim form = Open("mini10", "mini10-2", "12F", "20")
        ' Searching again after the load scan should list each device exactly once. Both lists are
        ' sorted first because the scan order is not checked.
        UserClick(form.btn_detect_com_port)
        Dim listed = form.lb_devices.Items.Cast(Of String)().ToList()
        Assert.Equal(m_devices.Select(Function(d) ItemOf(d)).OrderBy(Function(s) s), listed.OrderBy(Function(s) s))
        ' m_devices(2) is the 12F served above.
        Assert.Contains("found device at " & m_devices(2).PortName, form.tb_diags.Text)
    End Sub

    <Fact>
    Public Sub WithNoDeviceNothingIsListedOrConnected()
        ' "none" serves a port with no device answering behind it.
        Dim form = Open("none")
        Assert.Empty(form.lb_devices.Items)
        Assert.Contains("no devices found", form.tb_diags.Text)
        UserClick(form.btn_connect_disconnect)
        Assert.Contains("Cannot connect: no devices to connect to", form.tb_diags.Text)
        Assert.Equal("No connection", form.TB_device_Status.Text)
        UserClick(form.btn_dev2comp)
        ' The sync button found no connection, and the controller has none either.
        Assert.False(Lm().SyncFromDevice())
    End Sub

    <Fact>
    Public Sub ConnectsDisconnectsAndSwitchesOnDoubleClick()
        Dim form = Open("mini10", "12F")
        ' Loading connects to the first listed device on its own.
        Assert.Equal("Connected; ok", form.TB_device_Status.Text)
        Assert.Equal(form.lb_devices.Items(0), form.tb_current_device.Text)

        form.lb_devices.SelectedIndex = 1
        ' The double-click acts on the selected entry, which is set just before.
        UserEvent(form.lb_devices, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
        Assert.Equal(form.lb_devices.Items(1), form.tb_current_device.Text)
        Assert.Equal("Connected; ok", form.TB_device_Status.Text)
        ' The port name is the text before the colon, so "<port>: Mini10 V1.0" gives "<port>".
        Assert.Equal(form.lb_devices.Items(1).ToString().Split(":"c)(0), Lm().m_comm_port.PortName)

        ' The same button toggles, and while disconnected the mode group is disabled.
        UserClick(form.btn_connect_disconnect)
        Assert.Equal("No connection", form.TB_device_Status.Text)
        Assert.False(form.gbx_working_mode.Enabled)
        UserClick(form.btn_connect_disconnect)
        Assert.Equal("Connected; ok", form.TB_device_Status.Text)
        Assert.True(form.gbx_working_mode.Enabled)
    End Sub

    <Fact>
    Public Sub WorkingModeIsSetOnTheDevice()
        Dim form = Open("mini10")
        ' With auto sync on, which is how the window starts, a radio click is written to the
        ' device at once.
        UserClick(form.rb_wm_continous)
        Assert.Equal(0, m_devices(0).Value("PULSE_MODE_ON"))
        Assert.True(form.rb_wm_continous.Checked)
        UserClick(form.rb_wm_pulse_mode)
        Assert.Equal(1, m_devices(0).Value("PULSE_MODE_ON"))
    End Sub

    <Fact>
    Public Sub TriggerSourceIsSetOnTheDevice()
        Dim form = Open("12F")
        ' The trigger source group is enabled for the 12F.
        Assert.True(form.gb_trig_source.Enabled)
        UserClick(form.rb_trigger_from_cam)
        Assert.Equal(1, m_devices(0).Value("TRIG_FROM_CAM"))
        UserClick(form.RB_trigger_from_enable)
        Assert.Equal(0, m_devices(0).Value("TRIG_FROM_CAM"))
    End Sub

    <Fact>
    Public Sub OutputCurrentFollowsSliderAndTypedValue()
        Dim form = Open("mini10")
        ' Setting Value raises the slider's change event; the pump lets the write reach the
        ' device. In pulse mode, which is the mode after loading, the slider drives the pulse
        ' current.
        form.sld_current_pct.Value = 40
        Pump()
        Assert.Equal(40, m_devices(0).Value("IOUT_PULSE_PCT"))

        ' 150 is clamped to 100, and the slider is moved to match.
        Type(form.smartlbl_current_pct, "150")
        Assert.Equal(100, m_devices(0).Value("IOUT_PULSE_PCT"))
        Assert.Equal(100, form.sld_current_pct.Value)
        Assert.Contains("Illegal value! maximum used instead", form.tb_diags.Text)

        UserClick(form.rb_wm_continous)
        ' In continuous mode the slider drives the continuous current, and the pulse value keeps
        ' its 100.
        form.sld_current_pct.Value = 20
        Pump()
        Assert.Equal(20, m_devices(0).Value("IOUT_CONT_PCT"))
        Assert.Equal(100, m_devices(0).Value("IOUT_PULSE_PCT"))
    End Sub

    <Fact>
    Public Sub PotentiometerLocksTheSliderToItsReading()
        Dim form = Open("mini10")
        ' Set before the box is ticked, so the first reading is 30.
        m_devices(0).Knob = 30
        Assert.True(form.cb_use_pot.Enabled)
        UserClick(form.cb_use_pot)
        Assert.Equal(1, m_devices(0).Value("USE_POTMETER"))
        ' While the potentiometer is in use, the slider is disabled and only shows the reading,
        ' which is also written as the pulse current.
        Assert.False(form.sld_current_pct.Enabled)
        Assert.Equal(30, form.sld_current_pct.Value)
        Assert.Equal(30, m_devices(0).Value("IOUT_PULSE_PCT"))
    End Sub

    <Fact>
    Public Sub ExpertModeSetsTheLimitsTypedWithUnits()
        Dim form = Open("12F")
        Dim height As Integer = form.Height
        ' Expert mode is expected to make the window taller.
        UserClick(form.cb_enable_expert_mode)
        Assert.True(form.Height > height)

        ' "500m" is taken as 500 mA and stored as 500. The plain "5" and "15" below carry no
        ' prefix, so they are whole amps and volts: 5 A is stored as 5000 mA and 15 V as 15000 mV.
        Type(form.smartlbl_max_cont_current, "500m")
        Assert.Equal(500, m_devices(0).Value("IOUT_MAX_CONT_MA"))
        Assert.Equal("mA", form.smartlbl_max_cont_current.lbl_unit.Text)
        Type(form.smartlbl_max_pulse_current, "5")
        Assert.Equal(5000, m_devices(0).Value("IOUT_MAX_PULSE_MA"))
        Type(form.smartlbl_max_voltage, "15")
        Assert.Equal(15000, m_devices(0).Value("VOUT_MV"))
        ' Setting ValueText directly should give the same conversion, here 12 V to 12000 mV.
        form.smartlbl_max_voltage.ValueText = "12"
        Assert.Equal(12000.0, form.smartlbl_max_voltage.Value, 6)

        ' a number typed with a decimal comma on a machine that writes one is cleaned to a dot
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' A bare numeric field with no unit is enough to show the cleaning.
            Dim field As New LabelText With {.IsNumericValue = True}
            Type(field, "1,5")
            Assert.Equal("1.5", field.Textbox.Text)
        Finally
            ' The thread's culture is restored in Finally, so later tests on this thread parse as
            ' before, even if the assert fails.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub PulseTimingIsSetInMicroseconds()
        Dim form = Open("mini10")
        ' With shutter mode on, the on time is marked as the maximum and the delay option is
        ' disabled, so shutter mode is turned off before the delay box is used.
        UserClick(form.rb_shutter_mode_on)
        Assert.Equal(1, m_devices(0).Value("SHUTTER_MODE"))
        Assert.True(form.lbl_ton_is_max.Visible)
        Assert.False(form.cb_use_pulse_delay.Enabled)
        UserClick(form.rb_shutter_mode_off)
        Assert.Equal(0, m_devices(0).Value("SHUTTER_MODE"))

        Type(form.smartlbl_t_on, "250")
        Assert.Equal(250, m_devices(0).Value("PULSE_DURATION_US"))
        Type(form.smartlbl_t_cooldown, "20000")
        Assert.Equal(20000, m_devices(0).Value("COOLDOWN_TIME_US"))
        ' Ticking the delay writes 10 µs to the device before any value is typed.
        UserClick(form.cb_use_pulse_delay)
        Assert.Equal(10, m_devices(0).Value("PULSE_DELAY_US"))
        Assert.True(form.lbl_lamp_delay.Visible)
        ' The delay label sits directly left of the lamp-on label: its right edge is the other's
        ' left edge.
        Assert.Equal(form.lbl_lamp_delay.Left + form.lbl_lamp_delay.Width, form.lbl_lamp_on.Left)
        Type(form.smartlbl_t_delay, "30")
        Assert.Equal(30, m_devices(0).Value("PULSE_DELAY_US"))

        form.sld_current_pct.Value = 50
        Pump()
        ' As in the controller tests, the window is expected to show the device's 9500 mV.
        Assert.Equal(9500.0, form.smartlbl_max_lamp_volt.Value, 6)
    End Sub

    <Fact>
    Public Sub FactoryDefaultsAreRestoredAndShown()
        Dim form = Open("mini10")
        UserClick(form.rb_wm_continous)
        ' The defaults put the device back into pulse mode, and the radio buttons follow.
        UserClick(form.btn_defaults)
        Assert.Equal(1, m_devices(0).Value("PULSE_MODE_ON"))
        Assert.True(form.rb_wm_pulse_mode.Checked)
        Assert.True(Lm().RestoreFactoryDefaults())
    End Sub

    <Fact>
    Public Sub SyncButtonsCarryValuesWhenAutoIsOff()
        Dim form = Open("mini10")
        ' Auto sync starts on, so this click turns it off. The next radio click then stays local,
        ' and the device keeps 1.
        UserClick(form.cb_Auto_sync)
        UserClick(form.rb_wm_continous)
        Assert.Equal(1, m_devices(0).Value("PULSE_MODE_ON"))
        ' Pulling from the device restores pulse mode in the window, and the push that follows
        ' writes continuous mode back.
        UserClick(form.btn_dev2comp)
        Assert.True(form.rb_wm_pulse_mode.Checked)
        UserClick(form.rb_wm_continous)
        UserClick(form.btn_comp2dev)
        Assert.Equal(0, m_devices(0).Value("PULSE_MODE_ON"))
        Assert.True(Lm().SyncToDevice())
        Assert.True(Lm().SyncFromDevice())
    End Sub

    <Fact>
    Public Sub SettingsProfileIsSavedAndLoadedOntoTheDevice()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Dim form = Open("mini10")
            UserClick(form.rb_wm_continous)
            form.sld_current_pct.Value = 33
            Pump()
            ' the calls that the save and load buttons make behind their file dialogs
            Assert.True(Lm().WriteSettingsToFile(path))
            ' The defaults overwrite the device between saving and loading, so the later values
            ' can only come from the file.
            UserClick(form.btn_defaults)
            Assert.Equal(1, m_devices(0).Value("PULSE_MODE_ON"))
            Assert.True(Lm().ReadSettingsFromFile(path))
            ' The test reads the file and then pushes with SyncToDevice, and it expects the file's
            ' values on the device only after that push.
            Lm().SyncToDevice()
            Assert.Equal(0, m_devices(0).Value("PULSE_MODE_ON"))
            Assert.Equal(33, m_devices(0).Value("IOUT_CONT_PCT"))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub LogShowsTimeoutsAndUnknownReplies()
        Dim form = Open("12F")
        ' A full push to the 12F is expected to log both an unknown-response line and a reply
        ' timeout.
        UserClick(form.btn_comp2dev)
        Assert.Contains("unknown response: unknown command", form.tb_diags.Text)
        Assert.Contains("WaitReply timeout", form.tb_diags.Text)
    End Sub

    <Fact>
    Public Sub ClosingReleasesThePort()
        Dim form = Open("mini10")
        ' Kept in a local so the controller can still be checked after the window is disposed.
        Dim controller = Lm()
        Assert.True(controller.connected)
        form.Close()
        Pump()
        Assert.False(controller.connected)
        Assert.True(form.IsDisposed)
        ' nothing is left that would keep the program running
        Dim diags = CType(GetType(Cl_Lightning_Ctrl).GetField("thread_diags", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(controller), Threading.Thread)
        Assert.False(diags.IsAlive)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the window only if the test left it open, then releases the devices.
        If m_form IsNot Nothing AndAlso Not m_form.IsDisposed Then m_form.Close()
        For Each simulated In m_devices
            simulated.Dispose()
        Next
    End Sub
End Class
