''' <summary>
''' Holds one device's settings and identification strings as plain public fields with defaults,
''' plus a capabilities object.
''' </summary>
Public Class cl_lm_data
    Public pulse_mode_on As Integer = 1
    Public shutter_mode_on As Integer = 1
    Public cont_current_pct As Integer = 100
    Public pulse_current_pct As Integer = 100
    Public use_pot As Integer = 0
    Public max_cont_current_ma As Integer = 0
    Public max_pulse_current_ma As Integer = 0
    Public output_voltage_mv As Integer = 0
    Public pre_pulse_delay_us As Integer = 100
    Public pulse_duration_us As Integer = 5
    Public cooldown_duration_us As Integer = 10000
    Public max_lamp_voltage_mv As Integer = 0

    Public trigger_from_cam As Integer = 0


    'ini data
    Public ini_device_code As String = ""
    Public ini_version As String = ""

    Public device_name As String = ""
    Public device_product_code As String = ""
    Public device_product_ver As String = ""
    Public device_status As String = ""

    ''' <summary>
    ''' It is created with each instance, so every data object has its own capability flags.
    ''' </summary>
    Public options As cl_lightning_capabilities = New cl_lightning_capabilities
End Class
