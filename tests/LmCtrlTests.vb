Imports lm_ctrl
Imports lmsim

Public Class LmCtrlTests
    Implements IDisposable

    ''' <summary>
    ''' Keeps every simulated device a test creates, in creation order, so Dispose can release them
    ''' all and a test can pick one out by index.
    ''' </summary>
    Private ReadOnly m_devices As New List(Of SimulatedDevice)
    ''' <summary>
    ''' The diagnostics handler appends here from another thread while Log reads it, so both sides
    ''' lock this builder.
    ''' </summary>
    Private ReadOnly m_log As New Text.StringBuilder
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own
    ''' controller, log and device list.
    ''' </summary>
    Private ReadOnly lm As New Cl_Lightning_Ctrl

    ''' <summary>
    ''' Only creates the simulated device; nothing is connected, so detection tests can find it
    ''' themselves.
    ''' </summary>
    Private Function Device(ByVal i_model As String, Optional ByVal i_version As String = "1.0") As SimulatedDevice
        Dim simulated As New SimulatedDevice(i_model, i_version)
        m_devices.Add(simulated)
        Return simulated
    End Function

    ''' <summary>
    ''' Asserting on Connect makes a test fail here, at the connection, rather than later on a
    ''' misleading value.
    ''' </summary>
    Private Function Connected(ByVal i_model As String) As SimulatedDevice
        Dim simulated = Device(i_model)
        Assert.True(lm.Connect(simulated.PortName))
        Return simulated
    End Function

    ''' <summary>
    ''' The diagnostics as a client sees them, once the diags thread has passed them on.
    ''' </summary>
    Private Function Log() As String
        ' The 50 ms pause gives the diags thread time to hand over text logged just before;
        ' reading at once could miss the last messages.
        Threading.Thread.Sleep(50)
        SyncLock m_log
            Return m_log.ToString()
        End SyncLock
    End Function

    Public Sub New()
        ' Registered in the constructor, before any test step runs, so no message from a connect
        ' or scan is lost.
        lm.RegisterHandlerAddDiagsText(Sub(ByRef i_text As String)
                                           SyncLock m_log
                                               m_log.Append(i_text)
                                           End SyncLock
                                       End Sub)
    End Sub

    <Fact>
    Public Sub DetectAndConnectDescribesTheFirstDevice()
        Dim simulated = Device("mini10", "2.5")
        ' DetectAndConnect returns the port name of the device it connected to, and an empty
        ' string when it finds none.
        Assert.Equal(simulated.PortName, lm.DetectAndConnect())
        Assert.Equal(Cl_Lightning_Ctrl.TypeLightning.LM10, lm.device_type)
        Assert.Equal("Lightning Mini 10", lm.GetProductDescription())
        Assert.Equal("2.5", lm.GetProductVersionText())
        Assert.Equal("ok", lm.GetDeviceStatus())
        ' a value changed only locally is replaced by the device's own with sync
        lm.SetVBufferMv(20000, False)
        Assert.Equal(20000, lm.GetVBufferMv(False))
        ' The second argument chooses between the local copy (False) and a read from the device
        ' (True); 12000 and 10000 are the simulated mini10's own values.
        Assert.Equal(12000, lm.GetVBufferMv(True))
        Assert.Equal(10000, lm.GetPulseCurrentLimitMa(True))
    End Sub

    <Fact>
    Public Sub PortWithoutDeviceGivesNoReply()
        Dim silent = Device("none")
        Assert.Equal("", lm.DetectAndConnect())
        Assert.Contains("no devices found", Log())
        Assert.False(lm.Connect(silent.PortName))
        Assert.Contains("no reply", Log())
        Assert.False(lm.connected)
        ' a port opened without a device behind it closes without a protocol to end
        Assert.True(lm.OpenComPort(silent.PortName, True))
        lm.Disconnect()
        Assert.False(lm.connected)
        ' With no device behind the port, a sync has nothing to read and reports failure.
        Assert.False(lm.SyncFromDevice())
    End Sub

    <Fact>
    Public Sub EachModelIsDetectedAsItsOwnType()
        Dim expected As New Dictionary(Of String, Cl_Lightning_Ctrl.TypeLightning) From {
            {"mini10", Cl_Lightning_Ctrl.TypeLightning.LM10}, {"mini10-2", Cl_Lightning_Ctrl.TypeLightning.LM10_2},
            {"12F", Cl_Lightning_Ctrl.TypeLightning.L12F}, {"20", Cl_Lightning_Ctrl.TypeLightning.L20}}
        ' Each model is disconnected before the next is connected, so only one port is held at a
        ' time.
        For Each model In expected.Keys
            Connected(model)
            Assert.Equal(expected(model), lm.device_type)
            Assert.True(lm.SyncFromDevice())
            lm.Disconnect()
        Next
        Dim found = lm.DetectValidDevices()
        Assert.Equal(4, found.Length)
        ' m_devices(1) is the second device created in the loop above, which the test expects to
        ' be the mini10-2.
        Assert.Contains(found, Function(d) d.DeviceDesc = "Lightning Mini 10-2" AndAlso d.ComName = m_devices(1).PortName)
    End Sub

    <Fact>
    Public Sub ModesSetByTheWindowsNamesReadBackByTheLibrarysNames()
        Dim simulated = Connected("12F")
        lm.SetWorkingMode(eWorkingMode.e_WorkingMode_Continuous, True)
        lm.SetTriggerMode(eTriggerMode.e_TriggerMode_cam_trigger, True)
        ' The register values show both name sets reach the device as the same setting: 0 for
        ' continuous and 1 for camera trigger.
        Assert.Equal(0, simulated.Value("PULSE_MODE_ON"))
        Assert.Equal(1, simulated.Value("TRIG_FROM_CAM"))
        Assert.Equal(eWorkingMode.cont, lm.GetWorkingMode(True))
        Assert.Equal(eTriggerMode.FromCamExposure, lm.GetTriggerMode(True))
    End Sub

    <Fact>
    Public Sub ClampedValuesAreStoredAndReported()
        Dim simulated = Connected("mini10")
        ' The setter returns 1 even though 150 is clamped, and the clamped 100 is what gets
        ' stored.
        Assert.Equal(1, lm.SetIoutContPct(150, True))
        Assert.Equal(100, lm.GetIoutContPct(False))
        Assert.Contains("Illegal value! maximum used instead", Log())
        ' A pulse duration of 0 is raised to the minimum of 1 µs, both locally and in the device's
        ' register.
        lm.SetPulseDurationUs(0, True)
        Assert.Equal(1, lm.GetPulseDurationUs(False))
        Assert.Contains("Illegal value! minimum used instead", Log())
        Assert.Equal(1, simulated.Value("PULSE_DURATION_US"))
    End Sub

    <Fact>
    Public Sub MinLampVoltageComesFromTheDevice()
        Connected("mini10")
        lm.SetIoutPulsePct(50, False)
        ' The pulse percentage was changed only locally, yet 9500 is expected, since the value is
        ' read back from the device.
        Assert.Equal(9500, lm.GetMaxLampVoltageMv(True))
    End Sub

    <Fact>
    Public Sub PotmeterReadingsSetTheCurrentOfTheWorkingMode()
        Dim simulated = Connected("mini10")
        ' The knob is set before the potentiometer is enabled, so the first reading the controller
        ' takes is 30.
        simulated.Knob = 30
        Dim changes As Integer = 0
        AddHandler lm.DataChanged, Sub(sender) changes += 1
        lm.SetUsePotentiometer(True, True)
        ' The sleep gives the controller time to take the reading and raise DataChanged.
        Threading.Thread.Sleep(100)
        Assert.Equal(30, lm.GetIoutPulsePct(False))
        Assert.True(changes > 0)
        simulated.Knob = 70
        ' After the switch to continuous, the reading of 70 goes to the continuous current only,
        ' and the pulse current keeps its 30.
        lm.SetWorkingMode(eWorkingMode.cont, True)
        Threading.Thread.Sleep(100)
        Assert.Equal(70, lm.GetIoutContPct(False))
        Assert.Equal(30, lm.GetIoutPulsePct(False))
    End Sub

    <Fact>
    Public Sub SettingsFileLoadsOnlyOntoTheSameProduct()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            ' GetTempFileName leaves an empty file, and reading it fails even before any device is
            ' connected.
            Assert.False(lm.ReadSettingsFromFile(path))
            Connected("12F")
            Assert.True(lm.WriteSettingsToFile(path))
            Dim other = Device("mini10")
            ' Connecting to the mini10 replaces the 12F the file was written from, so the stored
            ' product no longer matches.
            lm.Connect(other.PortName)
            Assert.False(lm.ReadSettingsFromFile(path))
            Assert.Contains("Failed to load settings file. Not compatible?", Log())
            Assert.False(lm.ReadSettingsFromFile(path & ".missing"))
            Assert.Contains("does not exist", Log())
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub EachReplyRemovesOneMatchingPattern()
        Dim wait As New cl_base_prot_lm.ClWaitItem
        ' With no patterns added, nothing can match and the event stays unset.
        Assert.False(wait.MatchWaitString("SA01"))
        Assert.False(wait.wait_event.WaitOne(0))
        wait.AddReplyText("S*01")
        wait.AddReplyText("S*01")
        Assert.False(wait.MatchWaitString("S"))
        Assert.False(wait.MatchWaitString("SX02"))
        Assert.False(wait.MatchWaitString("SA01FF"))
        ' The count of 1 shows that one of the three replies used up a pattern, and only SA01FF
        ' begins with text fitting S*01; the call still returned False because a pattern remained.
        Assert.Equal(1, wait.wait_text.Count)
        ' SB01 takes the last pattern, so the match succeeds and the event is set.
        Assert.True(wait.MatchWaitString("SB01"))
        Assert.True(wait.wait_event.WaitOne(0))
    End Sub

    <Fact>
    Public Sub SettersReportFailureOnceTheDeviceIsGone()
        Dim simulated = Connected("mini10")
        ' Disposing the simulated device takes it away while the controller still holds the port;
        ' the setter then returns 0.
        simulated.Dispose()
        Assert.Equal(0, lm.SetWorkingMode(eWorkingMode.cont, True))
    End Sub

    <Fact>
    Public Sub StatisticsKeepARunningAverage()
        Dim stats As New cl_statistics
        For i As Integer = 1 To 100
            stats.AddSample(50)
        Next
        stats.AddSample(150)
        ' 51.0 fits an average taking a 1/100 step toward each new sample, 50 + (150 − 50) / 100 =
        ' 51, whereas a plain mean of all 101 samples would be about 50.99.
        Assert.Equal(51.0, stats.average)
        ' The test expects min to stay 0 although no sample was below 50.
        Assert.Equal(0, stats.min)
        Assert.Equal(150, stats.max)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The controller disconnects and shuts down before the simulated devices are disposed, so
        ' it is no longer using their ports.
        lm.Disconnect()
        lm.ShutDown()
        For Each simulated In m_devices
            simulated.Dispose()
        Next
    End Sub
End Class
