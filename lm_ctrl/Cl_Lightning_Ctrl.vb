' Controls a Lightning lamp driver over a serial port. Connect opens the port at 115200 8N1 and
' probes it with a print command. It then builds the protocol object that matches the reply, and
' that object carries every later device command. Settings live in a cl_lm_data cache that Connect
' creates and hands to that protocol, and each Get/Set pair reads or writes the cache, talking to
' the device only when its synchronise flag is True and the port is open. SyncToDevice,
' SyncFromDevice and the settings-file reader and writer move whole sets of values between cache,
' device and an INI file. Diagnostic text is appended to a locked buffer and handed to a GUI
' delegate by a background thread that RegisterHandlerAddDiagsText starts and ShutDown stops.
Imports System.IO.Ports
Imports System.Data

Imports IniFileIo

Imports System.ComponentModel

''' <summary>
''' Each successful Connect replaces lm_data and m_protocol, so one instance serves one device at a
''' time.
''' </summary>
Public Class Cl_Lightning_Ctrl

#Region "API calls to get time with microsecond accuracy"

    Private Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Private Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short
    Private Declare Function timeGetTime Lib "winmm.dll" () As Int32
    ''' <summary>
    ''' timeBeginPeriod(1) and timeEndPeriod(1) are used in pairs: OpenComPort calls the first, and
    ''' each path that closes the port again calls the second.
    ''' </summary>
    Private Declare Function timeBeginPeriod Lib "winmm.dll" (ByVal uPeriod As Int32) As Int32
    Private Declare Function timeEndPeriod Lib "winmm.dll" (ByVal uPeriod As Int32) As Int32

#End Region

#Region "declarations"

    ''' <summary>
    ''' event to allow clients of this dll to know if dll has content updates
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataChanged(ByVal sender As Object)

    ''' <summary>
    ''' flag to indicate that dll content has been updated
    ''' </summary>
    ''' <remarks></remarks>
    Private mDataChanged As Boolean = False

    ''' <summary>
    ''' dll version following <breaking change>.<feature change>.<fixes only>
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly dll_version_text As String = "1.2.0"

    ''' <summary>
    ''' statistics
    ''' </summary>
    ''' <remarks></remarks>
    Public stats As New cl_statistics

    Public m_comm_port As New SerialPort

    ''' <summary>
    ''' the protocol handler - includes decoding of device messages 
    ''' and control of device operating modes
    ''' </summary>
    ''' <remarks></remarks>
    Public WithEvents m_protocol As cl_base_prot_lm

    ''' <summary>
    ''' DetectType returns none when no matching reply arrives within five probes. It returns
    ''' unknown when a reply contains DEV: but names no known product.
    ''' </summary>
    Enum TypeLightning
        LM10   ' lightning mini
        LM10_2  ' lightning mini 2
        L12F
        L20
        unknown
        none
    End Enum

    ''' <summary>
    ''' Kept from the last Connect, including none or unknown after a failed probe, and read through
    ''' device_type.
    ''' </summary>
    Dim m_product_type As TypeLightning = TypeLightning.none

    ''' <summary>
    ''' enum for the amount of diags output
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enum_diags_level
        ''' <summary>
        ''' AddDiagText keeps a message when its level is not above m_diags_level in enum order
        ''' (high=0, standard=1, low=2). So high messages always pass, and low ones pass only when
        ''' the level is set to low.
        ''' </summary>
        high
        standard
        low
    End Enum

    ''' <summary>
    ''' The default standard shows high and standard messages and drops low ones.
    ''' </summary>
    Dim m_diags_level As enum_diags_level = enum_diags_level.standard

    Private Const max_diags_lines As Int32 = 1000
    Dim m_diags_busy As Boolean = False
    ''' <summary>
    ''' Text waiting for the diags thread. AddDiagText appends to it, and UpdateDiags hands it to
    ''' the GUI and empties it.
    ''' </summary>
    Dim m_diags_text_buffer As String
    ' Guards m_diags_text_buffer, which is replaced by each append and each hand-over.
    Private ReadOnly m_diags_lock As New Object
    Dim thread_diags As Threading.Thread
    ''' <summary>
    ''' UpdateDiags sets this True once its loop starts and False when it leaves, and ShutDown waits
    ''' on it.
    ''' </summary>
    Dim m_thread_diags_running As Boolean = False
    ''' <summary>
    ''' Set by ShutDown and not reset anywhere in this class, so a diags thread started after
    ''' ShutDown leaves its loop at once.
    ''' </summary>
    Dim m_end_thread_diags As Boolean = False

#End Region

#Region "gui - data exchange handlers"

    ''' <summary>
    ''' function to be called by the gui to show info
    ''' </summary>
    ''' <remarks></remarks>
    Public HandleAddDiagsText As DlHandleAddDiagsText


    ''' <summary>
    ''' Stops the diags thread by setting the end flag, then polls every 10 ms until UpdateDiags
    ''' reports its loop has ended, and only then checks the thread state. When no handler was ever
    ''' registered, thread_diags is Nothing and only the flag is set. The serial port is not touched
    ''' here; Disconnect closes it.
    ''' </summary>
    Public Sub ShutDown()
        m_end_thread_diags = True
        If Not thread_diags Is Nothing Then
            While m_thread_diags_running = True
                Threading.Thread.Sleep(10)
            End While
            If thread_diags.ThreadState = Threading.ThreadState.Running Then
                thread_diags.Abort()
            End If
            Me.Finalize()
        End If
    End Sub

    ''' <summary>
    ''' function to be called by the gui to clear diags info
    ''' </summary>
    ''' <remarks></remarks>
    Public HandleClearDiagsText As DlHandleClearDiagsText

#End Region

#Region "hi-level funcs"

    ''' <summary>
    ''' Device cache, created fresh by each Connect and handed to the protocol constructor. The
    ''' getters read it after asking the protocol for a retrieval, the setters write it, and the
    ''' settings file is read into and written from it.
    ''' </summary>
    Private lm_data As cl_lm_data

    ''' <summary>
    ''' This overload probes with diagnostics shown, while DetectAndConnect and DetectValidDevices
    ''' use the silent overload.
    ''' </summary>
    Public Function Connect(ByRef i_comm_name As String) As Boolean
        Return Connect(i_comm_name, False)
    End Function

    ''' <summary>
    ''' Relays the protocol's DataChanged as this object's event and latches the flag that
    ''' data_changed reports and clears.
    ''' </summary>
    Public Sub HandleDataChanged(ByVal sender As Object) Handles m_protocol.DataChanged
        mDataChanged = True
        RaiseEvent DataChanged(Me)
    End Sub

    ''' <summary>
    ''' Opens the port, creates a new lm_data, probes the device and, for a recognised type, builds
    ''' the matching protocol around Me and the cache. It returns True only in those cases, and none
    ''' or unknown close the port again. Silent mode hides this method's and OpenComPort's messages,
    ''' but DetectType still logs a write timeout or an unknown device type.
    ''' </summary>
    Public Function Connect(ByRef i_comm_name As String, ByVal i_silent_mode As Boolean) As Boolean
        ' try to open com port
        If Not OpenComPort(i_comm_name, i_silent_mode) Then
            Return False
        End If

        ' instantiate lm_data
        lm_data = New cl_lm_data
        ' detect device type
        m_product_type = DetectType()
        ' if not an lightning then risk crashing
        Select Case m_product_type
            ' This case and the unknown case below close the port again and release the timer
            ' resolution before False is returned.
            Case TypeLightning.none
                m_comm_port.Close()
                timeEndPeriod(1)
                If Not i_silent_mode Then
                    AddDiagText("no reply" & vbCrLf)
                End If
                Return False
            Case TypeLightning.unknown
                m_comm_port.Close()
                timeEndPeriod(1)
                If Not i_silent_mode Then
                    AddDiagText("unknown device" & vbCrLf)
                End If
                Return False
            Case TypeLightning.LM10
                ' The LM10 and L20 cases do not set device_name here, unlike the LM10_2 and L12F
                ' cases.
                m_protocol = New Cl_prot_lm10(Me, lm_data)
                If Not i_silent_mode Then
                    AddDiagText("found device" & vbCrLf)
                End If
                Return True
            Case TypeLightning.LM10_2
                ' Both mini variants use Cl_prot_lm10, and only the stored name tells them apart.
                lm_data.device_name = "Lightning Mini 10-2"
                m_protocol = New Cl_prot_lm10(Me, lm_data)
                If Not i_silent_mode Then
                    AddDiagText("found device" & vbCrLf)
                End If
                Return True
            Case TypeLightning.L12F
                lm_data.device_name = "Lightning 12F"
                m_protocol = New Cl_prot_l12f(Me, lm_data)
                If Not i_silent_mode Then
                    AddDiagText("found device" & vbCrLf)
                End If
                Return True
            Case TypeLightning.L20
                m_protocol = New Cl_prot_l20(Me, lm_data)
                If Not i_silent_mode Then
                    AddDiagText("found device" & vbCrLf)
                End If
                Return True
        End Select

        Threading.Thread.Sleep(50)
        If Not i_silent_mode Then
            AddDiagText("no device found" & vbCrLf)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the port ends up open. Any exception from Open is swallowed, and success
    ''' is judged only by IsOpen afterwards, so a missing or busy port simply gives False.
    ''' </summary>
    Public Function OpenComPort(ByRef i_comm_name As String, ByVal i_silent_mode As Boolean) As Boolean
        If m_comm_port Is Nothing Then m_comm_port = New SerialPort
        ' Any connection already open is ended first, its protocol reader included, so the same
        ' object can be pointed at another port name.
        If m_comm_port.IsOpen Then
            Disconnect()
        End If

        ' Raises the Windows timer resolution to 1 ms so the 1 to 50 ms sleeps used while polling
        ' the port last close to their nominal length. Disconnect, a failed open or a port without a
        ' device releases it again with timeEndPeriod(1).
        timeBeginPeriod(1)


        ' start by attempting to connect to a lightning device
        ' newly supported devices from lightning mini 10 onwards are fine.
        ' furthermore, v1 units are already obsolete.

        m_comm_port.PortName = i_comm_name
        ' 115200 baud, 8 data bits, no parity and one stop bit; the device has to use the same
        ' framing.
        m_comm_port.BaudRate = 115200
        m_comm_port.DataBits = 8
        m_comm_port.Parity = Parity.None
        m_comm_port.StopBits = StopBits.One

        ' serial flow handshaking is on (default). otherwise will miss commands 
        ' being sent from the lm to the pc

        m_comm_port.ReadTimeout = 1
        ' With ReadTimeout at 1 ms, each one-byte Read in ReceiveMessage throws TimeoutException
        ' almost at once when nothing is waiting. A write may block up to 500 ms before DetectType
        ' logs a write timeout.
        m_comm_port.WriteTimeout = 500

        Try
            m_comm_port.Open()
        Catch ex As Exception

        End Try

        If m_comm_port.IsOpen() Then
            ' success - good to go here
            If Not i_silent_mode Then
                AddDiagText("open " & i_comm_name & " ok" & vbCrLf)
            End If
        Else
            ' open com failed
            timeEndPeriod(1)
            If Not i_silent_mode Then
                AddDiagText("open com " & i_comm_name & " failed" & vbCrLf)
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Tries each name from SerialPortNames in order and stops at the first one Connect accepts.
    ''' That port is left open with its protocol active, and its name is returned; when no port
    ''' answers, an empty string is returned. Connect closes again every port that fails the probe.
    ''' </summary>
    Public Function DetectAndConnect() As String
        ' run through com list looking for one with a lightning attached
        AddDiagText("Detecting devices...." & vbCrLf)
        For Each comName As String In My.Computer.Ports.SerialPortNames
            If Connect(comName, True) Then
                AddDiagText("found device at " & comName & vbCrLf)
                Return comName
            End If
        Next
        AddDiagText("no devices found" & vbCrLf)
        Return ""
    End Function

    ''' <summary>
    ''' Unlike DetectAndConnect, each found device is disconnected right after its name, description
    ''' and version are copied from lm_data, so no port stays open on return. The array grows by one
    ''' per hit with ReDim Preserve, so hits on two ports give two entries in SerialPortNames order.
    ''' When nothing is found the result is Nothing, not an empty array.
    ''' </summary>
    Public Function DetectValidDevices() As strDeviceProps()
        ' same as detect and connect, but search for all connected
        ' lightning devices, and return a list of their properties
        AddDiagText("Detecting devices...." & vbCrLf)

        Dim valid_lightning_devices() As strDeviceProps
        Dim valid_counter As Int32
        valid_lightning_devices = Nothing
        valid_counter = 0

        For Each comName As String In My.Computer.Ports.SerialPortNames
            If Connect(comName, True) Then
                AddDiagText("found device at " & comName & vbCrLf)
                ReDim Preserve valid_lightning_devices(valid_counter)
                valid_lightning_devices(valid_counter) = New strDeviceProps
                valid_lightning_devices(valid_counter).ComName = comName
                valid_lightning_devices(valid_counter).DeviceDesc = lm_data.device_name
                valid_lightning_devices(valid_counter).DeviceVersion = lm_data.device_product_ver
                valid_counter = valid_counter + 1

                ' Closes the protocol and port before the next Connect replaces m_protocol and
                ' lm_data.
                Me.Disconnect()
            End If
        Next

        If valid_lightning_devices Is Nothing Then
            AddDiagText("no devices found" & vbCrLf)
        ElseIf valid_lightning_devices.Length = 0 Then
            AddDiagText("no devices found" & vbCrLf)
        End If

        Return valid_lightning_devices
    End Function

    ''' <summary>
    ''' Returns early when the port is not open, so a second call does not call timeEndPeriod a
    ''' second time. Otherwise it closes the protocol, releases the timer resolution, then closes
    ''' and disposes the port.
    ''' </summary>
    Public Sub Disconnect()
        If Not m_comm_port.IsOpen Then
            '' nothing to do here!!
            Return
        End If

        ' The protocol, if one was created, is closed while the port is still open.
        If Not m_protocol Is Nothing Then m_protocol.Close()
        ' Paired with timeBeginPeriod in OpenComPort, and reached only while the port is open.
        timeEndPeriod(1)

        Try
            m_comm_port.Close()
        Catch ex As Exception
            ' i can't see any evidence that closing an already closed serialport 
            ' actually throws an exception - but just in case...
        End Try

        m_comm_port.Dispose()
    End Sub

#End Region

#Region "gui registration"

    ''' <summary>
    ''' registers the gui function for diags updates and starts the diags thread
    ''' </summary>
    ''' <param name="i_handler"></param>
    ''' <remarks></remarks>
    Public Sub RegisterHandlerAddDiagsText(ByVal i_handler As DlHandleAddDiagsText)
        ' The handler must be stored before the thread starts. UpdateDiags checks it once on entry
        ' and, if it is Nothing, empties the buffer and exits. Each call to this method starts
        ' another thread.
        HandleAddDiagsText = i_handler
        thread_diags = New Threading.Thread(AddressOf UpdateDiags)
        thread_diags.Name = "Lightning ctrl update diags"
        ' At lowest priority the thread delivers text in batches, 10 ms apart or later.
        thread_diags.Priority = Threading.ThreadPriority.Lowest
        thread_diags.Start()
    End Sub

    ''' <summary>
    ''' Only stores the delegate, which ClearDiagsText calls if it is set.
    ''' </summary>
    Public Sub RegisterHandlerClearDiagsText(ByVal i_handler As DlHandleClearDiagsText)
        HandleClearDiagsText = i_handler
    End Sub

#End Region

#Region "file handler"

    ''' <summary>
    ''' Loads an INI file into the lm_data cache through the setters with synchronise False, so
    ''' shutter mode is the only setting sent to the device here. SyncToDevice can push the other
    ''' values afterwards. Returns False and logs an error when the file is missing, cannot be
    ''' opened for this device's INI code and version, or names another product.
    ''' </summary>
    Public Function ReadSettingsFromFile(ByRef i_file_path As String) As Boolean
        Dim ini = New ClIniFileIo
        Dim success As Boolean = True

        If IO.File.Exists(i_file_path) Then
            ' lm_data is created only inside Connect, so loading a file requires a prior Connect
            ' that got past opening the port; without one False is returned. The file's
            ' product_code must equal the connected device's code, or nothing is applied.
            If lm_data Is Nothing OrElse Not ini.OpenFile(i_file_path, lm_data.ini_device_code, lm_data.ini_version) Then
                success = False
            End If

            If success Then
                ' A missing product_code key gives Nothing and fails the load. A different code,
                ' such as another model's file, fails it too, before any value is applied.
                Dim product_code As String = ini.GetKeyString("product details", "product_code")
                If product_code Is Nothing Then
                    success = False
                ElseIf Not product_code.Equals(lm_data.device_product_code) Then
                    success = False
                End If
            End If

            ' extract all relevant settings from the file
            If success Then
                Dim int_value As Int32
                int_value = ini.GetKeyInt("settings", "IOUT_MAX_CONT_MA")
                ' Each value is stored in the cache as read. With synchronise False the setters
                ' never contact the device.
                Me.SetContinuousCurrentLimitMa(int_value, False)
                int_value = ini.GetKeyInt("settings", "IOUT_MAX_PULSE_MA")
                Me.SetPulseCurrentLimitMa(int_value, False)
                int_value = ini.GetKeyInt("settings", "VOUT_MV")
                Me.SetVBufferMv(int_value, False)
                int_value = ini.GetKeyInt("settings", "IOUT_CONT_PCT")
                Me.SetIoutContPct(int_value, False)
                int_value = ini.GetKeyInt("settings", "IOUT_PULSE_PCT")
                Me.SetIoutPulsePct(int_value, False)

                int_value = ini.GetKeyInt("settings", "PULSE_MODE_ON")
                ' Any non-zero value selects pulse, so 2 gives pulse and only 0 gives continuous.
                ' TRIGGER_FROM_CAM, USE_POTMETER and SHUTTER_MODE follow the same 0 versus
                ' non-zero rule.
                Select Case int_value
                    Case 0
                        Me.SetWorkingMode(eWorkingMode.cont, False)
                    Case Else
                        Me.SetWorkingMode(eWorkingMode.pulse, False)
                End Select

                int_value = ini.GetKeyInt("settings", "TRIGGER_FROM_CAM")
                Select Case int_value
                    Case 0
                        Me.SetTriggerMode(eTriggerMode.FromEnable, False)
                    Case Else
                        Me.SetTriggerMode(eTriggerMode.FromCamExposure, False)
                End Select

                int_value = ini.GetKeyInt("settings", "PULSE_DURATION_US")
                Me.SetPulseDurationUs(int_value, False)
                int_value = ini.GetKeyInt("settings", "COOLDOWN_TIME_US")
                Me.SetCooldownDurationUs(int_value, False)
                int_value = ini.GetKeyInt("settings", "PULSE_DELAY_US")
                Me.SetPrePulseDelayUs(int_value, False)

                int_value = ini.GetKeyInt("settings", "USE_POTMETER")
                If int_value = 0 Then
                    Me.SetUsePotentiometer(False, False)
                Else
                    Me.SetUsePotentiometer(True, False)
                End If

                int_value = ini.GetKeyInt("settings", "SHUTTER_MODE")
                If int_value = 0 Then
                    ' SHUTTER_MODE is the one setting applied with synchronise True, so with the
                    ' port open it is sent to the device at once.
                    Me.SetShutterMode(False, True)
                Else
                    Me.SetShutterMode(True, True)
                End If
            End If


            If success Then
                AddDiagText(vbCrLf & "loaded ok: " & i_file_path & vbCrLf)
                ' Raises DataChanged directly, without setting the flag that data_changed reports.
                RaiseEvent DataChanged(Me)

            Else
                AddDiagText(vbCrLf & "Error: Failed to load settings file. Not compatible?" & vbCrLf)
            End If
        Else
            AddDiagText(vbCrLf & "Error: settings file. does not exist at this path" & vbCrLf)
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Writes the cached values, not fresh device readings, because every getter is called with
    ''' False; call SyncFromDevice first to save what the device holds. A prior Connect is needed
    ''' because the file header uses lm_data's INI code and version. The product_code written here
    ''' is what ReadSettingsFromFile later compares.
    ''' </summary>
    Public Function WriteSettingsToFile(ByRef i_file_path As String) As Boolean
        Dim ini = New ClIniFileIo
        Dim success As Boolean = True
        Dim value_int As Int32
        ' Fails when no Connect has created lm_data or the file cannot be created.
        If lm_data Is Nothing OrElse Not ini.CreateFile(i_file_path, lm_data.ini_device_code, lm_data.ini_version) Then success = False

        If success Then
            ' save device details
            ini.AddChapter("product details")
            ini.AddKeyString("product_name", lm_data.device_name)
            ini.AddKeyString("product_code", lm_data.device_product_code)
            ini.AddKeyString("product_version", lm_data.device_product_ver)

            ' save current settings
            ini.AddChapter("settings")
            value_int = Me.GetContinuousCurrentLimitMa(False)
            ini.AddKeyInt("IOUT_MAX_CONT_MA", value_int)
            value_int = Me.GetPulseCurrentLimitMa(False)
            ini.AddKeyInt("IOUT_MAX_PULSE_MA", value_int)

            value_int = Me.GetVBufferMv(False)
            ini.AddKeyInt("VOUT_MV", value_int)

            value_int = Me.GetIoutContPct(False)
            ini.AddKeyInt("IOUT_CONT_PCT", value_int)
            value_int = Me.GetIoutPulsePct(False)
            ini.AddKeyInt("IOUT_PULSE_PCT", value_int)

            ' The enums are mapped to the 0/1 integers that ReadSettingsFromFile reads back, so a
            ' saved file reloads to the same modes. The two Boolean flags below are written as 0
            ' or 1 the same way.
            Select Case Me.GetWorkingMode(False)
                Case eWorkingMode.cont
                    value_int = 0
                Case eWorkingMode.pulse
                    value_int = 1
            End Select
            ini.AddKeyInt("PULSE_MODE_ON", value_int)

            Select Case Me.GetTriggerMode(False)
                Case eTriggerMode.FromEnable
                    value_int = 0
                Case eTriggerMode.FromCamExposure
                    value_int = 1
            End Select
            ini.AddKeyInt("TRIGGER_FROM_CAM", value_int)

            value_int = Me.GetPulseDurationUs(False)
            ini.AddKeyInt("PULSE_DURATION_US", value_int)
            value_int = Me.GetCooldownDurationUs(False)
            ini.AddKeyInt("COOLDOWN_TIME_US", value_int)
            value_int = Me.GetPrePulseDelayUs(False)
            ini.AddKeyInt("PULSE_DELAY_US", value_int)

            If Not Me.GetUsePotentiometer(False) Then
                value_int = 0
            ElseIf Me.GetUsePotentiometer(False) = True Then
                value_int = 1
            End If
            ini.AddKeyInt("USE_POTMETER", value_int)

            If Not Me.GetShutterMode(False) Then
                value_int = 0
            ElseIf Me.GetShutterMode(False) = True Then
                value_int = 1
            End If
            ini.AddKeyInt("SHUTTER_MODE", value_int)
        End If

        ' The file is finished only when creating it succeeded.
        If success Then ini.FinishCreateFile()

        If Not success Then
            AddDiagText(vbCrLf & "Error: Failed to write settings file." & vbCrLf)
        End If

        If success Then
            AddDiagText(vbCrLf & "Saved ok: " & i_file_path & vbCrLf)
        End If

        Return success
    End Function

#End Region

#Region "diagnostics management"

    ''' <summary>
    ''' to be called by dll functions
    ''' </summary>
    ''' <param name="i_text"></param>
    ''' <remarks></remarks>
    Friend Sub AddDiagText(ByRef i_text As String, Optional ByVal i_diags_level As enum_diags_level = enum_diags_level.standard)
        If m_diags_text_buffer Is Nothing Then m_diags_text_buffer = ""

        SyncLock m_diags_lock
            ' At diags level standard (1), a call at level low (2) returns here, while one at
            ' level high (0) is appended.
            If m_diags_level < i_diags_level Then Return

            m_diags_text_buffer = m_diags_text_buffer & i_text
        End SyncLock

        ' The 1 ms sleep gives the diags thread a chance to run between messages.
        Threading.Thread.Sleep(1)
    End Sub

    ''' <summary>
    ''' runs in the diags thread - calls the 
    ''' HandleAddDiagsText delegate for the gui
    ''' </summary>
    ''' <remarks></remarks>
    Sub UpdateDiags()
        Dim length_to_show As Int32
        If m_diags_text_buffer Is Nothing Then m_diags_text_buffer = ""
        If HandleAddDiagsText Is Nothing Then
            m_diags_text_buffer = ""
            Exit Sub

        Else
            ' gui functions registered for diags updates
            m_thread_diags_running = True
            While Not m_end_thread_diags
                Threading.Thread.Sleep(10)
                SyncLock m_diags_lock
                    ' only process the amount of text that is 
                    ' now in the buffer
                    length_to_show = m_diags_text_buffer.Length

                    If length_to_show > 0 Then
                        HandleAddDiagsText(m_diags_text_buffer.Substring(0, length_to_show))
                        If length_to_show < m_diags_text_buffer.Length Then
                            m_diags_text_buffer = m_diags_text_buffer.Substring(length_to_show)
                        Else
                            m_diags_text_buffer = ""
                        End If
                    End If

                End SyncLock
            End While
            m_thread_diags_running = False
        End If

    End Sub

    ''' <summary>
    ''' Drops undelivered text, then asks the GUI to clear what it already shows if a clear handler
    ''' is registered.
    ''' </summary>
    Friend Sub ClearDiagsText()
        m_diags_text_buffer = ""
        If HandleClearDiagsText Is Nothing Then
            Exit Sub
        End If
        HandleClearDiagsText()
    End Sub

#End Region

#Region "Lightning function"

    ''' <summary>
    ''' searches for the attached lightning
    ''' </summary>
    ''' <remarks></remarks>
    Public Function DetectType() As TypeLightning
        Dim read_result As Int32 = 0
        Dim returned_txt As String = ""

        ' The probe is print followed by a CR, and the replies are matched against product names
        ' below.
        Dim status_command As String = "print" + vbCr
        Threading.Thread.Sleep(100)

        m_comm_port.DiscardInBuffer()

        For retry As Int32 = 1 To 5
            Try
                m_comm_port.Write(status_command)
                Threading.Thread.Sleep(50)
            Catch exTimeoutException As TimeoutException
                AddDiagText(vbCrLf & "Write timeout" & vbCrLf)
            End Try

            read_result = ReceiveMessage(returned_txt, 50)
            ' Keeps reading further replies in this round until a read brings in no bytes.
            While read_result > 0
                ' Order matters: "Lightning mini 10" is a prefix of "Lightning mini 10-2", so
                ' testing it first would report a 10-2 as LM10. The > 0 test needs at least one
                ' character before the name. For the reply "DEV: Lightning 12F" IndexOf gives 5
                ' and L12F is returned, but a reply starting with the name at index 0 does not
                ' match.
                If returned_txt.IndexOf("Lightning mini 10-2") > 0 Then Return TypeLightning.LM10_2
                If returned_txt.IndexOf("Lightning mini 10") > 0 Then Return TypeLightning.LM10
                If returned_txt.IndexOf("Lightning 12F") > 0 Then Return TypeLightning.L12F
                If returned_txt.IndexOf("Lightning 20") > 0 Then Return TypeLightning.L20
                If returned_txt.IndexOf("DEV:") > 0 Then
                    AddDiagText(vbCrLf & "Error: unknown device type: " & returned_txt & vbCrLf)
                    Return TypeLightning.unknown
                End If
                read_result = ReceiveMessage(returned_txt, 50)
            End While
        Next

        If read_result > 0 Then
            AddDiagText(vbCrLf & "Error: unknown device type: " & returned_txt & vbCrLf)
        End If

        Return TypeLightning.none
    End Function

    ''' <summary>
    ''' Reads incoming characters until a CR or LF is received
    ''' Returns -1 if not connected
    ''' Returns the number of bytes read from com port if successful
    ''' </summary>
    ''' <param name="o_message"></param>
    ''' <param name="i_timeout"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReceiveMessage(ByRef o_message As String, ByVal i_timeout As Int32) As Int32
        Dim raw_bytes() As Byte
        Dim cvt_string As String
        Dim pc_to_lm_echo_string As String
        Dim cl_timeout As New cl_timeout_timer

        Dim bytes_read As Int32 = 0
        Dim read_success As Boolean
        raw_bytes = New [Byte](1) {}
        pc_to_lm_echo_string = ""
        read_success = False

        If Not m_comm_port.IsOpen Then
            Return bytes_read
        End If

        o_message = ""
        cl_timeout.StartMs(i_timeout)

        While Not cl_timeout.Timeout
            raw_bytes = New [Byte](3) {}
            Try
                ' With the 1 ms ReadTimeout, an empty input throws here, and the Catch path sleeps
                ' 1 ms before the next try.
                m_comm_port.Read(raw_bytes, 0, 1)
                read_success = True
            Catch ex As Exception
                read_success = False
            End Try
            If read_success Then
                bytes_read = bytes_read + 1
                ' GetChars converts all four buffer bytes, but only the first character, the byte
                ' just read, is used; the other three bytes stay zero.
                cvt_string = New String(System.Text.Encoding.ASCII.GetChars(raw_bytes))
                If cvt_string.Substring(0, 1) = vbLf Then
                ElseIf cvt_string.Substring(0, 1) = vbCr Then
                    If pc_to_lm_echo_string.Length > 0 Then
                        Return bytes_read
                    End If
                Else
                    o_message = o_message & cvt_string.Substring(0, 1)
                End If
            Else
                Threading.Thread.Sleep(1)
            End If
        End While

        Return bytes_read
    End Function

    ''' <summary>
    ''' Function to return the text desription associated with this lightning variant
    ''' </summary>
    Public Function GetProductDescription() As String
        Return lm_data.device_name
    End Function

    Public Function GetProductVersionText() As String
        Return lm_data.device_product_ver
    End Function

    Public Function GetDeviceStatus() As String
        Return lm_data.device_status
    End Function

    ''' <summary>
    ''' Pulls status and settings from the device into the cache, and returns True when the protocol
    ''' returns 1.
    ''' </summary>
    Public Function SyncFromDevice() As Boolean
        Return RetreiveAllData(True)
    End Function

    Public Function SyncToDevice() As Boolean
        Dim accepted_sends As Int32 = 0

        ' Each setter returns 1 only when the port is open and the protocol accepted the command.
        ' The running total counts accepted sends, at most 10 here; True means at least one.
        accepted_sends = accepted_sends + Me.SetIoutContPct(lm_data.cont_current_pct, True)
        accepted_sends = accepted_sends + Me.SetIoutPulsePct(lm_data.pulse_current_pct, True)

        accepted_sends = accepted_sends + Me.SetPrePulseDelayUs(lm_data.pre_pulse_delay_us, True)
        accepted_sends = accepted_sends + Me.SetPulseDurationUs(lm_data.pulse_duration_us, True)
        accepted_sends = accepted_sends + Me.SetCooldownDurationUs(lm_data.cooldown_duration_us, True)
        accepted_sends = accepted_sends + Me.SetContinuousCurrentLimitMa(lm_data.max_cont_current_ma, True)
        accepted_sends = accepted_sends + Me.SetPulseCurrentLimitMa(lm_data.max_pulse_current_ma, True)
        accepted_sends = accepted_sends + Me.SetVBufferMv(lm_data.output_voltage_mv, True)

        If lm_data.pulse_mode_on = 0 Then
            accepted_sends = accepted_sends + Me.SetWorkingMode(eWorkingMode.cont, True)
        Else
            accepted_sends = accepted_sends + Me.SetWorkingMode(eWorkingMode.pulse, True)
        End If

        If lm_data.trigger_from_cam = 0 Then
            accepted_sends = accepted_sends + Me.SetTriggerMode(eTriggerMode.FromEnable, True)
        Else
            accepted_sends = accepted_sends + Me.SetTriggerMode(eTriggerMode.FromCamExposure, True)
        End If

        If lm_data.use_pot = 0 Then
            accepted_sends = accepted_sends + Me.SetUsePotentiometer(False, True)
        Else
            accepted_sends = accepted_sends + Me.SetUsePotentiometer(True, True)
        End If

        ' With the port open and only the two percentage commands accepted, the total is 2 and
        ' True is returned; if every command is refused, 0 gives False.
        Return accepted_sends > 0
    End Function

    ''' <summary>
    ''' True when the device answered; False when it did not or no device is connected.
    ''' </summary>
    Public Function RestoreFactoryDefaults() As Boolean
        If Not m_comm_port.IsOpen Then Return False
        ' Needs m_protocol, which only a successful Connect creates.
        Return m_protocol.SendCommand_RestoreFactorySettings() = 1
    End Function

    ''' <summary>
    ''' i_also_settings is passed on to the protocol. The getters below call the protocol themselves
    ''' with True instead of going through this method.
    ''' </summary>
    Public Function RetreiveAllData(ByVal i_also_settings As Boolean) As Boolean
        If Not m_comm_port.IsOpen Then Return False
        Return m_protocol.SendCommand_RetreiveAllData(i_also_settings) = 1
    End Function

    ''' <summary>
    ''' The getters share one pattern. With synchronise True and the port open, they ask the
    ''' protocol for all data including settings, ignore whether that worked, and return the cached
    ''' value. With the port closed they return 0, or a fixed default in the enum and Boolean
    ''' getters, without reading the cache; with False they return the cache with no device traffic.
    ''' </summary>
    Public Function GetContinuousCurrentLimitMa(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.max_cont_current_ma
    End Function

    ''' <summary>
    ''' The setters share one pattern: the cache is updated first, even with the port closed. The
    ''' result is 1 only when the port is open, synchronise is True and the protocol returns 1. With
    ''' synchronise False the function ends without a Return, so the Byte result is its default 0.
    ''' </summary>
    Public Function SetContinuousCurrentLimitMa(ByVal i_current_limit_ma As Int32, _
                                                ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.max_cont_current_ma = i_current_limit_ma

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetContinuousCurrentLimitMa(i_current_limit_ma) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetPulseCurrentLimitMa(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.max_pulse_current_ma
    End Function

    Public Function SetPulseCurrentLimitMa(ByVal i_current_limit_ma As Int32, _
                                           ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.max_pulse_current_ma = i_current_limit_ma

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetPulseCurrentLimitMa(i_current_limit_ma) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetVBufferMv(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.output_voltage_mv
    End Function

    Public Function SetVBufferMv(ByVal i_voltage_mv As Int32, _
                                 ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.output_voltage_mv = i_voltage_mv

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetVBufferMv(i_voltage_mv) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetIoutContPct(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.cont_current_pct
    End Function

    Public Function SetIoutContPct(ByVal i_out_pct As Int32, _
                                 ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.cont_current_pct = i_out_pct

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetIoutContPct(i_out_pct) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetIoutPulsePct(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.pulse_current_pct
    End Function

    Public Function SetIoutPulsePct(ByVal i_out_pct As Int32, _
                                 ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.pulse_current_pct = i_out_pct

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetIoutPulsePct(i_out_pct) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetWorkingMode(ByVal i_synchronise_to_device As Boolean) As eWorkingMode
        If i_synchronise_to_device Then
            ' With the port closed and synchronise True, pulse is reported without looking at the
            ' cache.
            If Not m_comm_port.IsOpen Then Return eWorkingMode.pulse

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        If lm_data.pulse_mode_on <> 0 Then
            Return eWorkingMode.pulse
        End If

        Return eWorkingMode.cont
    End Function

    ''' <summary>
    ''' cont is stored as 0 and any other mode as 1, and that stored 0/1 is the value sent to the
    ''' device.
    ''' </summary>
    Public Function SetWorkingMode(ByVal i_mode As eWorkingMode, ByVal i_synchronise_to_device As Boolean) As Byte
        If i_mode = eWorkingMode.cont Then
            lm_data.pulse_mode_on = 0
        Else
            lm_data.pulse_mode_on = 1
        End If

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetPulsemode(lm_data.pulse_mode_on) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetTriggerMode(ByVal i_synchronise_to_device As Boolean) As eTriggerMode
        If i_synchronise_to_device Then
            ' A closed port gives FromEnable here, whatever the cache holds.
            If Not m_comm_port.IsOpen Then Return eTriggerMode.FromEnable

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        If lm_data.trigger_from_cam <> 0 Then
            Return eTriggerMode.FromCamExposure
        End If

        Return eTriggerMode.FromEnable
    End Function

    Public Function SetTriggerMode(ByVal i_mode As eTriggerMode, _
                                   ByVal i_synchronise_to_device As Boolean) As Byte
        If i_mode = eTriggerMode.FromEnable Then
            lm_data.trigger_from_cam = 0
        Else
            lm_data.trigger_from_cam = 1
        End If

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetTriggerMode(lm_data.trigger_from_cam) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetPulseDurationUs(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.pulse_duration_us
    End Function

    Public Function SetPulseDurationUs(ByVal i_duration_us As Int32, _
                                       ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.pulse_duration_us = i_duration_us

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetPulseDurationUs(i_duration_us) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetCooldownDurationUs(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.cooldown_duration_us
    End Function

    Public Function SetCooldownDurationUs(ByVal i_duration_us As Int32, _
                                        ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.cooldown_duration_us = i_duration_us

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetCooldownDurationUs(i_duration_us) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetPrePulseDelayUs(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        Return lm_data.pre_pulse_delay_us
    End Function

    Public Function SetPrePulseDelayUs(ByVal i_duration_us As Int32, _
                                       ByVal i_synchronise_to_device As Boolean) As Byte
        lm_data.pre_pulse_delay_us = i_duration_us

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetPrePulseDelayUs(i_duration_us) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function


    Public Function GetUsePotentiometer(ByVal i_synchronise_to_device As Boolean) As Boolean
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return False

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        If lm_data.use_pot <> 0 Then
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' True and False are stored and sent as 1 and 0.
    ''' </summary>
    Public Function SetUsePotentiometer(ByVal i_use_pot As Boolean, _
                                        ByVal i_synchronise_to_device As Boolean) As Byte
        If i_use_pot Then
            lm_data.use_pot = 1
        Else
            lm_data.use_pot = 0
        End If

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetUsePotentiometer(lm_data.use_pot) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetShutterMode(ByVal i_synchronise_to_device As Boolean) As Boolean
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return False

            m_protocol.SendCommand_RetreiveAllData(True)
        End If

        If lm_data.shutter_mode_on <> 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Not called by SyncToDevice, whereas ReadSettingsFromFile calls it with synchronise True.
    ''' </summary>
    Public Function SetShutterMode(ByVal i_mode As Boolean, _
                                   ByVal i_synchronise_to_device As Boolean) As Byte
        If i_mode Then
            lm_data.shutter_mode_on = 1
        Else
            lm_data.shutter_mode_on = 0
        End If

        If Not m_comm_port.IsOpen Then Return 0

        If i_synchronise_to_device Then
            If m_protocol.SendCommand_SetShutterMode(lm_data.shutter_mode_on) = 1 Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' ' dont need to communiate with the device
        End If

    End Function

    Public Function GetMaxLampVoltageMv(ByVal i_synchronise_to_device As Boolean) As Int32
        If i_synchronise_to_device Then
            If Not m_comm_port.IsOpen Then Return 0

            ' The device reports the minimum pulse voltage in answer to a pulse current setting,
            ' not to PRINT, so the stored pulse current is sent again unchanged.
            m_protocol.SendCommand_SetIoutPulsePct(lm_data.pulse_current_pct)
        End If

        ' With synchronise False, the last cached value is returned with no device traffic.
        Return lm_data.max_lamp_voltage_mv
    End Function

#End Region

#Region "Readonly properties"

    ''' <summary>
    ''' Reflects only the port, so it is True after OpenComPort even before a device has been
    ''' detected.
    ''' </summary>
    Public ReadOnly Property connected() As Boolean
        Get
            Return m_comm_port.IsOpen
        End Get
    End Property

    Public ReadOnly Property device_type() As TypeLightning
        Get
            Return m_product_type
        End Get
    End Property

    ''' <summary>
    ''' Read-and-clear: the first read after a protocol DataChanged returns True, and later reads
    ''' return False until another event arrives. Two readers polling it each see only some of the
    ''' changes.
    ''' </summary>
    Public ReadOnly Property data_changed() As Boolean
        Get
            If mDataChanged = True Then
                mDataChanged = False
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property options() As cl_lightning_capabilities
        Get
            ' Needs lm_data, so it can only be read after Connect.
            Return lm_data.options
        End Get
    End Property

    Public Property diags_level() As enum_diags_level
        Get
            Return m_diags_level
        End Get
        Set(ByVal value As enum_diags_level)
            ' Takes effect from the next AddDiagText call, and text already in the buffer is still
            ' delivered.
            m_diags_level = value
        End Set
    End Property

    Public ReadOnly Property version As String
        Get
            Return dll_version_text
        End Get
    End Property

#End Region

End Class
