' Stand-in for the lamp drivers on this machine's serial ports: serves simulated devices until its
' standard input closes (or Ctrl+C), then removes their /dev links.
' Usage: lmsim [--pot <knob %>] [<model>[=<version>] ...]
' Models: mini10, mini10-2, 12F, 20, none (a port that never answers); default one of the first four.
Module Program
    Sub Main(ByVal args() As String)
        Dim knob As Integer = 50
        Dim specs As New List(Of String)
        For i As Integer = 0 To args.Length - 1
            If args(i) = "--pot" Then
                i += 1
                knob = CInt(args(i))
            Else
                specs.Add(args(i))
            End If
        Next
        If specs.Count = 0 Then specs.AddRange({"mini10", "mini10-2", "12F", "20"})

        Dim devices As New List(Of SimulatedDevice)
        Dim stop_all = Sub()
                           For Each device As SimulatedDevice In devices
                               device.Dispose()
                           Next
                       End Sub
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               stop_all()
                                               Environment.Exit(0)
                                           End Sub
        For Each spec As String In specs
            Dim parts() As String = spec.Split("="c)
            Dim device As New SimulatedDevice(parts(0), If(parts.Length > 1, parts(1), "1.0"))
            device.Knob = knob
            devices.Add(device)
            Console.WriteLine(device.PortName & ": " & If(device.Model = "", "(no device)", device.Model & " V" & device.Version))
        Next
        Console.WriteLine("ready")
        Do While Console.In.ReadLine() IsNot Nothing
        Loop
        stop_all()
    End Sub
End Module
