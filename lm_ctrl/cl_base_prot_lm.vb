''' <summary>
''' Runs a line-based text protocol over the serial port taken from the Cl_Lightning_Ctrl passed in,
''' and gives subclasses the hooks for device commands. A background thread started by the
''' constructor builds CR-terminated lines and hands each one to the overridable HandleMessage and
''' then to the wait slots, whose patterns decide which callers wake. A caller claims a slot with
''' its expected reply text, sends with PostCommand, blocks in WaitReply and then calls Release on
''' the slot. The patterns must be in place before the command goes out, or a fast reply passes
''' unseen. The SendCommand_ methods are defaults that subclasses replace.
''' </summary>
Public Class cl_base_prot_lm
    Public Event DataChanged(ByVal sender As Object)
    Protected lm_data As cl_lm_data
    Protected device_options As cl_lightning_capabilities

    Protected my_base As Cl_Lightning_Ctrl

    Private m_comm_port As IO.Ports.SerialPort
    ''' <summary>
    ''' The reader thread sets this when it enters its loop and clears it when it leaves;
    ''' PostCommand waits for it and Close polls it.
    ''' </summary>
    Public m_handle_incoming_running As Boolean = False
    Public m_request_close_comm As Boolean = False
    Dim Thread_HandleIncoming As System.Threading.Thread

    Private Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Private Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short
    Private Declare Function timeGetTime Lib "winmm.dll" () As Integer
    Private Declare Function timeBeginPeriod Lib "winmm.dll" (ByVal uPeriod As Integer) As Integer
    Private Declare Function timeEndPeriod Lib "winmm.dll" (ByVal uPeriod As Integer) As Integer

    ''' <summary>
    ''' One reply slot holds a list of expected reply patterns, an event that is set once every
    ''' pattern has been seen, and a timer for the wait. The occupied flag is read and set under a
    ''' lock on the slot itself.
    ''' </summary>
    Public Class ClWaitItem
        Public wait_event As System.Threading.AutoResetEvent = New System.Threading.AutoResetEvent(False)
        Public occupied As Boolean
        Public timer As cl_timeout_timer = New cl_timeout_timer
        Public wait_text As Collections.ArrayList = New Collections.ArrayList ' of strings
        Public Sub AddReplyText(ByVal i_text As String)
            wait_text.Add(i_text)
        End Sub
        Public Sub Release()
            wait_text.Clear()
            occupied = False
        End Sub
        ''' <summary>
        ''' Tries the reply against each pending pattern as a prefix, where '*' in the pattern
        ''' matches any single character. The first matching pattern is removed, and once none
        ''' remain the event is set and True is returned. For example, pattern "T*=" matches
        ''' "T5=200" but not "T5".
        ''' </summary>
        Public Function MatchWaitString(ByVal i_reply As String) As Boolean
            ' A slot that waits for nothing, such as a free one, is not signalled.
            If wait_text.Count = 0 Then Return False
            Dim i As Integer
            For i = 0 To wait_text.Count - 1
                Dim tmp_str As String = CType(wait_text(i), String)

                ' A reply shorter than the pattern cannot match it.
                Dim is_match As Boolean = i_reply.Length >= tmp_str.Length

                Dim j As Integer
                If is_match Then
                    For j = 0 To tmp_str.Length - 1
                        If (tmp_str.Substring(j, 1) <> i_reply.Substring(j, 1)) Then
                            If Not (tmp_str.Substring(j, 1) = "*") Then
                                is_match = False
                                Exit For
                            End If
                        End If
                    Next
                End If

                If (is_match = True) Then
                    If wait_text.Count > 0 Then
                        wait_text.RemoveAt(i)
                    End If
                    Exit For
                End If
            Next

            ' Only one pattern is removed per reply, so two identical patterns need two matching
            ' lines.
            If wait_text.Count = 0 Then
                wait_event.Set()
                Return True
            End If

            Return False
        End Function
    End Class

    Private Const MaxWaitItems As Integer = 50
    ''' <summary>
    ''' Slots run from 0 to MaxWaitItems, so there are 51 in all; the constructor creates each one
    ''' once and they are reused.
    ''' </summary>
    Friend m_wait_item(MaxWaitItems) As ClWaitItem
    ''' <summary>
    ''' Reply time allowed for each expected pattern; WaitReply multiplies it by the number of
    ''' patterns.
    ''' </summary>
    Friend m_reply_timeout As Integer = 100 'ms

    Public Sub New(ByRef i_my_base As Cl_Lightning_Ctrl, ByRef i_lm_data As cl_lm_data)
        my_base = i_my_base
        lm_data = i_lm_data

        ' PostCommand may later swap this field for a freshly opened port, and the reader thread
        ' reads through the same field.
        m_comm_port = my_base.m_comm_port

        Dim i As Integer
        For i = 0 To MaxWaitItems      '0-50 => 51 times
            m_wait_item(i) = New ClWaitItem
            m_wait_item(i).occupied = False
        Next

        ' The reader is a background thread, so it does not keep the process alive, and it runs at
        ' the highest priority.
        Thread_HandleIncoming = New System.Threading.Thread(AddressOf HandleIncoming)
        Thread_HandleIncoming.IsBackground = True
        Thread_HandleIncoming.Name = "VHPcomms handle incoming"
        Thread_HandleIncoming.Priority = Threading.ThreadPriority.Highest
        Thread_HandleIncoming.Start()
    End Sub

    ''' <summary>
    ''' RaiseEvent only works inside the declaring class, so this Friend wrapper lets subclasses
    ''' fire DataChanged.
    ''' </summary>
    Friend Sub RaiseEventDataChanged()
        RaiseEvent DataChanged(Me)
    End Sub

    ''' <summary>
    ''' Asks the reader loop to stop and gives it about 500 ms to notice, then aborts the thread
    ''' regardless. The loop only checks the request between reads, so a blocking Read delays it.
    ''' </summary>
    Public Sub Close()
        m_request_close_comm = True
        Dim i As Integer
        For i = 1 To 500
            If m_handle_incoming_running = False Then Exit For
            System.Threading.Thread.Sleep(1)
        Next
        Thread_HandleIncoming.Abort()
    End Sub

    ''' <summary>
    ''' Reads one byte at a time, so a line ends as soon as its CR arrives; LF is dropped and every
    ''' other byte is appended.
    ''' </summary>
    Public Sub HandleIncoming()
        Dim sb_msg As System.Text.StringBuilder = New System.Text.StringBuilder("", 100)
        Dim b(3) As Byte

        Dim tmp_str As String
        Dim msg As String
        Dim bSuccess As Boolean

        ' PostCommand blocks until this startup delay has passed and the running flag is set.
        System.Threading.Thread.Sleep(100)

        m_handle_incoming_running = True
        Do Until m_request_close_comm = True
            Try
                ' A failed read, such as a read timeout, is not fatal: the loop sleeps 1 ms,
                ' checks the close request and tries again.
                m_comm_port.Read(b, 0, 1)
                bSuccess = True
            Catch ex As Exception
                bSuccess = False
            End Try

            If bSuccess Then
                ' All four buffer bytes are decoded, but only the first character, the byte just
                ' read, is used.
                tmp_str = System.Text.Encoding.ASCII.GetChars(b)
                If (tmp_str.Substring(0, 1) = vbLf) Then
                ElseIf (tmp_str.Substring(0, 1) = vbCr) Then
                    msg = sb_msg.ToString
                    ' HandleMessage runs before the waiters are notified, so a caller woken by
                    ' this line sees whatever the subclass parsed from it. An empty line still
                    ' reaches HandleMessage but not the waiters.
                    HandleMessage(msg)
                    NotifyReplyWaiters(msg)
                    sb_msg = New System.Text.StringBuilder("", 100)
                Else
                    sb_msg.Append(tmp_str.Substring(0, 1))
                End If
            Else
                System.Threading.Thread.Sleep(1)
            End If
        Loop
        m_handle_incoming_running = False
    End Sub

    ''' <summary>
    ''' Parses 2*i_nr_banks hex digits, most significant byte first, with the last byte landing at
    ''' index 0: "0A1B" with 2 banks gives o_data(1)=&amp;H0A and o_data(0)=&amp;H1B. A wrong length
    ''' returns False and leaves o_data untouched; a bad digit returns False after the earlier bytes
    ''' have been written.
    ''' </summary>
    Friend Function DecodeHexDataToByteArray(ByVal i_msg As String, ByRef o_data() As Byte, ByVal i_nr_banks As Integer) As Boolean
        If Not (i_msg.Length = 2 * i_nr_banks) Then Return False
        For i = i_nr_banks - 1 To 0 Step -1
            Try
                ' VB's implicit string-to-number conversion reads the &H prefix as hex.
                o_data(i) = "&H" & i_msg.Substring(0, 2)
            Catch ex As Exception
                Return False
            End Try
            i_msg = i_msg.Substring(2)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Converts exactly i_expected_digits hex digits; on any other length o_data keeps its value
    ''' and nothing reports it.
    ''' </summary>
    Friend Sub DecodeHexDataToInt(ByVal i_msg As String, ByRef o_data As Integer, ByVal i_expected_digits As Integer)
        If Not (i_msg.Length = i_expected_digits) Then Return
        o_data = "&H" & i_msg.Substring(0, i_expected_digits)
    End Sub

    ''' <summary>
    ''' Reverses DecodeHexDataToByteArray: each byte is prepended, so index 0 ends up rightmost, and
    ''' bytes below &amp;H10 get a leading zero. For example, {&amp;H1B, &amp;H0A} gives "0A1B".
    ''' </summary>
    Friend Function FromByteArrayToHexString(ByRef i_data() As Byte, ByVal i_nr_banks As Integer) As String
        Dim hex_string As String = ""
        'display numers in hex, most significant 1st in string
        For i = 0 To i_nr_banks - 1
            hex_string = Hex(i_data(i)) & hex_string
            If i_data(i) < &H10 Then hex_string = "0" & hex_string
        Next
        Return hex_string
    End Function

    ''' <summary>
    ''' Left-pads with zeros, so 255 with 4 chars gives "00FF"; if the hex text is already longer,
    ''' the negative count makes New String throw.
    ''' </summary>
    Friend Function FromIntToHexString(ByVal i_data As Integer, ByVal i_nr_output_chars As Integer) As String
        Dim hex_string As String = Hex(i_data)
        hex_string = New String("0"c, i_nr_output_chars - hex_string.Length) & hex_string
        Return hex_string
    End Function

    Public Function ClaimWaitHandle(ByRef o_wait_item As ClWaitItem, ByVal i_wait_text As String) As Boolean
        Dim success As Boolean = ClaimWaitHandle(o_wait_item)
        If Not success Then Return False
        o_wait_item.AddReplyText(i_wait_text)
        Return success
    End Function

    ''' <summary>
    ''' Takes the first free slot, locking each slot while it tests the flag. When all are occupied
    ''' it sleeps 1 ms and rescans, so it blocks until some holder calls Release.
    ''' </summary>
    Public Function ClaimWaitHandle(ByRef o_wait_item As ClWaitItem) As Boolean
        Do While True
            Dim i As Integer
            For i = 0 To MaxWaitItems
                SyncLock m_wait_item(i)
                    If Not m_wait_item(i).occupied Then
                        m_wait_item(i).occupied = True
                        o_wait_item = m_wait_item(i)
                        Return True
                    End If
                End SyncLock
            Next
            System.Threading.Thread.Sleep(1)
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Waits m_reply_timeout times the number of patterns, so 3 patterns give 300 ms, and records
    ''' the elapsed time in my_base.stats either way. The slot is not released here.
    ''' </summary>
    Public Function WaitReply(ByRef handle As ClWaitItem) As Boolean
        Dim msg As String = Nothing
        Dim timeout_ms As Integer = m_reply_timeout * handle.wait_text.Count
        handle.timer.StartMs(timeout_ms)

        Dim i As Integer
        Dim rval As Boolean = handle.wait_event.WaitOne(timeout_ms, False)
        my_base.stats.AddSample(handle.timer.Elapsed())
        If rval = True Then
        Else
            ' The lock keeps the reader thread from removing patterns while the missing ones are
            ' listed.
            SyncLock (handle)
                If (handle.wait_text.Count > 0) Then
                    msg = "WaitReply timeout (" & handle.timer.Elapsed().ToString & "ms) waiting for: "
                    For i = 0 To handle.wait_text.Count - 1
                        If Not (i = 0) Then msg = msg & ", "
                        msg = msg & CStr(handle.wait_text(i))
                    Next
                End If
            End SyncLock

            my_base.AddDiagText(msg + vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
        End If

        Return rval
    End Function

    ''' <summary>
    ''' Each slot is offered the line under its own lock, so one line can satisfy patterns in
    ''' several slots.
    ''' </summary>
    Public Sub NotifyReplyWaiters(ByVal i_reply As String)
        If i_reply = "" Then Return
        Dim i As Integer
        For i = 0 To m_wait_item.Length - 1
            SyncLock (m_wait_item(i))
                m_wait_item(i).MatchWaitString(i_reply)
            End SyncLock
        Next
    End Sub

    Public Overridable Sub HandleMessage(ByVal i_msg As String)
    End Sub

    Private m_mutex_post_command As Object = New Object()
    ''' <summary>
    ''' Waits until the reader is running, then writes the command plus CR under a lock so
    ''' concurrent commands cannot interleave. Returns False only after three failed writes.
    ''' </summary>
    Public Function PostCommand(ByVal i_command As String) As Boolean
        Do While m_handle_incoming_running = False
            System.Threading.Thread.Sleep(10)
        Loop
        SyncLock (m_mutex_post_command)
            my_base.AddDiagText("post cmd: " + i_command + vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.low)
            Dim cmd_to_write As String = i_command + vbCr

            Dim i As Integer
            Dim bReply As Boolean
            Do
                Try
                    m_comm_port.Write(cmd_to_write)
                    bReply = True
                Catch ex As Exception
                    bReply = False
                End Try
                i += 1

                ' After a failed write the port is rebuilt with the same settings and the old one
                ' is closed and disposed. The new one is opened after 100 ms; if opening fails,
                ' the next write fails too.
                If bReply = False Then
                    Dim replacement_comm_port As IO.Ports.SerialPort
                    replacement_comm_port = New IO.Ports.SerialPort
                    replacement_comm_port.PortName = m_comm_port.PortName
                    replacement_comm_port.BaudRate = m_comm_port.BaudRate
                    replacement_comm_port.DataBits = m_comm_port.DataBits
                    replacement_comm_port.Parity = m_comm_port.Parity
                    replacement_comm_port.StopBits = m_comm_port.StopBits
                    replacement_comm_port.ReadTimeout = m_comm_port.ReadTimeout
                    replacement_comm_port.WriteTimeout = m_comm_port.WriteTimeout

                    Try
                        m_comm_port.Close()
                    Catch ex As Exception
                    End Try
                    m_comm_port.Dispose()

                    System.Threading.Thread.Sleep(100)
                    m_comm_port = replacement_comm_port
                    Try
                        m_comm_port.Open()
                    Catch ex As Exception
                    End Try
                End If
            Loop While bReply = False And i < 3
            Return bReply
        End SyncLock
    End Function

    ''' <summary>
    ''' These defaults return 0, the value of an Integer function that has no Return.
    ''' </summary>
    Public Overridable Function SendCommand_RestoreFactorySettings() As Integer
    End Function
    ''' <summary>
    ''' Resets use_pot and trigger_from_cam to 0 in the shared lm_data.
    ''' </summary>
    Public Overridable Function SendCommand_RetreiveAllData(ByVal i_also_settings As Boolean) As Integer
        lm_data.use_pot = 0
        lm_data.trigger_from_cam = 0
    End Function
    Public Overridable Function SendCommand_SetContinuousCurrentLimitMa(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetContinuousCurrentLimitMa: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetPulseCurrentLimitMa(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetPulseCurrentLimitMa: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetVBufferMv(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetVBufferMv: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetIoutContPct(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetIoutContPct: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetIoutPulsePct(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetIoutPulsePct: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetPulsemode(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetPulsemode: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetTriggerMode(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetTriggerMode: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetPulseDurationUs(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetPulseDurationUs: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetPrePulseDelayUs(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetPrePulseDelayUs: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetCooldownDurationUs(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetCooldownDurationUs: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetShutterMode(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetShutterMode: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function
    Public Overridable Function SendCommand_SetUsePotentiometer(ByVal i_set_value As Integer) As Integer
        my_base.AddDiagText("SetUsePotentiometer: function not supported!" & vbCrLf, Cl_Lightning_Ctrl.enum_diags_level.standard)
    End Function

    Private mDataChanged As Boolean
End Class
