<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program through its own My.Application on one UI thread, runs test code on that
''' thread, and answers the modal dialogs it shows. The program keeps its default form instances
''' per thread, so every use of them goes through Ui.
''' </summary>
Public Module App
    Public Const EcuAddress As String = "127.0.0.2"
    Public MainForm As Form
    Public Messages As New List(Of String)
    Public Dialogs As New List(Of String)
    Public Errors As New List(Of Exception)
    ''' <summary>Answers for the next message boxes, in order; Button1 (OK, Yes, Networked) when empty.</summary>
    Public Answers As New Queue(Of welmeLin.myMsgBoxAnswer)
    ''' <summary>Handles any other modal dialog; returns False to let it be closed.</summary>
    Public OnDialog As Func(Of Form, Boolean)
    Private uiThread As Threading.Thread
    ''' <summary>A control of the UI thread through which work and answers reach that thread.</summary>
    Private pump As Control
    Private answerTimer As Threading.Timer

    Public Sub Start()
        If uiThread IsNot Nothing Then Return
        ' The start's own search is declined unless a test answers it: with no stand-in there, the
        ' refused request would leave an error on the program's socket for the next search.
        If Answers.Count = 0 Then Answers.Enqueue(welmeLin.myMsgBoxAnswer.No)
        ' Every search goes to the stand-in's loopback address, never to the code's own addresses.
        welmeLin.My.MySettings.Default("EcuAddress") = EcuAddress
        Dim ready As New Threading.ManualResetEvent(False)
        uiThread = New Threading.Thread(
            Sub()
                AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception)
                ' The test host's legacy exception policy would end this thread silently and leave
                ' Start waiting: a failure is kept for Start to report.
                Try
                    pump = New Control()
                    pump.CreateControl()
                    Dim handle = pump.Handle
                Catch ex As Exception
                    Errors.Add(ex)
                    pump = Nothing
                    Return
                Finally
                    ready.Set()
                End Try
                AddHandler Application.Idle, AddressOf CatchMainForm
                Try
                    welmeLin.My.MyProject.Application.Run(New String() {})
                Catch ex As Exception
                    Errors.Add(ex)
                End Try
                pump.Dispose()
            End Sub)
        uiThread.SetApartmentState(Threading.ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        Dim started = ready.WaitOne(60000) AndAlso pump IsNot Nothing
        If Not started Then uiThread = Nothing
        Assert.True(started, "the UI thread did not start: " & String.Join(" / ", Errors))
        answerTimer = New Threading.Timer(AddressOf AnswerDialogs, Nothing, 200, 200)
        Dim deadline = DateTime.Now.AddSeconds(60)
        While (MainForm Is Nothing OrElse Not MainForm.Visible) AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(50)
        End While
        Assert.True(MainForm IsNot Nothing AndAlso MainForm.Visible, "frmMain did not open")
        ' Shown ends the start by enabling the polling timer.
        While Not Ui(Function() Main.Timer1.Enabled) AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>Ends the running program, if any, and starts it again.</summary>
    Public Sub Restart()
        [Stop]()
        Start()
    End Sub

    ''' <summary>Closes frmMain as a user would and waits until the program has ended.</summary>
    Public Sub [Stop]()
        If uiThread Is Nothing Then Return
        ' Polling stops first, so no lost-connection question meets the close.
        If Not MainForm.IsDisposed Then Ui(Sub() Main.Timer1.Enabled = False)
        If Not MainForm.IsDisposed Then MainForm.BeginInvoke(New Action(Sub() MainForm.Close()))
        Assert.True(uiThread.Join(60000), "the program did not end")
        ' Fonts the program left to the finalizer go now, while nothing draws (see test.runsettings).
        GC.Collect()
        GC.WaitForPendingFinalizers()
        answerTimer.Dispose()
        ' The process would end here, which frees the program's UDP ports.
        welmeLin.frmEthernet.sendingUdpClient.Close()
        welmeLin.frmEthernet.receivingUdpClient.Close()
        welmeLin.frmGlobal.ecuOnline = False
        uiThread = Nothing
        MainForm = Nothing
    End Sub

    Private Sub CatchMainForm(ByVal sender As Object, ByVal e As EventArgs)
        If MainForm Is Nothing Then MainForm = Application.OpenForms.OfType(Of welmeLin.frmMain)().FirstOrDefault()
    End Sub

    ''' <summary>Runs code on the UI thread and returns its result.</summary>
    Public Function Ui(Of T)(ByVal work As Func(Of T)) As T
        If Not pump.InvokeRequired Then Return work()
        Return CType(Wait(pump.BeginInvoke(work)), T)
    End Function

    Public Sub Ui(ByVal work As Action)
        If Not pump.InvokeRequired Then work() Else Wait(pump.BeginInvoke(work))
    End Sub

    ''' <summary>The result of work sent to the UI thread; a stuck program fails the test instead of hanging it.</summary>
    Private Function Wait(ByVal work As IAsyncResult) As Object
        If Not work.AsyncWaitHandle.WaitOne(120000) Then
            Throw New TimeoutException("The UI thread did not finish in 2 minutes (running: " & uiThread.IsAlive & "; last message: " & Messages.LastOrDefault() & "; last dialog: " & Dialogs.LastOrDefault() & "; errors: " & String.Join(" / ", Errors.Select(Function(e) e.Message)) & ")")
        End If
        Return pump.EndInvoke(work)
    End Function

    ''' <summary>The program's default instance of frmMain on the UI thread.</summary>
    Public ReadOnly Property Main As welmeLin.frmMain
        Get
            Return CType(MainForm, welmeLin.frmMain)
        End Get
    End Property

    Private Sub AnswerDialogs(ByVal state As Object)
        Try
            pump.BeginInvoke(New Action(AddressOf AnswerOpenDialogs))
        Catch
        End Try
    End Sub

    Private Sub AnswerOpenDialogs()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Mono's MessageBox form (MsgBox) is answered like the modal dialogs.
            If Not f.Visible OrElse Not (f.Modal OrElse f.GetType().Name = "MessageBoxForm") Then Continue For
            Dim box = TryCast(f, welmeLin.frmMsg)
            If box IsNot Nothing Then
                Messages.Add(box.myMessageString)
                Dim answer = If(Answers.Count > 0, Answers.Dequeue(), welmeLin.myMsgBoxAnswer.Yes)
                Select Case answer
                    Case welmeLin.myMsgBoxAnswer.Yes, welmeLin.myMsgBoxAnswer.Networked
                        box.Button1.PerformClick()
                    Case welmeLin.myMsgBoxAnswer.Cancel
                        box.Button3.PerformClick()
                    Case welmeLin.myMsgBoxAnswer.Direct
                        box.Button2.PerformClick()
                    Case Else
                        If box.myMessageType = welmeLin.myMsgBoxType.FindEcu Then box.Button3.PerformClick() Else box.Button2.PerformClick()
                End Select
            ElseIf OnDialog Is Nothing OrElse Not OnDialog(f) Then
                Dialogs.Add(f.Name)
                f.Close()
            End If
        Next
    End Sub
End Module
