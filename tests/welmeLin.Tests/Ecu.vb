''' <summary>
''' The stand-in ECU on the address the program is pointed at, and the program's own way of
''' connecting to it: Engine › Find ECU.
''' </summary>
Public Module Ecu
    Public Stub As EcuStub.StandIn

    ''' <summary>Starts a fresh stand-in (a new memory), replacing any running one.</summary>
    Public Sub Start()
        ' The program's polling waits while the stand-in is swapped, so no request meets a closed port.
        Dim polling = App.MainForm IsNot Nothing AndAlso Not App.MainForm.IsDisposed
        If polling Then Ui(Sub() Main.Timer1.Enabled = False)
        If Stub IsNot Nothing Then Stub.Stop()
        Stub = New EcuStub.StandIn()
        Stub.Start(App.EcuAddress)
        If polling Then Ui(Sub() Main.Timer1.Enabled = True)
    End Sub

    ''' <summary>Takes the stand-in off the network.</summary>
    Public Sub [Stop]()
        If Stub IsNot Nothing Then Stub.Stop()
        Stub = Nothing
    End Sub

    ''' <summary>Clicks Find ECU and answers Networked; True when the program is then online.</summary>
    Public Function Connect() As Boolean
        App.Start()
        If Stub Is Nothing Then Start()
        App.Answers.Enqueue(welmeLin.myMsgBoxAnswer.Networked)
        Ui(Sub() Main.MenuFindEcu.PerformClick())
        Return Ui(Function() welmeLin.frmGlobal.ecuOnline)
    End Function

    ''' <summary>The requests received so far whose command byte (byte 2) is the one given.</summary>
    Public Function Sent(ByVal command As Byte) As List(Of Byte())
        Return Stub.Requests.Where(Function(r) r.Length > 2 AndAlso r(2) = command).ToList()
    End Function
End Module
