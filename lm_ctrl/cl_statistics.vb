''' <summary>
''' Tracks the minimum, maximum and a running average of integer samples. The average is a plain
''' mean up to avg_samples samples. After that, each new sample moves it by 1/avg_samples of the
''' difference.
''' </summary>
Public Class cl_statistics
    Public avg_samples As Integer = 100
    Private nr_samples As Integer = 0
    Public m_average As Double = 0
    Public m_min As Integer = 0
    Public m_max As Integer = 0

    Sub reset()
        nr_samples = 0
        m_average = 0
        m_min = 0
        m_max = 0
    End Sub

    Sub AddSample(ByVal i_sample As Integer)
        If i_sample < m_min Then m_min = i_sample
        If i_sample > m_max Then m_max = i_sample
        If nr_samples < avg_samples Then nr_samples += 1
        m_average = (m_average * (nr_samples - 1) + i_sample) / nr_samples
    End Sub

    ReadOnly Property min() As Integer
        Get
            Return m_min
        End Get
    End Property

    ReadOnly Property max() As Integer
        Get
            Return m_max
        End Get
    End Property

    ReadOnly Property average() As Double
        Get
            ' Rounds to two decimals: 3.14159 gives Int(314.659)/100 = 3.14.
            Return Int(m_average * 100 + 0.5) / 100
        End Get
    End Property

End Class
