''' <summary>
''' Flags for which optional features a device offers, with defaults.
''' </summary>
Public Class cl_lightning_capabilities
    Public has_shutter_mode As Boolean = True
    Public has_potentiometer As Boolean = False
    Public has_trigger_from_cam As Boolean = False
End Class
