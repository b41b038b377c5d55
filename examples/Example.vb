' The calls that lmctrl and IniFileIo offer their clients, in one short run:
' bash run.sh example (against the simulated devices from stubs/).
Imports IniFileIo
Imports lm_ctrl

Module Example
    Sub Main()
        Dim lm As New Cl_Lightning_Ctrl
        lm.RegisterHandlerAddDiagsText(AddressOf PrintDiags)

        Dim port As String = lm.DetectAndConnect()
        ' An empty port string is taken as no device found, and then only the sleep and ShutDown
        ' below run.
        If port <> "" Then
            Console.WriteLine("port: " & port & ", type: " & lm.device_type.ToString())
            Console.WriteLine("device: " & lm.GetProductDescription() & " V" & lm.GetProductVersionText() & ", status: " & lm.GetDeviceStatus())
            Console.WriteLine("read with sync: max pulse current " & lm.GetPulseCurrentLimitMa(True) & " mA, buffer " & _
                              lm.GetVBufferMv(True) & " mV, pulse " & lm.GetPulseDurationUs(True) & " us")

            Dim settings_file As String = IO.Path.Combine(IO.Path.GetTempPath(), "lightning_settings.ini")
            lm.WriteSettingsToFile(settings_file)
            Dim ini As New ClIniFileIo
            ' OpenFile without product or version only checks that the file exists and keeps its
            ' path, so the product the file was written for can be read before checking it.
            ini.OpenFile(settings_file)
            Dim product As String = ini.GetKeyString("Ini file details", "product")
            ' Both checks reuse the file: a failed check still leaves the path set, so the reads
            ' below still use settings_file; True needs the file's ini version to be 1.0.0.
            Console.WriteLine("file of product " & product & " opens as " & product & " 1.0.0: " & ini.OpenFile(settings_file, product, "1.0.0") & _
                              ", as another product: " & ini.OpenFile(settings_file, "other", "1.0.0"))
            Console.WriteLine("product_name " & ini.GetKeyString("product details", "product_name") & _
                              ", IOUT_MAX_PULSE_MA " & ini.GetKeyInt("settings", "IOUT_MAX_PULSE_MA") & _
                              ", VOUT_MV " & ini.GetKeyNumeric("settings", "VOUT_MV") & _
                              ", section settings exists: " & ini.SectionExists("settings", True))

            Dim values_file As String = IO.Path.Combine(IO.Path.GetTempPath(), "example_values.ini")
            ' CreateFile writes the Ini file details section first, so the product and version
            ' check on the reopen below can pass.
            ini.CreateFile(values_file, "example", "1.0.0")
            ini.AddChapter("values")
            ini.AddKeyString("mask", "1F")
            ini.AddKeyString("enabled", "True")
            ' The writer must be closed before reading, as the values may not be on disk until
            ' then.
            ini.FinishCreateFile()
            ini.OpenFile(values_file, "example", "1.0.0")
            Console.WriteLine("mask 1F is " & ini.GetHexValue("values", "mask") & ", enabled is " & ini.GetKeyBool("values", "enabled"))

            lm.Disconnect()
        End If
        ' lets the diagnostics thread print what is left, then ends it
        Threading.Thread.Sleep(100)
        lm.ShutDown()
    End Sub

    Sub PrintDiags(ByRef i_text As String)
        Console.Write(i_text)
    End Sub
End Module
