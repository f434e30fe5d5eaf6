''' <summary>
''' The tuning forms, opened as the program opens them: an edit changes engineData and
''' its write reaches the stand-in, whose answer to the program's own read gives the value back.
''' </summary>
Public Class TuningFormTests
    <Fact>
    Public Sub BatteryAndMapCompensationEditsAreSent()
        Online()
        Dim writes = Ecu.Sent(&H1F).Count
        Ui(Sub()
               ' The stand-in starts with every enable off, so each table is enabled first.
               Main.MenuAWBcomp.PerformClick()
               Find(Of CheckBox)(Forms.frmComp)(0).Checked = True
               EditCell(Find(Of welmeLin.MyOtherDataGridView)(Forms.frmComp)(0), 3, 0, "1.5")
               Main.openCompMap()
               Find(Of CheckBox)(Forms.frmCompMap)(0).Checked = True
               EditCell(Find(Of welmeLin.MyOtherDataGridView)(Forms.frmCompMap)(0), 5, 1, "12.5")
               ' No menu opens this window, and SetupAllWindows has no slot for it: it is closed again.
               Forms.frmCompMap.Close()
           End Sub)
        Assert.Equal(writes + 2, Ecu.Sent(&H1F).Count)
        Assert.Equal({150S, 125S}, Ui(Function()
                                          With welmeLin.frmGlobal.engineData
                                              .batteryFuelCompArray(3) = 0
                                              .mapCompFuelArray(5) = 0
                                              Assert.True(welmeLin.frmEthernet.ReadOther() And welmeLin.frmEthernet.ReadOtherTwo())
                                              Return {CShort(.batteryFuelCompArray(3)), .mapCompFuelArray(5)}
                                          End With
                                      End Function))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub AccelEditIsSent()
        Online()
        Dim writes = Ecu.Sent(&H57).Count
        Ui(Sub()
               Main.MenuAccelComp.PerformClick()
               Find(Of CheckBox)(Forms.frmAccel)(0).Checked = True
               ' Row 1: accel base (%).
               EditCell(Find(Of welmeLin.MyOtherDataGridView)(Forms.frmAccel)(0), 2, 1, "30")
           End Sub)
        Assert.Equal(writes + 1, Ecu.Sent(&H57).Count)
        Assert.Equal(300S, Ui(Function()
                                  welmeLin.frmGlobal.engineData.accelBaseArray(2) = 0
                                  Assert.True(welmeLin.frmEthernet.ReadAccel())
                                  Return welmeLin.frmGlobal.engineData.accelBaseArray(2)
                              End Function))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub FuelAngleEditIsSent()
        Online()
        Dim writes = Ecu.Sent(&H2D).Count
        Ui(Sub()
               Main.menuFuelAngle.PerformClick()
               EditCell(Find(Of welmeLin.MyOtherDataGridView)(Forms.frmFuelAngle)(0), 4, 0, "360")
           End Sub)
        Assert.Equal(writes + 1, Ecu.Sent(&H2D).Count)
        Assert.Equal(3600S, Ui(Function()
                                   welmeLin.frmGlobal.engineData.fuelAngleArray(4) = 0
                                   Assert.True(welmeLin.frmEthernet.ReadOther())
                                   Return welmeLin.frmGlobal.engineData.fuelAngleArray(4)
                               End Function))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub ChargeTimeEditIsSent()
        Online()
        Dim writes = Ecu.Sent(&H5C).Count
        Ui(Sub()
               Main.menuChargeTime.PerformClick()
               ' Row 2, column 3: the second voltage point at the third rpm point.
               EditCell(Find(Of welmeLin.MyOtherDataGridView)(Forms.frmChargeTime)(0), 3, 2, "4.5")
           End Sub)
        Assert.Equal(writes + 1, Ecu.Sent(&H5C).Count)
        Assert.Equal(CByte(90), Ui(Function()
                                       welmeLin.frmGlobal.engineData.chargeTimeValueArray(1, 2) = 0
                                       Assert.True(welmeLin.frmEthernet.ReadChargeTime())
                                       Return welmeLin.frmGlobal.engineData.chargeTimeValueArray(1, 2)
                                   End Function))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub LambdaTransportEditIsSent()
        Online()
        Dim writes = Ecu.Sent(&H25).Count
        Ui(Sub()
               ' As frmLambda's Configure button does: frmLambda itself cannot open yet, since
               ' LAMBDA_TEMP_TYPE_USER_1 has no value and its updateValues overruns.
               Forms.frmLambda2.Show()
               ' Box 6: the transport value of point 3.
               TypeInto(Find(Of welmeLin.MyTextBox)(Forms.frmLambda2)(6), "7")
           End Sub)
        Assert.Equal(writes + 1, Ecu.Sent(&H25).Count)
        Assert.Equal(7S, Ui(Function()
                                welmeLin.frmGlobal.engineData.lambdaTransportValue(2) = 0
                                Assert.True(welmeLin.frmEthernet.ReadOther())
                                Return welmeLin.frmGlobal.engineData.lambdaTransportValue(2)
                            End Function))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' frmSensor's MAF Calibrate (user-defined MAF), barometer Advanced (channel 1) and coolant
    ''' Calibrate (user thermistor, with no air sensor) dialogs, one after the other: each one's OK
    ''' sends its changed settings, the coolant's a table worked out from its three points.
    ''' </summary>
    <Fact>
    Public Sub SensorDialogsSendTheirSettings()
        Online()
        Dim mafWrites = Ecu.Sent(&H58).Count
        Dim setupWrites = Ecu.Sent(&H1E).Count
        Ui(Sub()
               With welmeLin.frmGlobal.engineData
                   .mafSensorChannel = 1
                   .mafSensorType = welmeLin.frmGlobal.MAF_SENSOR_TYPE_USER_DEFINED
                   .barometerChannel = 1
                   .barometerType = 1
                   .airTempSensorType = 0
                   .waterTempSensorType = 1
                   .waterTempSensorChannel = 1
               End With
               Main.MenuSetupSensors.PerformClick()
           End Sub)
        App.OnDialog = Function(f)
                           ' frmSensor2: air flow of point 1; frmSensor3: max rpm; frmSensor1: ohms at
                           ' 0, 20 and 80 °C. Then OK.
                           If TypeOf f Is welmeLin.frmSensor1 Then
                               Dim ohms = Find(Of welmeLin.MyTextBox)(f)
                               ohms(0).Text = "9400"
                               ohms(1).Text = "3500"
                               ohms(2).Text = "330"
                           Else
                               Find(Of welmeLin.MyTextBox)(f)(If(TypeOf f Is welmeLin.frmSensor2, 16, 1)).Text = "40"
                           End If
                           Find(Of Button)(f)(0).PerformClick()
                           Return True
                       End Function
        Try
            Ui(Sub() Find(Of Button)(Find(Of welmeLin.MyFrameBox)(Forms.frmSensor).First(Function(b) b.Text = "MAF")).First(Function(b) b.Text = "Calibrate").PerformClick())
            Ui(Sub() Find(Of Button)(Forms.frmSensor).First(Function(b) b.Text = "Advanced").PerformClick())
            Ui(Sub() Field(Of Button)(Forms.frmSensor, "waterButton").PerformClick())
        Finally
            App.OnDialog = Nothing
        End Try
        Assert.True(Ui(Function() Main.Enabled), "a dialog left the program disabled")
        Assert.Equal(mafWrites + 1, Ecu.Sent(&H58).Count)
        Assert.Equal(setupWrites + 2, Ecu.Sent(&H1E).Count)
        ' Table 1, the coolant's: the entries at counts 1 and 254 differ.
        Dim table = Ecu.Sent(&H34).Last()
        Assert.Equal(1, CInt(table(6)))
        Assert.NotEqual(table.Skip(9).Take(2), table.Skip(515).Take(2))
        Assert.Equal({2000, 40}, Ui(Function()
                                        With welmeLin.frmGlobal.engineData
                                            .mafSensorGramsPerSecCal(0) = 0
                                            .barometerRpmMax = 0
                                            Assert.True(welmeLin.frmEthernet.readMaf() And welmeLin.frmEthernet.ReadOther())
                                            Return {CInt(.mafSensorGramsPerSecCal(0)), CInt(.barometerRpmMax)}
                                        End With
                                    End Function))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' A threshold stored for a MAF or frequency channel is shown in the channel's units: Launch
    ''' Control's arm value, Idle Air Control's disable value and PWM 1's advanced arm value.
    ''' </summary>
    <Fact>
    Public Sub ChannelThresholdsShowInTheirChannelsUnits()
        App.Start()
        Dim shown = Ui(Function()
                           With welmeLin.frmGlobal.engineData
                               .lcArmChannel = welmeLin.frmGlobal.LC_CHANNEL_MAF
                               .lcArmValue = 1234
                               .iacDisableChannel = welmeLin.frmGlobal.IAC_DISABLE_CHANNEL_FREQ_1
                               .iacDisableValue = 1000
                               .pwm(0).armChannel = welmeLin.frmGlobal.PWM_ARM_START_TYPE_FREQ_1
                               .pwm(0).armValue = 1000
                           End With
                           Main.menuLaunchControl.PerformClick()
                           Main.MenuIac.PerformClick()
                           Main.menuPwm1.PerformClick()
                           Dim texts = {Field(Of welmeLin.MyTextBox())(Forms.frmLaunchControl, "channelValueText")(0).Text,
                                        Field(Of welmeLin.MyTextBox)(Forms.frmIac, "disableTextBox").Text,
                                        Field(Of welmeLin.MyTextBox())(Main.frmPwmArray(0), "advancedText")(0).Text}
                           Forms.frmLaunchControl.Close()
                           Forms.frmIac.Close()
                           Main.frmPwmArray(0).Close()
                           With welmeLin.frmGlobal.engineData
                               .lcArmChannel = welmeLin.frmGlobal.LC_CHANNEL_DIGITAL_INPUT_1
                               .iacDisableChannel = welmeLin.frmGlobal.IAC_DISABLE_CHANNEL_NONE
                               .pwm(0).armChannel = welmeLin.frmGlobal.PWM_ARM_START_TYPE_ALWAYS
                           End With
                           Return texts
                       End Function)
        Assert.Equal({"12.3", "200.0", "200.0"}, shown)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' The fuel factors window shows compFactors as it opens, and the real-time packet's value
    ''' (the stand-in sends factors of zero) once the next packet has been read.
    ''' </summary>
    <Fact>
    Public Sub FuelFactorsShowTheLiveCompFactors()
        Online()
        Dim row = Function()
                      Dim grid = Find(Of DataGridView)(Main.frmFuelFactors)(0)
                      Return grid(0, 0).Value & " " & grid(1, 0).Value
                  End Function
        Dim shown = Function() Ui(row)
        ' Read in the same call, before the polling timer can bring a packet.
        Assert.Equal("Air Temp 12.5 %", Ui(Function()
                                                welmeLin.frmGlobal.frmFuelFactorsIndex = 0
                                                welmeLin.frmGlobal.compFactors.airTempFuelComp = 125
                                                Main.MenuFuelFactors.PerformClick()
                                                Return row()
                                            End Function))
        Dim deadline = DateTime.Now.AddSeconds(5)
        While shown() <> "Air Temp 0.0 %" AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal("Air Temp 0.0 %", shown())
        Assert.Empty(App.Errors)
    End Sub
End Class

''' <summary>
''' Going online, finding the forms' own controls and using them as a user would.
''' </summary>
Friend Module FormHelp
    ''' <summary>The program's default form instances (use inside Ui).</summary>
    Public ReadOnly Property Forms As welmeLin.My.MyProject.MyForms
        Get
            Return welmeLin.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>A fresh stand-in, connected through Find ECU; earlier tests' errors are dropped.</summary>
    Public Sub Online()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        App.Errors.Clear()
    End Sub

    ''' <summary>The controls of one type inside a parent, in the order they were added.</summary>
    Public Function Find(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(Find(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Types text into a box and tabs away.</summary>
    Public Sub TypeInto(ByVal box As TextBox, ByVal text As String)
        Main.Activate()
        box.FindForm().Activate()
        Assert.True(box.Focus())
        box.Text = text
        Assert.True(box.Parent.SelectNextControl(box, True, True, True, True))
    End Sub

    ''' <summary>
    ''' Makes a window the active one, as a click into it would. Under Xvfb no window manager
    ''' activates a window, and Mono raises an MDI child's Activated only when another child was
    ''' the active one, so the click's Activated is raised here too.
    ''' </summary>
    Public Sub Activate(ByVal form As Form)
        form.Activate()
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form, {EventArgs.Empty})
    End Sub

    ''' <summary>A private control of a form, by its field name.</summary>
    Public Function Field(Of T)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), T)
    End Function

    ''' <summary>Types text into a grid cell and presses Enter; other selected cells stay selected.</summary>
    Public Sub EditCell(ByVal grid As DataGridView, ByVal col As Integer, ByVal row As Integer, ByVal text As String)
        grid.CurrentCell = grid(col, row)
        Assert.True(grid.BeginEdit(True))
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub
End Module
