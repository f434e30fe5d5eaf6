' A stand-in for the ECU device, not the device. It answers the program's own UDP protocol
' (module frmEthernet) on a loopback address, from what it is sent, so the program can be run
' and tested on this machine without the hardware.
'
' Console use: mono EcuStub.exe [address]    (default 127.0.0.2; runs until killed)
' Point the program at it with its EcuAddress setting (My.Settings) set to the same address.

''' <summary>
''' Runs the stand-in on the address given on the command line until the process is killed.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim address As String = If(args.Length > 0, args(0), "127.0.0.2")
        Dim ecu As New StandIn()
        ecu.Start(address)
        Console.WriteLine("ECU stand-in listening on " & address & ":54323")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
