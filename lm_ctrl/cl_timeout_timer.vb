''' <summary>
''' Measures a deadline and elapsed time from DateTime.Now ticks. StartMs must run first, because
''' both other methods compare against the values it stores.
''' </summary>
Public Class cl_timeout_timer
    Dim timeout_time As Long
    Dim start_time As Long

    Sub StartMs(ByVal i_time_ms As Long)
        start_time = System.DateTime.Now.Ticks
        timeout_time = start_time + (i_time_ms * TimeSpan.TicksPerMillisecond)
    End Sub

    Function Timeout() As Boolean
        Return System.DateTime.Now.Ticks >= timeout_time
    End Function

    Function Elapsed() As Integer
        Return (System.DateTime.Now.Ticks - start_time) / TimeSpan.TicksPerMillisecond
    End Function

End Class
