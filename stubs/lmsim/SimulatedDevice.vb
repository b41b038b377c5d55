' Stand-in for a Lightning lamp driver (no device here): one simulated device, served on a
' pseudo-terminal in raw mode that is linked as /dev/ttyUSB<n>, so that the serial port code of
' lm_ctrl talks to it as to a real port. It speaks the text protocol that
' Cl_Lightning_Ctrl.DetectType and the protocol classes expect:
'  - commands end in CR (LF is ignored); each reply line ends in CR LF.
'  - PRINT, in any case: " <model>, ver= <version>", "SysStatus=<status>", KEY=value for each of
'    the model's variables, then an empty line.
'  - SETVAR <KEY> <value>: stores the value and echoes "KEY=value". A value outside the range is
'    stored at the limit and echoed with "(=min)" or "(=max)" appended.
'  - setting IOUT_PULSE_PCT first answers "min pulse voltage will be: <volts>", by this rule: the
'    buffer voltage less the drop of the pulse current over 0.5 ohm,
'    (VOUT_MV - IOUT_MAX_PULSE_MA * IOUT_PULSE_PCT / 100 * 0.5) / 1000 V, and at least 0.
'  - DEFAULTS: restores the model's defaults and answers "defaults restored".
'  - while USE_POTMETER is 1, the knob sets the current percentage of the working mode, and each
'    command is followed by "potmeter: <knob>%".
'  - anything else answers "unknown command".
' The model "none" serves a port on which nothing answers.
Imports System.Runtime.InteropServices

Public Class SimulatedDevice
    Implements IDisposable

    Public ReadOnly Model As String
    Public ReadOnly Version As String
    Public ReadOnly PortName As String
    Public Status As String = "ok"
    ''' <summary>
    ''' Position of the potentiometer knob in %.
    ''' </summary>
    Public Knob As Integer = 50

    ' name -> {min, max, default}, in the order PRINT lists them
    Private ReadOnly m_limits As New Specialized.OrderedDictionary
    Private ReadOnly m_values As New Dictionary(Of String, Integer)
    Private ReadOnly m_master As Integer
    Private ReadOnly m_slave As Integer
    Private ReadOnly m_thread As Threading.Thread
    Private m_stop As Boolean

    Public Sub New(ByVal i_model As String, Optional ByVal i_version As String = "1.0")
        Version = i_version
        Select Case i_model
            Case "mini10" : Model = "Lightning mini 10" : AddModelVariables(1000, 10000, 24000, True, False)
            Case "mini10-2" : Model = "Lightning mini 10-2" : AddModelVariables(1000, 10000, 24000, True, True)
            Case "12F" : Model = "Lightning 12F" : AddModelVariables(1500, 12000, 48000, False, True)
            Case "20" : Model = "Lightning 20" : AddModelVariables(2000, 20000, 48000, False, True)
            Case "none" : Model = ""
            Case Else : Throw New ArgumentException("unknown model: " & i_model)
        End Select
        RestoreDefaults()

        m_master = posix_openpt(O_RDWR Or O_NOCTTY)
        If m_master < 0 OrElse grantpt(m_master) <> 0 OrElse unlockpt(m_master) <> 0 Then
            Throw New IO.IOException("no pseudo-terminal")
        End If
        Dim slave_name As String = Marshal.PtrToStringAnsi(ptsname(m_master))
        ' Holding the slave open keeps the pty alive while the program closes and reopens it.
        m_slave = open(slave_name, O_RDWR Or O_NOCTTY)
        Dim termios(63) As Byte
        tcgetattr(m_slave, termios)
        cfmakeraw(termios)
        tcsetattr(m_slave, 0, termios)
        fcntl(m_master, F_SETFL, fcntl(m_master, F_GETFL, 0) Or O_NONBLOCK)

        Dim n As Integer = 0
        Do While symlink(slave_name, "/dev/ttyUSB" & n) <> 0
            n += 1
            If n > 255 Then Throw New IO.IOException("no free /dev/ttyUSB<n>")
        Loop
        PortName = "/dev/ttyUSB" & n

        m_thread = New Threading.Thread(AddressOf Serve)
        m_thread.IsBackground = True
        m_thread.Start()
    End Sub

    Private Sub AddModelVariables(ByVal i_max_cont_ma As Integer, ByVal i_max_pulse_ma As Integer, _
                                  ByVal i_max_mv As Integer, ByVal i_has_pot As Boolean, ByVal i_has_trig As Boolean)
        m_limits.Add("IOUT_MAX_CONT_MA", {0, i_max_cont_ma, i_max_cont_ma})
        m_limits.Add("IOUT_MAX_PULSE_MA", {0, i_max_pulse_ma, i_max_pulse_ma})
        m_limits.Add("VOUT_MV", {5000, i_max_mv, 12000})
        m_limits.Add("IOUT_CONT_PCT", {0, 100, 50})
        m_limits.Add("IOUT_PULSE_PCT", {0, 100, 100})
        m_limits.Add("PULSE_MODE_ON", {0, 1, 1})
        m_limits.Add("PULSE_DURATION_US", {1, 100000, 100})
        m_limits.Add("COOLDOWN_TIME_US", {0, 1000000, 10000})
        m_limits.Add("PULSE_DELAY_US", {0, 100000, 0})
        If i_has_pot Then m_limits.Add("USE_POTMETER", {0, 1, 0})
        m_limits.Add("SHUTTER_MODE", {0, 1, 0})
        If i_has_trig Then m_limits.Add("TRIG_FROM_CAM", {0, 1, 0})
    End Sub

    Private Sub RestoreDefaults()
        For Each name As String In m_limits.Keys
            m_values(name) = m_limits(name)(2)
        Next
    End Sub

    ''' <summary>
    ''' The stored value of a variable, as the device holds it.
    ''' </summary>
    Public Function Value(ByVal i_name As String) As Integer
        SyncLock m_values
            Return m_values(i_name)
        End SyncLock
    End Function

    Private Sub Serve()
        Dim buffer(255) As Byte
        Dim line As New Text.StringBuilder
        Do Until m_stop
            Dim count As Integer = read(m_master, buffer, New IntPtr(buffer.Length)).ToInt32()
            If count <= 0 Then
                Threading.Thread.Sleep(2)
                Continue Do
            End If
            For i As Integer = 0 To count - 1
                If buffer(i) = 13 Then
                    If Model <> "" Then HandleCommand(line.ToString())
                    line.Clear()
                ElseIf buffer(i) <> 10 Then
                    line.Append(ChrW(buffer(i)))
                End If
            Next
        Loop
    End Sub

    Private Sub HandleCommand(ByVal i_command As String)
        Dim words() As String = i_command.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return
        Dim reply As New Text.StringBuilder
        SyncLock m_values
            Select Case words(0).ToUpperInvariant()
                Case "PRINT"
                    reply.Append(" " & Model & ", ver= " & Version & vbCrLf)
                    reply.Append("SysStatus=" & Status & vbCrLf)
                    For Each name As String In m_limits.Keys
                        reply.Append(name & "=" & m_values(name) & vbCrLf)
                    Next
                    reply.Append(vbCrLf)
                Case "SETVAR"
                    Dim number As Integer
                    If words.Length = 3 AndAlso m_limits.Contains(words(1)) AndAlso Integer.TryParse(words(2), number) Then
                        reply.Append(SetVariable(words(1), number))
                    Else
                        reply.Append("unknown command" & vbCrLf)
                    End If
                Case "DEFAULTS"
                    RestoreDefaults()
                    reply.Append("defaults restored" & vbCrLf)
                Case Else
                    reply.Append("unknown command" & vbCrLf)
            End Select
            If m_values.ContainsKey("USE_POTMETER") AndAlso m_values("USE_POTMETER") = 1 Then
                m_values(If(m_values("PULSE_MODE_ON") = 0, "IOUT_CONT_PCT", "IOUT_PULSE_PCT")) = Knob
                reply.Append("potmeter: " & Knob & "%" & vbCrLf)
            End If
        End SyncLock
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(reply.ToString())
        write(m_master, bytes, New IntPtr(bytes.Length))
    End Sub

    Private Function SetVariable(ByVal i_name As String, ByVal i_value As Integer) As String
        Dim limit() As Integer = m_limits(i_name)
        Dim tag As String = ""
        If i_value < limit(0) Then
            i_value = limit(0)
            tag = "(=min)"
        ElseIf i_value > limit(1) Then
            i_value = limit(1)
            tag = "(=max)"
        End If
        m_values(i_name) = i_value
        SetVariable = ""
        If i_name = "IOUT_PULSE_PCT" Then
            Dim volts As Double = (m_values("VOUT_MV") - m_values("IOUT_MAX_PULSE_MA") * i_value / 100 * 0.5) / 1000
            SetVariable = "min pulse voltage will be: " & Math.Max(volts, 0).ToString(Globalization.CultureInfo.InvariantCulture) & vbCrLf
        End If
        SetVariable &= i_name & "=" & i_value & tag & vbCrLf
    End Function

    ''' <summary>
    ''' Stops serving, removes the /dev link and closes the pty.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_stop Then Return
        m_stop = True
        m_thread.Join()
        unlink(PortName)
        close(m_slave)
        close(m_master)
    End Sub

#Region "libc"
    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const O_NONBLOCK As Integer = &H800
    Private Const F_GETFL As Integer = 3
    Private Const F_SETFL As Integer = 4
    <DllImport("libc")> Private Shared Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function close(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function fcntl(ByVal fd As Integer, ByVal cmd As Integer, ByVal arg As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function tcgetattr(ByVal fd As Integer, ByVal termios() As Byte) As Integer
    End Function
    <DllImport("libc")> Private Shared Sub cfmakeraw(ByVal termios() As Byte)
    End Sub
    <DllImport("libc")> Private Shared Function tcsetattr(ByVal fd As Integer, ByVal actions As Integer, ByVal termios() As Byte) As Integer
    End Function
    <DllImport("libc")> Private Shared Function symlink(ByVal target As String, ByVal link As String) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlink(ByVal path As String) As Integer
    End Function
    <DllImport("libc")> Private Shared Function read(ByVal fd As Integer, ByVal buffer() As Byte, ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function write(ByVal fd As Integer, ByVal buffer() As Byte, ByVal count As IntPtr) As IntPtr
    End Function
#End Region
End Class
