' Shared helpers for engine-setup forms. Some routines refresh whichever forms are open after a
' setting in engineData changes, such as pressure or lambda units, user names or digital names.
' Others rewrite the digital input and output type codes in engineData, send them with
' frmEthernet.WriteDigitalArrays, and then refresh the digital forms. Any routine that changes the
' arrays follows the same order: edit engineData, write to the device, then update the display.
' The smoothing functions return a smoothed copy of a UInt16 table, and decodeLambdaStatus turns
' realTimeData flag bits into readable text.
Option Strict Off
Option Explicit On
Partial Module frmGlobal
	''' <summary>
	''' Compared with engineData.ignitionType in setupSmartCoils; only this value leads to a
	''' cylinder-count-specific choice of coil channels.
	''' </summary>
	Public Const IGNITION_SYSTEM_TYPE_SEQUENTIAL As Byte = 3
	Public Const DIGITAL_INPUT_TYPE_OFF As Byte = 0
	Public Const DIGITAL_OUTPUT_TYPE_OFF As Byte = 0
	''' <summary>
	''' Type codes stored in engineData.digitalOutputType and digitalInputType; 0 means the channel
	''' is unassigned.
	''' </summary>
	Public Const DIGITAL_OUTPUT_TYPE_STARTER As Byte = 47
	Public Const DIGITAL_OUTPUT_TYPE_FUEL_LIGHT As Byte = 48
	''' <summary>
	''' Marks an output channel as driving a smart coil; setupSmartCoils uses it to tell its own
	''' assignments apart from types the user picked.
	''' </summary>
	Public Const DIGITAL_OUTPUT_TYPE_SMART_COIL As Byte = 49
	Public Const DIGITAL_INPUT_TYPE_STARTER As Byte = 203
	Public Const DIGITAL_INPUT_TYPE_CLUTCH As Byte = 204
	Public Const USER_CHANNEL_NONE As Byte = 0
	
	''' <summary>
	''' Each form or grid is refreshed only when it is visible; hidden forms are expected to load
	''' current units when they are next shown.
	''' </summary>
	Public Sub updateAllFormsWithPressureUnits()
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim H As Integer
		Dim m As Integer
		Dim N As Integer
		Dim L As Integer
		
		'Signal form
		If frmAccel.Visible = True Then
			frmAccel.loadData()
			frmAccel.adjustLables()
			frmAccel.updateType()
		End If
		If frmTables.Visible = True Then
			frmTables.SetupWindow()
		End If
		If frmSetup.Visible = True Then
			frmSetup.InitRevLimitTab()
		End If
		If frmLambda.Visible = True Then frmLambda.updateValues()
		If frmDataAcquisition.Visible = True Then frmDataAcquisition.updateValues()
		If frmCompMap.Visible Then frmCompMap.loadData()
		
		' Each open compensation window redraws its frame and its text.
		For i = 0 To UBound(frmMain.frmCompArray)
			If frmMain.frmCompArray(i).Visible = True Then
				frmMain.frmCompArray(i).updateFrame()
				frmMain.frmCompArray(i).UpdateText()
			End If
		Next i
		
		If frmComp.Visible Then
			frmComp.setupGrids()
			frmComp.Refresh()
		End If
		If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
		If frmIac.Visible = True Then
			frmIac.loadData()
			frmIac.updateFrame()
		End If
		
		'Bank #1
		If frmMain.frmFuelGrid.Visible = True Then
			frmMain.frmFuelGrid.updateLoadRpmLables()
		End If
		
		If frmMain.frmIgnitionGrid.Visible = True Then
			frmMain.frmIgnitionGrid.updateLoadRpmLables()
		End If
		
		'Lambda Control
		If frmMain.frmDesiredLambdaGrid.Visible = True Then
			frmMain.frmDesiredLambdaGrid.updateLoadRpmLables()
		End If
		
		If frmLambdaArray.Visible = True Then frmLambdaArray.LoadData()
		
		'PWM Outputs
		For j = 0 To UBound(frmMain.frmPwmArray)
			If frmMain.frmPwmArray(j).Visible = True Then
				frmMain.frmPwmArray(j).SetupWindow()
			End If
		Next j
		
		'User Inputs
		For k = 0 To UBound(frmMain.frmUserArray)
			If frmMain.frmUserArray(k).Visible = True Then
				frmMain.frmUserArray(k).loadData()
				
			End If
		Next k
		
		'Comp B
		For L = 0 To UBound(frmMain.frmCompBArray)
			If frmMain.frmCompBArray(L).Visible = True Then
				frmMain.frmCompBArray(L).UpdateText()
			End If
		Next L
		
	End Sub
	
	''' <summary>
	''' Each feature bit in engineData.modelSpecificSetup either places a fixed type on a fixed
	''' channel or, when the bit is clear, removes that type from every channel.
	''' </summary>
	Public Sub adjustModelSpecificInsAndOuts()
		'this function assigns unused digital inputs and outputs for the selected vehicle model
		
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim i1 As Integer
		Dim i2 As Integer
		Dim value, maxChannel, minChannel As Byte
		Dim dirty As Boolean = False
		
		' Bit 1 is the starter. With modelConfig 1, input 1 becomes the starter input and output 0
		' the starter output. Any other modelConfig changes nothing, even though the bit is set.
		If (engineData.modelSpecificSetup And 1) Then
			value = engineData.modelConfig
			
			''model configuration #1
			If value = 1 Then
				engineData.digitalInputType(1) = DIGITAL_INPUT_TYPE_STARTER
				engineData.digitalOutputType(0) = DIGITAL_OUTPUT_TYPE_STARTER
				
				dirty = True
			End If
		Else
			'reset to default
			For i = 0 To UBound(engineData.digitalInputType)
				If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_STARTER Then
					engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF
					dirty = True
				End If
			Next i
			
			For i = 0 To UBound(engineData.digitalOutputType)
				If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_STARTER Then
					engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
					dirty = True
				End If
			Next i
		End If
		
		' Bit 2 is the clutch input, which goes on input 5 for modelConfig 1.
		If (engineData.modelSpecificSetup And 2) Then
			value = engineData.modelConfig
			
			''model configuration #1
			If value = 1 Then
				engineData.digitalInputType(5) = DIGITAL_INPUT_TYPE_CLUTCH
				
				dirty = True
			End If
		Else
			'reset to default
			For i = 0 To UBound(engineData.digitalInputType)
				If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_CLUTCH Then
					engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF
					dirty = True
				End If
			Next i
		End If
		
		' Bit 32 is the fuel light output, which goes on output 2 for modelConfig 1.
		If (engineData.modelSpecificSetup And 32) Then
			value = engineData.modelConfig
			
			''model configuration #1
			If value = 1 Then
				engineData.digitalOutputType(2) = DIGITAL_OUTPUT_TYPE_FUEL_LIGHT
				
				dirty = True
			End If
		Else
			
			'reset to default
			For k = 0 To UBound(engineData.digitalOutputType)
				If engineData.digitalOutputType(k) = DIGITAL_OUTPUT_TYPE_FUEL_LIGHT Then
					engineData.digitalOutputType(k) = DIGITAL_OUTPUT_TYPE_OFF
					dirty = True
				End If
			Next k
		End If
		
		' The device is written only if some channel was changed or set.
		If dirty = True Then
			frmEthernet.WriteDigitalArrays()
		End If
		
		'update display
		If frmDigitalInput.Visible Then frmDigitalInput.UpdateForm()
		' The digital forms are refreshed even when nothing was written.
		If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
		
	End Sub
	
	''' <summary>
	''' Every digital input and output is set to OFF, every analog cut channel to 0 and every user
	''' channel to none, without checking their previous values.
	''' </summary>
	Public Sub resetInsAndOuts()
		
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim H As Integer
		
		
		'reset all digital inputs to OFF
		For i = 0 To UBound(engineData.digitalInputType)
			engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF
		Next i
		
		'reset all digital outputs to OFF
		For j = 0 To UBound(engineData.digitalOutputType)
			engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_OFF
		Next j
		
		For k = 0 To UBound(engineData.analogCutChannel)
			engineData.analogCutChannel(k) = 0
		Next k
		
		'reset all user channels to none
		For H = 0 To UBound(engineData.user)
			engineData.user(H).channel = USER_CHANNEL_NONE
		Next H
		
		' Both arrays are always sent, because this routine changes digital and analog settings
		' together.
		frmEthernet.WriteDigitalArrays()
		frmEthernet.WriteAnalogArrays()
		
		
		' The digital input window is rebuilt with SetupWindow here and then refreshed again with
		' UpdateForm below.
		If frmDigitalInput.Visible = True Then
			frmDigitalInput.SetupWindow()
		End If
		
		
		If frmAnalog1.Visible = True Then
			frmAnalog1.updateWindow()
		End If
		
		If frmDigitalInput.Visible = True Then
			frmDigitalInput.UpdateForm()
		End If
		
		If frmDigitalOutput.Visible = True Then
			frmDigitalOutput.UpdateForm()
		End If
	End Sub
	
	''' <summary>
	''' Refreshes the visible forms that show user channel names.
	''' </summary>
	Public Sub updateAllFormsWithUserNames()
		Dim j As Integer
		Dim i As Integer
		'Data Acquisition
		If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
		If frmCanBus.Visible Then frmCanBus.loadData()
		If frmStart.Visible Then frmStart.loadData()
		
		For j = 0 To UBound(frmMain.frmPwmArray)
			If frmMain.frmPwmArray(j).Visible = True Then
				frmMain.frmPwmArray(j).UpdateText()
			End If
		Next j
		
		If frmLambda.Visible = True Then frmLambda.updateValues()
		If frmIac.Visible = True Then frmIac.loadData()
		
		' Menus are rebuilt even when no form is open, so menu captions pick up the new names.
		frmMain.setupMenus()
	End Sub
	
	''' <summary>
	''' Refreshes the visible forms that list digital input names.
	''' </summary>
	Public Sub updateDigitalInputNames()
		If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
		
		'Dig input
		If frmDigitalInput.Visible Then frmDigitalInput.UpdateForm()
	End Sub
	
	''' <summary>
	''' Refreshes the visible windows that list output names, including each open PWM window, and
	''' always ends by rebuilding the PWM menu in frmMain.
	''' </summary>
	Public Sub updateDigitalOutputNames()
		Dim j As Integer
		If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
		If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
		
		If frmOutputDiagnostics.Visible Then frmOutputDiagnostics.updateForm()
		If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
		
		For j = 0 To UBound(frmMain.frmPwmArray)
			If frmMain.frmPwmArray(j).Visible = True Then
				frmMain.frmPwmArray(j).updateForm()
			End If
		Next j
		
		frmMain.updatePwmMenu()
	End Sub
	
	''' <summary>
	''' The labels are set before any form is refreshed, so a form that reads them during its
	''' refresh sees the new text.
	''' </summary>
	Public Sub updateAllFormsWithLambdaUnits()
		Dim i As Integer
		Dim j As Integer
		
		' A lambdaDisplayType of 0 selects lambda labels; any other value selects AFR labels.
		If engineData.lambdaDisplayType = 0 Then
			'Data Acquisition grid title
			realTimeData.lambda1.label = "Lambda #1"
			realTimeData.lambda2.label = "Lambda #2"
		Else
			'Data Acquisition grid title
			realTimeData.lambda1.label = "AFR #1"
			realTimeData.lambda2.label = "AFR #2"
		End If
		
		'Update grid controls
		If frmData.Visible Then frmData.SetupWindow()
		
		' Each open display window rebuilds its list of display names, which includes these
		' labels.
		For i = 0 To UBound(frmMain.frmDisplayArray)
			If frmMain.frmDisplayArray(i).Visible Then
				frmMain.frmDisplayArray(i).createDisplayNameArray()
			End If
		Next i
		
		If frmLambda.Visible = True Then
			frmLambda.updateValues()
		End If
		
		'Bank #1
		If frmMain.frmDesiredLambdaGrid.Visible Then
			frmMain.frmDesiredLambdaGrid.SetupWindow()
		End If
		
		If frmMain.frmFuelGrid.Visible = True Then
			frmMain.frmFuelGrid.clearGradient()
		End If
	End Sub
	
	''' <summary>
	''' Returns an empty string when lambda control is off or when no disable bit is set. Otherwise
	''' it returns a header followed by one line per set bit.
	''' </summary>
	Public Function decodeLambdaStatus() As String
		If engineData.lambdaEnable = 1 Then
			
			
			' The header appears only if at least one of the two flag bytes is nonzero.
			If (realTimeData.lambdaControlDisable1 = 0) And (realTimeData.lambdaControlDisable2 = 0) Then
				decodeLambdaStatus = ""
			Else
				decodeLambdaStatus = "Open Loop Because: "
			End If
			
			' Each test is true whenever the And result is nonzero. Reasons appear in the order of
			' these checks, not in bit order. For example, lambdaControlDisable1 = 17 (16 + 1)
			' gives "Open Loop Because: ", then "Cranking", then "Coolant Temp", each on a new
			' line.
			If realTimeData.lambdaControlDisable1 And 16 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Cranking"
			End If
			
			If realTimeData.lambdaControlDisable1 And 1 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Coolant Temp"
			End If
			
			If realTimeData.lambdaControlDisable1 And 64 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "User (desired lambda=0)"
			End If
			
			If realTimeData.lambdaControlDisable1 And 32 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Fuel Disabled"
			End If
			
			If realTimeData.lambdaControlDisable1 And 8 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Startup Time "
			End If
			
			If realTimeData.lambdaControlDisable1 And 2 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "TPS Rate"
			End If
			
			If realTimeData.lambdaControlDisable1 And 4 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Accel"
			End If
			
			If realTimeData.lambdaControlDisable1 And 128 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Digital Input"
			End If
			
			
			' The second flag byte holds sensor limits, rpm and load range, ignition disable and
			' enable delay.
			If realTimeData.lambdaControlDisable2 And 1 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Sensor #1 Low"
			End If
			
			If realTimeData.lambdaControlDisable2 And 2 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Sensor #1 High"
			End If
			
			If realTimeData.lambdaControlDisable2 And 16 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Sensor #2 Low"
			End If
			
			If realTimeData.lambdaControlDisable2 And 32 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Sensor #2 High"
			End If
			
			If realTimeData.lambdaControlDisable2 And 8 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Rpm Range"
			End If
			
			If realTimeData.lambdaControlDisable2 And 4 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Load Range"
			End If
			
			If realTimeData.lambdaControlDisable2 And 64 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Ignition Disable"
			End If
			
			If realTimeData.lambdaControlDisable2 And 128 Then
				decodeLambdaStatus = decodeLambdaStatus & vbCrLf & "Enable Delay"
			End If
		Else
			' Any lambdaEnable value other than 1 is treated as disabled.
			decodeLambdaStatus = ""
		End If
		
	End Function
	
	''' <summary>
	''' Smooths the interior of the index range with a 3x3 weighted average. The result is a new
	''' array of the same size; cells on the range border and cells outside the range are copied
	''' unchanged.
	''' </summary>
	Public Function smoothFilter(inArray As UInt16(,), d1Min As Integer, d1Max As Integer, d2Min As Integer, d2Max As Integer) As UInt16(,)
		
		'this function does 2-D smoothing on a 2D array from Index1Min to Index1Max and Index2Min to Index2Max
		Dim kernal(2, 2) As Single
		Dim d1, d2, i, j As Integer
		Dim retArray(,) As UInt16
		Dim x, y As Integer
		
		' The output takes the upper bounds of the input, so the two arrays always match in shape.
		d1 = UBound(inArray, 1)
		d2 = UBound(inArray, 2)
		ReDim retArray(d1, d2)
		
		' The kernel is a centre weight of 9 plus eight neighbours of 1. The weights total 17, so
		' dividing by 17 keeps a flat table flat.
		kernal(0, 0) = 1
		kernal(1, 0) = 1
		kernal(2, 0) = 1
		kernal(0, 1) = 1
		kernal(1, 1) = 9
		kernal(2, 1) = 1
		kernal(0, 2) = 1
		kernal(1, 2) = 1
		kernal(2, 2) = 1
		
		' After this loop, the centre weight is 9/17 and each neighbour weight is 1/17.
		For i = 0 To 2
			For j = 0 To 2
				kernal(i, j) = kernal(i, j) / 17
			Next j
		Next i
		
		'copy input to output
		For x = 0 To d1
			For y = 0 To d2
				retArray(x, y) = inArray(x, y)
			Next y
		Next x
		
		' The loops stop one cell inside each limit, so the min and max indices must lie within
		' the array for x-1 and x+1 to be valid. If max minus min is below 2, nothing is smoothed.
		For x = d1Min + 1 To d1Max - 1
			For y = d2Min + 1 To d2Max - 1
				' With eight neighbours at 100 and a centre of 117, the result is (800 + 1053) /
				' 17 = 109. The Single result is converted implicitly to UInt16.
				retArray(x, y) = (kernal(0, 0) * inArray(x - 1, y - 1)) + (kernal(0, 1) * inArray(x, y - 1)) + (kernal(0, 2) * inArray(x + 1, y - 1)) + (kernal(1, 0) * inArray(x - 1, y)) + (kernal(1, 1) * inArray(x, y)) + (kernal(1, 2) * inArray(x + 1, y)) + (kernal(2, 0) * inArray(x - 1, y + 1)) + (kernal(2, 1) * inArray(x, y + 1)) + (kernal(1, 2) * inArray(x + 1, y + 1))
				
			Next y
		Next x
		
		Return retArray
	End Function
	
	''' <summary>
	''' Smooths along the first index only, using weights 1, 3, 1 over 5. Every column from d2Min to
	''' d2Max is processed, but the end rows d1Min and d1Max keep their values.
	''' </summary>
	Public Function smoothFilterR(inArray As UInt16(,), d1Min As Integer, d1Max As Integer, d2Min As Integer, d2Max As Integer) As UInt16(,)
		
		'this function smooths a 2D array along its first index from Index1Min to Index1Max and Index2Min to Index2Max
		Dim kernal(2) As Single
		Dim d1, d2, i, j As Integer
		Dim retArray(,) As UInt16
		Dim x, y As Integer
		
		d1 = UBound(inArray, 1)
		d2 = UBound(inArray, 2)
		ReDim retArray(d1, d2)
		
		' Three neighbouring values 100, 200, 100 give (100 + 600 + 100) / 5 = 160 in the middle
		' cell.
		kernal(0) = 1
		kernal(1) = 3
		kernal(2) = 1
		
		For j = 0 To 2
			kernal(j) = kernal(j) / 5
		Next j
		
		'copy input to output
		For x = 0 To d1
			For y = 0 To d2
				retArray(x, y) = inArray(x, y)
			Next y
		Next x
		
		' Here y spans the full range, and only x stops one cell short of each end.
		For y = d2Min To d2Max
			For x = d1Min + 1 To d1Max - 1
				retArray(x, y) = (kernal(0) * inArray(x - 1, y)) + (kernal(1) * inArray(x, y)) + (kernal(2) * inArray(x + 1, y))
				
			Next x
		Next y
		
		Return retArray
	End Function
	
	''' <summary>
	''' The same 1-3-1 smoothing as smoothFilterR, applied along the second index. The columns d2Min
	''' and d2Max are copied unchanged.
	''' </summary>
	Public Function smoothFilterC(inArray As UInt16(,), d1Min As Integer, d1Max As Integer, d2Min As Integer, d2Max As Integer) As UInt16(,)
		
		'this function smooths a 2D array along its second index from Index1Min to Index1Max and Index2Min to Index2Max
		Dim kernal(2) As Single
		Dim d1, d2, i, j As Integer
		Dim retArray(,) As UInt16
		Dim x, y As Integer
		
		d1 = UBound(inArray, 1)
		d2 = UBound(inArray, 2)
		ReDim retArray(d1, d2)
		
		kernal(0) = 1
		kernal(1) = 3
		kernal(2) = 1
		
		For j = 0 To 2
			kernal(j) = kernal(j) / 5
		Next j
		
		'copy input to output
		For x = 0 To d1
			For y = 0 To d2
				retArray(x, y) = inArray(x, y)
			Next y
		Next x
		
		' Here x spans the full range, and only y stops one cell short of each end.
		For x = d1Min To d1Max
			For y = d2Min + 1 To d2Max - 1
				retArray(x, y) = (kernal(0) * inArray(x, y - 1)) + (kernal(1) * inArray(x, y)) + (kernal(2) * inArray(x, y + 1))
				
			Next y
		Next x
		
		Return retArray
	End Function
	
	''' <summary>
	''' Places or removes the smart coil type on outputs 6 to 9, depending on the hardware, the
	''' smart coil setting and the cylinder configuration. It writes to the device and refreshes the
	''' form only if a channel changed.
	''' </summary>
	Public Sub setupSmartCoils()
		'this function will install smart coils or standard coils as needed
		Dim changeDetected As Boolean = False
		Dim startChannel, endChannel, minChannel, maxChannel, x As Integer
		
		' On hardware 5, outputs 6 to 9 are always forced to smart coil, whatever
		' engineData.smartCoilEnable holds.
		If hardwareId = 5 Then
			''smart coils are always active on this hardware
			For x = 6 To 9
				If engineData.digitalOutputType(x) <> DIGITAL_OUTPUT_TYPE_SMART_COIL Then
					engineData.digitalOutputType(x) = DIGITAL_OUTPUT_TYPE_SMART_COIL
					changeDetected = True
				End If
			Next x
		ElseIf engineData.smartCoilEnable > 0 Then
			' minChannel is the highest output that gets a smart coil, starting from 6, and
			' maxChannel is the first output that gets cleared. Non-sequential ignition uses 0 and
			' 6, the same as the Case Else branch.
			If engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL Then
				Select Case engineData.numberOfCylindersType
					Case CYLINDER_TYPE_5
						''for a 5 cylinder twin coil configuration
						''only channels 6/7 will have coils, the other coils will be disabled
						
						minChannel = 6
						maxChannel = 7
					Case CYLINDER_TYPE_6
						''for a 6 cylinder twin coil configuration
						''only channels 7/8 will have coils, the other coils will be disabled
						
						minChannel = 7
						maxChannel = 8
					Case CYLINDER_TYPE_8
						''for a 8 cylinder twin coil configuration
						''only channels 9/10 will have coils, the other coils will be disabled
						
						minChannel = 9
						maxChannel = 10
					Case Else
						''for every other possibility only channels 1-6 will have coils
						
						minChannel = 0
						maxChannel = 6
				End Select
			Else
				minChannel = 0
				maxChannel = 6
			End If
			
			' Because the loop runs while startChannel <= minChannel: a 5-cylinder setting marks
			' output 6 only, a 6-cylinder setting marks 6 and 7, and an 8-cylinder setting marks 6
			' to 9. With minChannel 0, nothing is marked.
			startChannel = 6
			Do While startChannel <= minChannel
				If engineData.digitalOutputType(startChannel) <> DIGITAL_OUTPUT_TYPE_SMART_COIL Then
					engineData.digitalOutputType(startChannel) = DIGITAL_OUTPUT_TYPE_SMART_COIL
					changeDetected = True
				End If
				startChannel += 1
			Loop 
			
			''now disable any channels which should not have smart coils attached
			''and make sure they are set to none
			''if the user selected their own device then this will be preserved
			endChannel = maxChannel
			' Only smart coil entries are cleared, so other types the user chose survive. For
			' example, maxChannel 7 clears 7 to 9, maxChannel 6 clears 6 to 9, and maxChannel 10
			' clears nothing.
			Do While endChannel <= 9
				If engineData.digitalOutputType(endChannel) = DIGITAL_OUTPUT_TYPE_SMART_COIL Then
					engineData.digitalOutputType(endChannel) = DIGITAL_OUTPUT_TYPE_OFF
					changeDetected = True
				End If
				endChannel += 1
			Loop 
		Else
			''set all channels back to none
			''if the user selected their own device then this will be preserved
			For x = 6 To 9
				If engineData.digitalOutputType(x) = DIGITAL_OUTPUT_TYPE_SMART_COIL Then
					engineData.digitalOutputType(x) = DIGITAL_OUTPUT_TYPE_OFF
					changeDetected = True
				End If
			Next x
		End If
		
		' Writing happens before the form refresh, so the form shows the values just sent.
		If changeDetected Then
			frmEthernet.WriteDigitalArrays()
			updateAllFormsWithDigitalOutputs()
		End If
	End Sub
	
	''' <summary>
	''' Refreshes the digital output form if it is open.
	''' </summary>
	Public Sub updateAllFormsWithDigitalOutputs()
		
		If frmDigitalOutput.Visible Then
			frmDigitalOutput.UpdateForm()
		End If
		
	End Sub
End Module
