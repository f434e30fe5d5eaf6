''' <summary>
''' The type codes of the digital outputs and inputs and of the crank wheel, chosen by name in the
''' program's own windows: the codes reach the stand-in, decide what the windows offer, and come
''' back with the next Find ECU.
''' </summary>
Public Class TypeCodeTests
    ''' <summary>
    ''' Tuning › Digital Outputs › On/Off Control: output #1 set to RPM with On 2500 and Off 2000
    ''' sends both unscaled, and the next Find ECU reads them back with no data error.
    ''' </summary>
    <Fact>
    Public Sub RpmOutputSendsAndReadsBackItsThresholds()
        Online()
        Ui(Sub()
               Main.menuOnOff.PerformClick()
               Dim combo = Find(Of welmeLin.MyComboBox)(OutputFrame())(0)
               Assert.Equal("Off", combo.Text)
               combo.SelectedIndex = combo.Items.IndexOf("RPM")
               TypeInto(Find(Of welmeLin.MyTextBox)(OutputFrame())(0), "2500")
               TypeInto(Find(Of welmeLin.MyTextBox)(OutputFrame())(1), "2000")
           End Sub)
        ' The digital arrays (command 0x21): output types from byte 13, values from byte 23.
        Dim block = Ecu.Sent(&H21).Last()
        Assert.Equal(New Byte() {welmeLin.frmGlobal.DIGITAL_OUTPUT_TYPE_RPM, &H9, &HC4, &H7, &HD0}, {block(13), block(23), block(24), block(25), block(26)})
        Dim dialogs = App.Dialogs.Count
        Assert.True(Ecu.Connect())
        Assert.Equal(dialogs, App.Dialogs.Count)
        Ui(Sub()
               Main.menuOnOff.PerformClick()
               Assert.Equal({"RPM", "2500", "2000"}, {Find(Of welmeLin.MyComboBox)(OutputFrame())(0).Text,
                                                      Find(Of welmeLin.MyTextBox)(OutputFrame())(0).Text, Find(Of welmeLin.MyTextBox)(OutputFrame())(1).Text})
               Forms.frmDigitalOutput.Close()
           End Sub)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Diagnostics › Output fires every digital output but one set as table PWM (PWM 1 enabled in
    ''' its window). The window weighs the types as it loads, so the program starts afresh.
    ''' </summary>
    <Fact>
    Public Sub OnlyATablePwmOutputCannotBeFired()
        App.Restart()
        Online()
        Dim enabled = Ui(Function()
                             Main.menuPwm1.PerformClick()
                             Find(Of CheckBox)(Main.frmPwmArray(0)).First(Function(c) c.Text = "Enable").Checked = True
                             Main.MenuOutputDiagnostics.PerformClick()
                             Dim fire = Forms.frmOutputDiagnostics.digitalOutputbutton.Select(Function(b) b.Enabled).ToArray()
                             Forms.frmOutputDiagnostics.Close()
                             Main.frmPwmArray(0).Close()
                             Return fire
                         End Function)
        Assert.Equal(welmeLin.frmGlobal.DIGITAL_OUTPUT_TYPE_TABLE_PWM, Ecu.Sent(&H21).Last()(13))
        Assert.Equal({False, True, True, True, True, True, True, True, True, True}, enabled)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Setup Engine's crank wheel and Tuning › Digital Inputs' input types are chosen by name, sent,
    ''' and shown again after a restart. An input the engine model gives the starter holds a fixed
    ''' code above the list: its box shows Starter alone and is locked.
    ''' </summary>
    <Fact>
    Public Sub WheelAndInputTypesShowTheirNamesAgain()
        Online()
        Ui(Sub()
               Main.MenuSetup.PerformClick()
               With Forms.frmSetup.TriggerTypeCombo
                   .SelectedIndex = .Items.IndexOf("36-1")
               End With
               Main.MenuDigitalInputs.PerformClick()
               With Find(Of welmeLin.MyComboBox)(InputFrame(1))(0)
                   .SelectedIndex = .Items.IndexOf("Frequency")
               End With
               ' The YFZ450 model's starter takes input #2.
               Forms.frmSetup.modelCombo.SelectedIndex = 1
               Forms.frmSetup.modelButton.PerformClick()
               Find(Of CheckBox)(Forms.frmYfz).First(Function(c) c.Text = "Enable Starter").Checked = True
               Forms.frmYfz.Close()
           End Sub)
        Assert.Equal(welmeLin.frmGlobal.CRANK_WHEEL_TYPE_36_1, Ecu.Sent(&H1E).Last()(6 + 10))
        Dim block = Ecu.Sent(&H21).Last()
        Assert.Equal(New Byte() {welmeLin.frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY, welmeLin.frmGlobal.DIGITAL_INPUT_TYPE_STARTER}, {block(6), block(7)})

        App.Restart()
        Assert.True(Ecu.Connect())
        Ui(Sub()
               Main.MenuSetup.PerformClick()
               Main.MenuDigitalInputs.PerformClick()
               Assert.Equal({"36-1", "Frequency", "Starter"}, {Forms.frmSetup.TriggerTypeCombo.Text,
                                                               Find(Of welmeLin.MyComboBox)(InputFrame(1))(0).Text, Find(Of welmeLin.MyComboBox)(InputFrame(2))(0).Text})
               Assert.False(InputFrame(2).Enabled)
               Forms.frmSetup.Close()
               Forms.frmDigitalInput.Close()
           End Sub)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Setup › Sensors: MAP type Kawasaki 1, chosen by name, takes its own calibration points and
    ''' sends them, with no unknown-type message.
    ''' </summary>
    <Fact>
    Public Sub MapTypeChosenByNameTakesItsCalibration()
        Online()
        Dim shownDialogs = App.Dialogs.Count
        Dim setupWrites = Ecu.Sent(&H1E).Count
        Ui(Sub()
               Main.MenuSetupSensors.PerformClick()
               Dim combo = Field(Of welmeLin.MyComboBox)(Forms.frmSensor, "mapCombo")
               combo.SelectedIndex = combo.Items.IndexOf("Kawasaki 1")
               Forms.frmSensor.Close()
           End Sub)
        Assert.Equal(shownDialogs, App.Dialogs.Count)
        Assert.Equal(setupWrites + 1, Ecu.Sent(&H1E).Count)
        Assert.Equal({7, CInt(CShort(welmeLin.frmGlobal.kpa2psi(1189))), CInt(CShort(welmeLin.frmGlobal.kpa2psi(11409)))},
                     Ui(Function() {CInt(welmeLin.frmGlobal.engineData.mapSensorType), CInt(welmeLin.frmGlobal.engineData.mapSensorLowerCal), CInt(welmeLin.frmGlobal.engineData.mapSensorUpperCal)}))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>The frame of digital output #1 in On/Off Control (use inside Ui).</summary>
    Private Shared Function OutputFrame() As welmeLin.MyFrameBox
        Return Find(Of welmeLin.MyFrameBox)(Forms.frmDigitalOutput).First(Function(f) f.Text.StartsWith("Digital Output #1 "))
    End Function

    ''' <summary>The frame of a digital input in Digital Inputs (use inside Ui).</summary>
    Private Shared Function InputFrame(ByVal number As Integer) As welmeLin.MyFrameBox
        Return Find(Of welmeLin.MyFrameBox)(Forms.frmDigitalInput).First(Function(f) f.Text.StartsWith("Digital Input #" & number & " "))
    End Function
End Class
