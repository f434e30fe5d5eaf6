' Handles edits on the setup form. Each checkbox, combo box, radio button and text box handler
' copies its control's value into the shared frmGlobal.engineData record and sends it to the ECU
' through frmEthernet. Most handlers send only when the value differs from what is stored, usually
' with WriteSetupBlock; lambda, cylinder compensation, traction control, peak-and-hold and the
' fuel table have their own write calls. Most handlers return at once while setupFlag is set, so
' filling the controls from engineData does not send writes back. After a change, any visible
' dependent form is refreshed so it shows the new enables, ranges or tables.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Partial Public Class frmSetup
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Draws each tab's caption centred in its bounds, bold for the selected tab and regular for
	''' the others. WinForms raises DrawItem only when the tab control's DrawMode is owner-draw. A
	''' new Font and StringFormat are created on every paint and disposed at the end. Brushes.Black
	''' is a shared system brush, so it is not disposed.
	''' </summary>
	Private Sub SetupTabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles SetupTabControl.DrawItem
		Dim tabControl As System.Windows.Forms.TabControl
		Dim myFont As Font
		Dim myRectangle As Rectangle
		Dim mySf As New Drawing.StringFormat
		
		tabControl = CType(sender, TabControl)
		mySf.Alignment = Drawing.StringAlignment.Center
		mySf.LineAlignment = Drawing.StringAlignment.Center
		
		' e.Index picks the tab page being painted, so its own text is drawn rather than the
		' selected tab's text.
		Dim myTabName As String = tabControl.TabPages.Item(e.Index).Text
		myRectangle = New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
		If e.State = DrawItemState.Selected Then
			myFont = New Font(tabControl.Font, FontStyle.Bold)
			e.Graphics.DrawString(myTabName, myFont, Brushes.Black, myRectangle, mySf)
		Else
			myFont = New Font(tabControl.Font, FontStyle.Regular)
			e.Graphics.DrawString(myTabName, myFont, Brushes.Black, myRectangle, mySf)
		End If
		myFont.Dispose()
		mySf.Dispose()
		
	End Sub
	
	''' <summary>
	''' Shared handler for the fuel enable checkboxes. Slots 0 to 8 and FUEL_ENABLE_IDLE map to
	''' fixed engineData flags. Slots 9 and 10 are lambda and cylinder compensation. From slot 11
	''' on, the checkboxes follow the user array.
	''' </summary>
	Private Sub Fuel_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
		Dim newValue As Byte
		Dim index As Integer
		Dim i As Integer
		
		If setupFlag Then
			Return
		End If
		' These flags are copied unconditionally. WriteSetupBlock below sends them all at once, so
		' there is no per-flag change test here.
		frmGlobal.engineData.fuelEnable = CheckDisable(fuelEnableCheckBox(0).Checked)
        frmGlobal.engineData.fuelCompAirEnable = CheckDisable(fuelEnableCheckBox(1).Checked)
        frmGlobal.engineData.fuelCompWaterEnable = CheckDisable(fuelEnableCheckBox(2).Checked)
        frmGlobal.engineData.fuelCompMapEnable = CheckDisable(fuelEnableCheckBox(3).Checked)
        frmGlobal.engineData.fuelCompBaroEnable = CheckDisable(fuelEnableCheckBox(4).Checked)
        frmGlobal.engineData.fuelCompBatteryEnable = CheckDisable(fuelEnableCheckBox(5).Checked)
        frmGlobal.engineData.fuelCompStartingEnable = CheckDisable(fuelEnableCheckBox(6).Checked)
        frmGlobal.engineData.fuelCompAccelEnable = CheckDisable(fuelEnableCheckBox(7).Checked)
        frmGlobal.engineData.fuelCompDecelEnable = CheckDisable(fuelEnableCheckBox(8).Checked)
        frmGlobal.engineData.iacFuelCompEnable = CheckDisable(fuelEnableCheckBox(FUEL_ENABLE_IDLE).Checked)
        ' Lambda and cylinder compensation live in their own ECU blocks. They are compared first,
        ' so their dedicated write is sent only on a real change.
        newValue = CheckDisable(fuelEnableCheckBox(9).Checked)
        If (newValue <> frmGlobal.engineData.lambdaEnable) Then
            frmGlobal.engineData.lambdaEnable = newValue
            frmEthernet.WriteLambda()
        End If
        newValue = CheckDisable(fuelEnableCheckBox(10).Checked)
        If (newValue <> frmGlobal.engineData.cylinderCompFuelEnable) Then
            frmGlobal.engineData.cylinderCompFuelEnable = newValue
            frmEthernet.WriteCylinderComp()
        End If
		' Only user entries whose type is USER_TYPE_MODIFY_FUEL are read, each from checkbox 11
		' plus its user index. For example, user slot 2 of fuel type reads checkbox 13. Entries of
		' other types keep their enable value.
		For index = 0 To UBound(frmGlobal.engineData.user)
			If (frmGlobal.engineData.user(index).type = frmGlobal.USER_TYPE_MODIFY_FUEL) Then
			frmGlobal.engineData.user(index).enable = CheckDisable(fuelEnableCheckBox((11 + index)).Checked)
			End If
		Next 
		
		frmEthernet.WriteSetupBlock()
		
        ' After the setup block is sent, each open form that shows fuel enables re-reads them.
        ' Hidden forms are skipped because they load their state when they are opened.
        If frmCompMap.Visible Then frmCompMap.setupEnables()
        If frmComp.Visible Then frmComp.setupEnables()
        If frmMain.frmCompArray(0).Visible Then frmMain.frmCompArray(0).setupEnables()
        If frmMain.frmCompArray(1).Visible Then frmMain.frmCompArray(1).setupEnables()
		
        If frmAccel.Visible Then
			frmAccel.setupAccelEnables()
			frmAccel.setupDecelEnables()
		End If
        If frmComp.Visible Then frmComp.setupEnables()
        
        For i = 0 To UBound(frmMain.frmUserArray)
            If frmMain.frmUserArray(i).Visible Then frmMain.frmUserArray(i).setupEnables()
        Next i
        If frmMain.frmFuelGrid.Visible Then frmMain.frmFuelGrid.UpdateEnable()
        If frmLambda.Visible Then frmLambda.updateValues()
        If frmCylinderFuel.Visible Then frmCylinderFuel.loadData()
        If frmStart.Visible Then frmStart.loadData()
        If frmIac.Visible Then frmIac.loadData()
	End Sub
	
	''' <summary>
	''' Maps a checkbox state to the byte flag stored in engineData: True gives 1 and False gives 0.
	''' </summary>
	Private Function CheckDisable(ByVal flag As Boolean) As Byte
		
		If flag Then
			CheckDisable = 1
		Else
			CheckDisable = 0
		End If
		
	End Function
	
	''' <summary>
	''' Reverse of CheckDisable. Only the value 1 gives True, and any other byte gives False.
	''' </summary>
	Private Function EnableCheck(ByVal value As Byte) As Boolean
		
		If value = 1 Then
			EnableCheck = True
		Else
			EnableCheck = False
		End If
		
	End Function
	
	''' <summary>
	''' Stores the pulse-2 sync flag. When it changes, the setup block is sent and InitEngineTab
	''' rebuilds the engine tab, so controls that depend on the flag match it.
	''' </summary>
	Private Sub p2sCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
		Dim newValue As Byte
		
		If setupFlag Then
			Return
		End If
		
		newValue = CByte(p2sCheckBox.Checked)
		
		If newValue <> frmGlobal.engineData.pulse2SyncMinFlag Then
			
			frmGlobal.engineData.pulse2SyncMinFlag = newValue
			
			frmEthernet.WriteSetupBlock()
			
			InitEngineTab()
			
		End If
		
	End Sub
	
	''' <summary>
	''' Shared handler for the ignition enable checkboxes. Slots 0 to 3 are direct flags, slot 4 is
	''' cylinder ignition compensation, slot 5 is traction control, and from slot 6 on the
	''' checkboxes follow the user array.
	''' </summary>
	Private Sub Ignition_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
		Dim newValue As Byte
		Dim index As Integer
		If setupFlag Then
			Return
		End If
		
		frmGlobal.engineData.ignitionEnable = CheckDisable(ignitionEnableCheckBox(0).Checked)
        frmGlobal.engineData.ignitionCompAirEnable = CheckDisable(ignitionEnableCheckBox(1).Checked)
        frmGlobal.engineData.ignitionCompWaterEnable = CheckDisable(ignitionEnableCheckBox(2).Checked)
        frmGlobal.engineData.ignitionCompStartingEnable = CheckDisable(ignitionEnableCheckBox(3).Checked)
		newValue = CheckDisable(ignitionEnableCheckBox(4).Checked)
		
		If newValue <> frmGlobal.engineData.cylinderCompIgnitionEnable Then
		frmGlobal.engineData.cylinderCompIgnitionEnable = newValue
		frmEthernet.WriteCylinderComp()
		End If
		

		' Only user entries of USER_TYPE_MODIFY_IGNITION are read, from checkbox 6 plus the user
		' index. For example, user slot 3 reads checkbox 9.
		For index = 0 To UBound(frmGlobal.engineData.user)
			
			If frmGlobal.engineData.user(index).type = frmGlobal.USER_TYPE_MODIFY_IGNITION Then
				
			frmGlobal.engineData.user(index).enable = CheckDisable(ignitionEnableCheckBox((6 + index)).Checked)
			
			End If
			
		Next 
		
		frmEthernet.WriteSetupBlock()

        If frmCompMap.Visible Then frmCompMap.setupEnables()
        If frmComp.Visible Then frmComp.setupEnables()
        If frmMain.frmCompArray(2).Visible Then frmMain.frmCompArray(2).setupEnables()
        If frmMain.frmCompArray(3).Visible Then frmMain.frmCompArray(3).setupEnables()
		
        If frmAccel.Visible Then
			frmAccel.setupAccelEnables()
		End If
        If frmMain.frmIgnitionGrid.Visible Then
        frmMain.frmIgnitionGrid.UpdateEnable()
        End If

		' Traction control is handled after the setup block write and the form refreshes. It uses
		' its own WriteTractionControl call and is sent only when the flag actually changes.
		newValue = CheckDisable(ignitionEnableCheckBox(5).Checked)
		If (newValue <> frmGlobal.engineData.tcEnable) Then
			
			frmGlobal.engineData.tcEnable = newValue
			
			frmEthernet.WriteTractionControl()
			
			If frmTractionControl.Visible Then
				frmTractionControl.setupEnables()
			End If
			
		End If
		
        If frmCylinderIgnition.Visible Then frmCylinderIgnition.setupEnables()
        If frmStart.Visible Then frmStart.loadData()
    End Sub
	
	''' <summary>
	''' Shared LostFocus handler for the five charge-time boxes. Each box's Tag holds its index into
	''' chargeTimeArray, so one routine serves all of them.
	''' </summary>
	Private Sub chargeTimeText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles chargeTimeText5.LostFocus, chargeTimeText4.LostFocus, chargeTimeText3.LostFocus, chargeTimeText2.LostFocus, chargeTimeText1.LostFocus
		Dim myTextBox As MyTextBox
		Dim index As Integer
		Dim newValue As UInt16
		
		If setupFlag Then
			Return
		End If
		
		myTextBox = CType(sender, MyTextBox)
		index = CInt(myTextBox.Tag)
		' The displayed time is converted to ECU units before the compare, so a retyped value that
		' gives the same units sends nothing.
		newValue = frmGlobal.TimeToEcuUnits(Convert.ToSingle(myTextBox.SingleValue))
		
		If frmGlobal.engineData.chargeTimeArray(index) <> newValue Then
			frmGlobal.engineData.chargeTimeArray(index) = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub syncToothText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles syncToothText.LostFocus
        ' Convert.ToByte rounds the Single to the nearest whole number. Values outside 0 to 255
        ' raise an OverflowException.
        Dim newValue As Byte = Convert.ToByte(syncToothText.SingleValue)
		
		If frmGlobal.engineData.syncTooth <> newValue Then
			frmGlobal.engineData.syncTooth = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub MinOpenTimeText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MinOpenTimeText.LostFocus
        Dim newValue As UInt16 = frmGlobal.TimeToEcuUnits(Convert.ToSingle(MinOpenTimeText.SingleValue))

        If frmGlobal.engineData.minOpenTime <> newValue Then
			frmGlobal.engineData.minOpenTime = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub primeTextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles primeTextBox.LostFocus
        Dim newValue As UInt16 = frmGlobal.TimeToEcuUnits(Convert.ToSingle(primeTextBox.SingleValue))

        If frmGlobal.engineData.fuelPumpPrimeTime <> newValue Then
			frmGlobal.engineData.fuelPumpPrimeTime = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub FuelAngleText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles FuelAngleText.LostFocus
        ' The angle is converted to signed ECU units, so negative angles keep their sign in the
        ' Int16 field.
        Dim newValue As Int16 = frmGlobal.AngleToEcuUnits(Convert.ToSingle(FuelAngleText.SingleValue))

        If frmGlobal.engineData.fuelAngle <> newValue Then
			frmGlobal.engineData.fuelAngle = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub PeakCurrentText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles PeakCurrentText.LostFocus
        ' Peak current changes also redraw the open peak-and-hold graph, which plots this value.
        Dim newValue As UInt16 = frmGlobal.CurrentToEcuUnits(Convert.ToSingle(PeakCurrentText.SingleValue))

        If frmGlobal.engineData.peakCurrent <> newValue Then
            frmGlobal.engineData.peakCurrent = newValue
            frmEthernet.WriteSetupBlock()
            If frmPeakAndHold.Visible Then frmPeakAndHold.reDrawGraph()
        End If

	End Sub
	
	Private Sub HoldCurrentText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles HoldCurrentText.LostFocus
        Dim newValue As UInt16 = frmGlobal.CurrentToEcuUnits(Convert.ToSingle(HoldCurrentText.SingleValue))

        If (frmGlobal.engineData.holdCurrent <> newValue) Then
            frmGlobal.engineData.holdCurrent = newValue
            frmEthernet.WriteSetupBlock()
            If frmPeakAndHold.Visible Then frmPeakAndHold.reDrawGraph()
        End If
    End Sub
	
	
	''' <summary>
	''' Stores the cylinder-count selection as its combo index. EnableCylinders then updates the
	''' per-cylinder controls and setupSmartCoils recomputes the coil setup for the new count.
	''' </summary>
	Private Sub CylinderCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CylinderCombo.SelectedIndexChanged
		
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.numberOfCylindersType = CylinderCombo.SelectedIndex Then
			Return
		End If
		
		' The ECU stores the list position, not a cylinder count, so the combo's item order must
		' match the ECU's type codes.
		frmGlobal.engineData.numberOfCylindersType = CByte(CylinderCombo.SelectedIndex)
		
		frmEthernet.WriteSetupBlock()
		
		EnableCylinders()
		
		frmGlobal.setupSmartCoils()
		
	End Sub
	
	Private Sub FuelAngleCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FuelAngleCombo.SelectedIndexChanged
		
		If setupFlag Then
			Return
		End If
		
	End Sub
	
	''' <summary>
	''' Changing the ignition type affects cylinder availability, smart-coil setup and the
	''' random/2-sync option, so all three are refreshed after the write.
	''' </summary>
	Private Sub IgnitionTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IgnitionTypeCombo.SelectedIndexChanged
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.ignitionType = IgnitionTypeCombo.SelectedIndex Then
			Return
		End If
		
		frmGlobal.engineData.ignitionType = CByte(IgnitionTypeCombo.SelectedIndex)
		
		frmEthernet.WriteSetupBlock()
		
		EnableCylinders()
		
		frmGlobal.setupSmartCoils()
		
		enableRandom2Sync()
		
	End Sub
	
	''' <summary>
	''' UpdateEveryOther runs before EnableCylinders, so the every-other-rev option matches the new
	''' injection type before the cylinder controls are updated.
	''' </summary>
	Private Sub InjectionTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles InjectionTypeCombo.SelectedIndexChanged
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.injectionType = InjectionTypeCombo.SelectedIndex Then
			Return
		End If
		
		frmGlobal.engineData.injectionType = CByte(InjectionTypeCombo.SelectedIndex)
		
		frmEthernet.WriteSetupBlock()
		
		UpdateEveryOther()
		
		EnableCylinders()
		
		enableRandom2Sync()
		
	End Sub
	
	''' <summary>
	''' Changing the load type makes createLoadControlDefaults rebuild the load-dependent defaults.
	''' The table arrays are sent before the setup block, and the staged controls and any open
	''' table, lambda and compensation forms are then reloaded so they show the new load axis.
	''' </summary>
	Private Sub LoadControlCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LoadControlCombo.SelectedIndexChanged
		
		
		If (setupFlag) Then
			Return
		End If
		
		If (frmGlobal.engineData.loadType <> LoadControlCombo.SelectedIndex) Then
			
			frmGlobal.engineData.loadType = CByte(LoadControlCombo.SelectedIndex)
			
			frmGlobal.createLoadControlDefaults()
			
			frmEthernet.WriteTableArrays()
			
			frmEthernet.WriteSetupBlock()
			
			setupStaged()
			
			If (frmTables.Visible) Then
				frmTables.LoadData(0)
			End If
			
			If (frmLambda.Visible) Then
				frmLambda.updateValues()
			End If
			
			Dim i As Integer
			
			For i = 0 To UBound(frmMain.frmCompArray) Step 1
				If (frmMain.frmCompArray(i).Visible) Then
					frmMain.frmCompArray(i).updateFrame()
					frmMain.frmCompArray(i).UpdateText()
				End If
			Next i
		End If
	End Sub
	
	
	Private Sub TriggerFilterCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TriggerFilterCombo.SelectedIndexChanged
		
		
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.triggerFilterType = TriggerFilterCombo.SelectedIndex Then
			Return
		End If
		
		frmGlobal.engineData.triggerFilterType = CByte(TriggerFilterCombo.SelectedIndex)
		
		frmEthernet.WriteSetupBlock()
		
	End Sub
	
	''' <summary>
	''' Switching the open-time range first rescales the fuel table, using the old range index that
	''' is still stored in engineData. Only then is the new index stored and sent.
	''' </summary>
	Private Sub OpenTimeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OpenTimeCombo.SelectedIndexChanged
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.openTimeRangeType = OpenTimeCombo.SelectedIndex Then
			Return
		End If
		
		fixOpenTime(frmGlobal.engineData.openTimeRangeType, OpenTimeCombo.SelectedIndex)
		
		frmGlobal.engineData.openTimeRangeType = CByte(OpenTimeCombo.SelectedIndex)

        frmEthernet.WriteSetupBlock()
		
        frmMain.UpdateOpenWindows()
		
	End Sub
	
	''' <summary>
	''' Rescales every fuel table cell so the open time it stands for stays about the same under a
	''' new range. A cell's time is (raw + 1) / 256 × scale, where scale is (index + 1) × 4. The
	''' parameters are Objects, so with Option Strict Off the arithmetic is late-bound.
	''' </summary>
	Private Sub fixOpenTime(ByVal oldIndex As Object, ByVal newIndex As Object)
		Dim smallScale As Single
		Dim largeScale As Single
		Dim ratio As Single
		Dim temp As Single
		Dim newValue As Single
		Dim checkValue As Byte
		Dim row As Integer
		Dim col As Integer
		
		If oldIndex = newIndex Then
			Return
		End If
		
		' For example, going from index 0 to index 1 gives a small scale of 4 and a large scale of
		' 8. Each cell then moves to roughly half its raw value.
		smallScale = CSng((oldIndex + 1) * 4)
		largeScale = CSng((newIndex + 1) * 4)
		
		ratio = smallScale / largeScale
		
		frmGlobal.engineData.openTimeRangeType = CByte(newIndex)
		
		For row = 0 To UBound(frmGlobal.arrayData.fuel.raw, 1)
			For col = 0 To UBound(frmGlobal.arrayData.fuel.raw, 2)
				' Worked example for 0 to 1: raw 127 gives (128 / 256) × 4 = 2.0, and 2.0 × 256 /
				' 8 − 1 = 63. The reverse change takes raw 127 to 255.
				temp = CInt(frmGlobal.arrayData.fuel.raw(row, col) + 1) / 256 * smallScale
				newValue = CSng(temp * 256 / largeScale - 1)
				' A narrower range cannot hold the largest times, so results are clamped to 0 to
				' 255. For example, raw 200 going from index 1 to 0 computes 401 and is stored as
				' 255.
				If newValue > 255 Then
					newValue = 255
				End If
				If newValue < 0 Then
					newValue = 0
				End If
				checkValue = CByte(newValue)
				frmGlobal.arrayData.fuel.raw(row, col) = checkValue
			Next col
		Next row
		
		
		' The whole rescaled table, every column and row, is sent to the ECU in one call.
		frmEthernet.WriteFuelArray(0, UBound(frmGlobal.arrayData.fuel.raw, 2), 0, UBound(frmGlobal.arrayData.fuel.raw, 1))
		
		
	End Sub
	
	Private Sub SyncPulseCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SyncPulseCombo.SelectedIndexChanged
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.syncPulsesType = SyncPulseCombo.SelectedIndex Then
			Return
		End If
		
		frmGlobal.engineData.syncPulsesType = CByte(SyncPulseCombo.SelectedIndex)
		
		frmEthernet.WriteSetupBlock()
		
	End Sub
	
	''' <summary>
	''' Hides the sync pulse and sync tooth controls when the sync sensor is SYNC_SENSOR_NOT_USED.
	''' enablePeakAndPolarity and EnableCylinders run even when the selection did not change.
	''' </summary>
	Private Sub SyncSensorCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SyncSensorCombo.SelectedIndexChanged
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.syncSensorType = SyncSensorCombo.SelectedIndex Then
			
		Else
			
			frmGlobal.engineData.syncSensorType = CByte(SyncSensorCombo.SelectedIndex)
			
			If frmGlobal.engineData.syncSensorType = frmGlobal.SYNC_SENSOR_NOT_USED Then
				SyncPulseCombo.Visible = False
				syncToothText.Visible = False
				syncToothLabel.Visible = False
			Else
				SyncPulseCombo.Visible = True
				syncToothText.Visible = True
				syncToothLabel.Visible = True
			End If
			
			frmEthernet.WriteSetupBlock()
			
		End If
		
		enablePeakAndPolarity()
		
		EnableCylinders()
		
	End Sub
	
	''' <summary>
	''' The peak and polarity controls are updated on every selection change, whether or not the
	''' stored sensor type changed.
	''' </summary>
	Private Sub TriggerSensorCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TriggerSensorCombo.SelectedIndexChanged
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.triggerSensorType = TriggerSensorCombo.SelectedIndex Then
			
		Else
			
			frmGlobal.engineData.triggerSensorType = CByte(TriggerSensorCombo.SelectedIndex)
			
			frmEthernet.WriteSetupBlock()
			
		End If
		
		enablePeakAndPolarity()
		
	End Sub
	
	''' <summary>
	''' A new trigger wheel type updates the fuel settings, the cylinder controls and the
	''' peak/polarity controls. When the ECU is online, the user is also told to save and
	''' power-cycle the ECU, because this change needs a restart.
	''' </summary>
	Private Sub TriggerTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TriggerTypeCombo.SelectedIndexChanged
		
		If setupFlag Then
			Return
		End If
		
		If frmGlobal.engineData.triggerWheelType = TriggerTypeCombo.SelectedIndex Then
			
		Else
			
			frmGlobal.engineData.triggerWheelType = CByte(TriggerTypeCombo.SelectedIndex)
			
			frmEthernet.WriteSetupBlock()
			
            UpdateFuel()
			
			EnableCylinders()
			
			enablePeakAndPolarity()
			
			If frmGlobal.ecuOnline Then
				frmMain.myMsgBox("Please save your data and cycle the power on the ECU for this change!", myMsgBoxType.Ok)
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Stores the smart-coil flag and recomputes the coil setup before the setup block is sent. The
	''' pullup-resistor warning appears whenever the flag is on, unless the daughter board is IG_001
	''' or IG_003.
	''' </summary>
	Private Sub smartCoilCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles smartCoilCheck.CheckedChanged
		
		Dim newValue As Byte
		Dim tempBool As Boolean
		
		If setupFlag Then
			Return
		End If
		
		tempBool = smartCoilCheck.Checked
		
		If tempBool Then
			newValue = 1
		Else
			newValue = 0
		End If
		
		If newValue <> frmGlobal.engineData.smartCoilEnable Then
			
			frmGlobal.engineData.smartCoilEnable = newValue
			
			frmGlobal.setupSmartCoils()
			
			frmEthernet.WriteSetupBlock()
			
		End If
		
		If frmGlobal.daughterBoardID = frmGlobal.DAUGHTER_BOARD_ID_IG_001 Or frmGlobal.daughterBoardID = frmGlobal.DAUGHTER_BOARD_ID_IG_003 Then
			Return
		End If
		
		If frmGlobal.engineData.smartCoilEnable = 1 Then
			Dim warning As String
			warning = "Warning: To use external coil drivers on this box you MUST use external pullup resistors!"
			frmMain.myMsgBox(warning, myMsgBoxType.Ok)
		End If
		
	End Sub
	
	''' <summary>
	''' The adaptive peak-and-hold flag is sent with WritePeakAndHold instead of the setup block.
	''' When the peak-and-hold form is open, its values, enables, layout and graph are all
	''' refreshed.
	''' </summary>
	Private Sub PeakAndHoldAdaptive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakAndHoldAdaptiveEnable.CheckedChanged
		Dim newValue As Byte
		Dim tempBool As Boolean
		
		If setupFlag Then
			Return
		End If
		
		tempBool = PeakAndHoldAdaptiveEnable.Checked
		
		If tempBool Then
			newValue = 1
		Else
			newValue = 0
		End If
		
		If newValue <> frmGlobal.engineData.peakAndHoldAdaptiveEnable Then
			frmGlobal.engineData.peakAndHoldAdaptiveEnable = newValue
			frmEthernet.WritePeakAndHold()
			If frmPeakAndHold.Visible Then
				frmPeakAndHold.updateValues()
				frmPeakAndHold.setupEnables()
				frmPeakAndHold.moveFrame()
				frmPeakAndHold.reDrawGraph()
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' The peak-and-hold enable is part of the setup block. When it changes, an open peak-and-hold
	''' form updates its enables, layout and graph.
	''' </summary>
	Private Sub PeakAndHoldEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakAndHoldEnable.CheckedChanged
		
		Dim newValue As Byte
		Dim tempBool As Boolean
		
		If setupFlag Then
			Return
		End If
		
		tempBool = PeakAndHoldEnable.Checked
		
		If tempBool Then
			newValue = 1
		Else
			newValue = 0
		End If
		
		If newValue <> frmGlobal.engineData.peakAndHoldEnable Then
			
			frmGlobal.engineData.peakAndHoldEnable = newValue
			
			frmEthernet.WriteSetupBlock()

            If frmPeakAndHold.Visible Then
                frmPeakAndHold.setupEnables()
                frmPeakAndHold.moveFrame()
                frmPeakAndHold.reDrawGraph()
            End If
        End If
		
	End Sub
	
	''' <summary>
	''' Stores the every-other-rev open-time flag as 1 or 0 and sends the setup block only when it
	''' changes.
	''' </summary>
	Private Sub EveryOtherRevEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EveryOtherRevEnable.CheckedChanged
		Dim newValue As Byte
		Dim tempBool As Boolean
		
		If setupFlag Then
			Return
		End If
		
		tempBool = EveryOtherRevEnable.Checked
		
		If tempBool Then
			newValue = 1
		Else
			newValue = 0
		End If
		
		If newValue <> frmGlobal.engineData.everyOtherRevOpenTimeEnable Then
            frmGlobal.engineData.everyOtherRevOpenTimeEnable = newValue
			frmEthernet.WriteSetupBlock()

        End If
	End Sub
	
	''' <summary>
	''' Shared handler for the five primary rev-limit buttons, which map to types 0 to 4 in order. A
	''' selection change raises this event for the button losing the check and the one gaining it,
	''' and the compare against the stored type keeps a repeated call from writing twice.
	''' </summary>
	Private Sub PrimaryRevLimitType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton0.CheckedChanged, RadioButton4.CheckedChanged, RadioButton3.CheckedChanged, RadioButton2.CheckedChanged, RadioButton1.CheckedChanged
        Dim newValue As Byte

        If setupFlag Then
			Return
		End If
		
		' If no button is checked, newValue keeps its default of 0, the same as RadioButton0.
		If RadioButton0.Checked Then
			newValue = 0
		End If
		
		If RadioButton1.Checked Then
			newValue = 1
		End If
		
		If RadioButton2.Checked Then
			newValue = 2
		End If
		
		If RadioButton3.Checked Then
			newValue = 3
		End If
		
		If RadioButton4.Checked Then
			newValue = 4
		End If
		
		If (newValue <> frmGlobal.engineData.primaryRevLimitType) Then
			frmGlobal.engineData.primaryRevLimitType = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	''' <summary>
	''' Boost rev-limit buttons RadioButton10 to RadioButton14 map to types 0 to 4.
	''' </summary>
	Private Sub BoostRevLimitType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton10.CheckedChanged, RadioButton11.CheckedChanged, RadioButton12.CheckedChanged, RadioButton13.CheckedChanged, RadioButton14.CheckedChanged
        Dim newValue As Byte

        If setupFlag Then
			Return
		End If
		
		If RadioButton10.Checked Then
			newValue = 0
		End If
		
		If RadioButton11.Checked Then
			newValue = 1
		End If
		
		If RadioButton12.Checked Then
			newValue = 2
		End If
		
		If RadioButton13.Checked Then
			newValue = 3
		End If
		
		If RadioButton14.Checked Then
			newValue = 4
		End If
		
		If newValue <> frmGlobal.engineData.boostRevLimitType Then
			
			frmGlobal.engineData.boostRevLimitType = newValue
			
			frmEthernet.WriteSetupBlock()

        End If
		
	End Sub
	
	''' <summary>
	''' Secondary rev-limit buttons map from RadioButton5 to RadioButton9 as types 0 to 4. The
	''' Handles list is not in that order, but the checks below are.
	''' </summary>
	Private Sub SecondaryRevLimitType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton9.CheckedChanged, RadioButton5.CheckedChanged, RadioButton6.CheckedChanged, RadioButton7.CheckedChanged, RadioButton8.CheckedChanged
        Dim newValue As Byte

        If setupFlag Then
			Return
		End If
		
		If RadioButton5.Checked Then
			newValue = 0
		End If
		
		If RadioButton6.Checked Then
			newValue = 1
		End If
		
		If RadioButton7.Checked Then
			newValue = 2
		End If
		
		If RadioButton8.Checked Then
			newValue = 3
		End If
		
		If RadioButton9.Checked Then
			newValue = 4
		End If
		
		If newValue <> frmGlobal.engineData.secondaryRevLimitType Then
			
			frmGlobal.engineData.secondaryRevLimitType = newValue
			
			frmEthernet.WriteSetupBlock()

        End If
        
	End Sub
	
	
	Private Sub PrevLimitDeadbandText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles PrevLimitDeadbandText.LostFocus
        ' Deadband and RPM values are stored in the units the user types, with no conversion.
        ' Convert.ToUInt16 rounds the value and raises an OverflowException for negative input or
        ' input above 65535.
        Dim newValue As UInt16 = Convert.ToUInt16(PrevLimitDeadbandText.SingleValue)

        If frmGlobal.engineData.primaryRevLimitDeadband <> newValue Then
			frmGlobal.engineData.primaryRevLimitDeadband = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub SrevLimitDeadbandText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles SrevLimitDeadbandText.LostFocus
        Dim newValue As UInt16 = Convert.ToUInt16(SrevLimitDeadbandText.SingleValue)

        If frmGlobal.engineData.secondaryRevLimitDeadband <> newValue Then
			frmGlobal.engineData.secondaryRevLimitDeadband = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub brevLimitDeadbandText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles bRevLimitDeadBandText.LostFocus
        ' The boost deadband is a pressure, so it goes through PressureToEcuUnits. It is compared
        ' as Int16 and stored as an unsigned field.
        Dim newValue As Int16 = frmGlobal.PressureToEcuUnits(Convert.ToSingle(bRevLimitDeadBandText.SingleValue))

        If frmGlobal.engineData.boostRevLimitDeadband <> newValue Then
			frmGlobal.engineData.boostRevLimitDeadband = CUShort(newValue)
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub PrimaryRevLimitRpmText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles PrimaryRevLimitRpmText.LostFocus
        ' The primary limit RPM is stored exactly as typed after rounding to a whole number.
        Dim newValue As UInt16 = Convert.ToUInt16(PrimaryRevLimitRpmText.SingleValue)

        If frmGlobal.engineData.primaryRevLimitRpm <> newValue Then
			frmGlobal.engineData.primaryRevLimitRpm = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
	End Sub
	
	Private Sub SecondaryRevLimitRpmText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles SecondaryRevLimitRpmText.LostFocus
        ' The secondary limit RPM follows the same rule as the primary limit.
        Dim newValue As UInt16 = Convert.ToUInt16(SecondaryRevLimitRpmText.SingleValue)

        If frmGlobal.engineData.secondaryRevLimitRpm <> newValue Then
			frmGlobal.engineData.secondaryRevLimitRpm = newValue
			frmEthernet.WriteSetupBlock()
		End If
		
    End Sub
End Class
