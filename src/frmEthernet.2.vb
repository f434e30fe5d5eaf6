' Decodes one real-time status packet from the ECU into the shared realTimeData and compFactors
' structures and the dataAcquisitionSfmDevice and usingSecondaryTablesFlag values, then copies the
' current lambda reading into lambdaArray. decodeRealTime rejects packets shorter than 556 bytes
' and reads fixed byte offsets. It combines byte pairs either as first byte times 256 plus second
' byte or through SignedIntConversion, then scales them by fixed divisors or frmGlobal unit
' converters. It calls DecodeUserOutputs, decodeOtherStuff, calPwmCtrlData and CalUserData at set
' points, so each of them runs on a structure that is partly or fully refreshed from this packet.
' IsLambdaCell guards the lambdaArray writes against a missing array and out-of-range lookup
' indexes. Option Strict Off lets the Integer and Double results below be assigned to the fields
' without explicit conversions.
Option Strict Off
Option Explicit On
Partial Module frmEthernet


    ''' <summary>
    ''' Reports whether a (rpm, load) index pair names an existing cell of the two-dimensional
    ''' lambdaArray, so decodeRealTime can write lambda readings without an IndexOutOfRangeException
    ''' or a NullReferenceException.
    ''' </summary>
    Private Function IsLambdaCell(ByVal rpmIndex As Integer, ByVal loadIndex As Integer) As Boolean
        ' AndAlso short-circuits, so GetUpperBound is never called when lambdaArray is Nothing.
        ' Both bounds are inclusive: for an array declared (19, 15), rpmIndex 19 with loadIndex 15
        ' passes, while rpmIndex 20 or loadIndex -1 returns False.
        Return lambdaArray IsNot Nothing _
            AndAlso rpmIndex >= 0 AndAlso rpmIndex <= lambdaArray.GetUpperBound(0) _
            AndAlso loadIndex >= 0 AndAlso loadIndex <= lambdaArray.GetUpperBound(1)
    End Function

    ''' <summary>
    ''' Unpacks a real-time packet by fixed offsets and has no loops or length fields, so every byte
    ''' position below is part of the packet layout; moving one field means checking every other
    ''' offset and the minimum length. Byte 120 is skipped and bytes 0-3 are not read here. The
    ''' two-byte fields read the first byte as the more significant one, as the unsigned pairs show:
    ''' bytes 0x12, 0x34 give 18*256+52 = 4660.
    ''' </summary>
    Private Sub decodeRealTime(ByVal receiveBytes() As Byte)
        ' Holds only the converted pair for the traction-control wheel speed rate of change;
        ' CShort throws OverflowException if the converted value falls outside -32768 to 32767.
        Dim tempShort As Short

        ' The highest offset read below is 555, so a packet must hold at least 556 bytes. A
        ' shorter or missing packet leaves realTimeData, compFactors and lambdaArray exactly as
        ' the previous packet left them, and none of the helper calls run.
        If receiveBytes Is Nothing OrElse receiveBytes.Length < 556 Then
            Exit Sub
        End If

        'Engine Speed
        realTimeData.rpm.cal = receiveBytes(4) * 256 + receiveBytes(5)

        'Air Temperature
        realTimeData.air.cal = frmGlobal.EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(6), receiveBytes(7))))
        'Water Temperature
        realTimeData.water.cal = frmGlobal.EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(8), receiveBytes(9))))
        'TPS
        realTimeData.tps.cal = SignedIntConversion(receiveBytes(10), receiveBytes(11)) / 10
        'MAP
        realTimeData.map.cal = frmGlobal.EcuUnitsToPressure(CShort(SignedIntConversion(receiveBytes(12), receiveBytes(13))))
        'Fuel
        realTimeData.fuel.cal = SignedIntConversion(receiveBytes(14), receiveBytes(15)) / 100
        'Crank Errors
        realTimeData.crankErrorCount = receiveBytes(16)
        'Ignition
        realTimeData.ignition.cal = SignedIntConversion(receiveBytes(17), receiveBytes(18)) / 10
        'Battery
        realTimeData.battery.cal = SignedIntConversion(receiveBytes(19), receiveBytes(20)) / 100
        'User Analog[0]
        realTimeData.userAnalog(0).cal = SignedIntConversion(receiveBytes(21), receiveBytes(22)) / 1000
        'User Analog[1]
        realTimeData.userAnalog(1).cal = SignedIntConversion(receiveBytes(23), receiveBytes(24)) / 1000
        'User Analog[2]
        realTimeData.userAnalog(2).cal = SignedIntConversion(receiveBytes(25), receiveBytes(26)) / 1000
        'User Analog[3]
        realTimeData.userAnalog(3).cal = SignedIntConversion(receiveBytes(27), receiveBytes(28)) / 1000
        'User Analog[4]
        realTimeData.userAnalog(4).cal = SignedIntConversion(receiveBytes(29), receiveBytes(30)) / 1000
        'User Analog[5]
        realTimeData.userAnalog(5).cal = SignedIntConversion(receiveBytes(31), receiveBytes(32)) / 1000
        'User Analog[6]
        realTimeData.userAnalog(6).cal = SignedIntConversion(receiveBytes(33), receiveBytes(34)) / 1000
        'User Analog[7]
        realTimeData.userAnalog(7).cal = SignedIntConversion(receiveBytes(35), receiveBytes(36)) / 1000
        'Fuel Angle
        realTimeData.fuelAngle = SignedIntConversion(receiveBytes(37), receiveBytes(38)) / 10
        'Barometer
        realTimeData.barometer.cal = frmGlobal.EcuUnitsToPressure(CShort((SignedIntConversion(receiveBytes(39), receiveBytes(40)))))
        'Fuel Disable User Inputs 1-8
        realTimeData.fuelDisableUserInputs = receiveBytes(42)
        'Ingnition Disable User Inputs 1 - 8
        realTimeData.ignitionDisableUserInputs = receiveBytes(44)
        'Input Status
        realTimeData.inputStatus = receiveBytes(45)
        'Output 1 Status
        realTimeData.output1Status = receiveBytes(46)
        'Output 2 Status
        realTimeData.output2Status = receiveBytes(47)
        'System Status 1
        realTimeData.systemStatus1 = receiveBytes(48)
        'Lookup Load 1 Ignition
        realTimeData.lookupLoad1 = receiveBytes(49)
        'Lookup Load 2 Ignition
        realTimeData.lookupLoad2 = receiveBytes(50)
        'Lookup RPM 1 Ignition
        realTimeData.lookupRpm1 = receiveBytes(51)
        'Lookup RPM 2 Ignition
        realTimeData.lookupRpm2 = receiveBytes(52)
        'P2 System Status
        realTimeData.p2SystemStatus = receiveBytes(53)
        'P2 Crank Status
        realTimeData.p2CrankStatus = receiveBytes(54)
        'P2 Injector Status
        realTimeData.p2InjectorStatus = receiveBytes(55)
        'P2 Coil Status
        realTimeData.p2CoilStatus = receiveBytes(56)
        'Digital Output Enable 1
        realTimeData.digitalOutputEnable1 = receiveBytes(57)
        'Digital Output Enable 2
        realTimeData.digitalOutputEnable2 = receiveBytes(58)
        'Digital Output Current
        realTimeData.digitalOutputCurrent.cal = receiveBytes(59) / 10
        'TPS Volts
        realTimeData.tpsVolts = (receiveBytes(60) * 256 + receiveBytes(61)) / 1000
        'Duty Cycle
        realTimeData.duty.cal = (receiveBytes(62) * 256 + receiveBytes(63)) / 100

        ' Runs after the fields up to byte 63 are stored but before the raw values and everything
        ' after byte 63 are decoded. Any realTimeData field this helper or the next one reads
        ' beyond that point still holds the previous packet's value.
        DecodeUserOutputs()
        ' Runs in the same position as DecodeUserOutputs, so moving either call further down
        ' changes which fields of this packet it sees.
        decodeOtherStuff()

        'Map Raw
        realTimeData.map.raw = (receiveBytes(64) * 256 + receiveBytes(65)) / 64
        'TPS Raw
        realTimeData.tps.raw = (receiveBytes(66) * 256 + receiveBytes(67)) / 64
        'Air Raw
        realTimeData.air.raw = (receiveBytes(68) * 256 + receiveBytes(69)) / 64
        'Water Raw
        realTimeData.water.raw = (receiveBytes(70) * 256 + receiveBytes(71)) / 64
        'Battery Raw
        realTimeData.battery.raw = (receiveBytes(72) * 256 + receiveBytes(73)) / 64
        'User Analog[0] Raw
        realTimeData.userAnalog(0).raw = (receiveBytes(74) * 256 + receiveBytes(75)) / 64
        'User Analog[1] Raw
        realTimeData.userAnalog(1).raw = (receiveBytes(76) * 256 + receiveBytes(77)) / 64
        'User Analog[2] Raw
        realTimeData.userAnalog(2).raw = (receiveBytes(78) * 256 + receiveBytes(79)) / 64
        'User Analog[3] Raw
        realTimeData.userAnalog(3).raw = (receiveBytes(80) * 256 + receiveBytes(81)) / 64
        'User Analog[4] Raw
        realTimeData.userAnalog(4).raw = (receiveBytes(82) * 256 + receiveBytes(83)) / 64
        'User Analog[5] Raw
        realTimeData.userAnalog(5).raw = (receiveBytes(84) * 256 + receiveBytes(85)) / 64
        'User Analog[6] Raw
        realTimeData.userAnalog(6).raw = (receiveBytes(86) * 256 + receiveBytes(87)) / 64
        'User Analog[7] Raw
        realTimeData.userAnalog(7).raw = (receiveBytes(88) * 256 + receiveBytes(89)) / 64
        'Digital Output Current Raw
        realTimeData.digitalOutputCurrent.raw = (receiveBytes(90) * 256 + receiveBytes(91)) / 64
        'Starting Comp Priming Pulse
        realTimeData.startingCompPrimingPulse = receiveBytes(92) * 256 + receiveBytes(93)
        'System Temp
        realTimeData.systemTemperature.raw = (receiveBytes(94) * 256.0# + receiveBytes(95)) / 64
        'Digital Input
        realTimeData.digitalInput(0) = receiveBytes(96)
        ' Each digital input entry is one byte stored as is, 0 to 255, with no scaling.
        realTimeData.digitalInput(1) = receiveBytes(97)
        realTimeData.digitalInput(2) = receiveBytes(98)
        realTimeData.digitalInput(3) = receiveBytes(99)
        realTimeData.digitalInput(4) = receiveBytes(100)
        realTimeData.digitalInput(5) = receiveBytes(101)
        realTimeData.digitalInput(6) = receiveBytes(102)
        'Digital input Frequency
        realTimeData.digitalInputFrequency(0).cal = SignedIntConversion(receiveBytes(103), receiveBytes(104)) / 5
        ' Frequencies 0-3 are divided by 5, so a converted value of 500 gives 100; frequencies 4-6
        ' further down use a divisor of 2 instead.
        realTimeData.digitalInputFrequency(1).cal = SignedIntConversion(receiveBytes(105), receiveBytes(106)) / 5
        realTimeData.digitalInputFrequency(2).cal = SignedIntConversion(receiveBytes(107), receiveBytes(108)) / 5
        realTimeData.digitalInputFrequency(3).cal = SignedIntConversion(receiveBytes(109), receiveBytes(110)) / 5
        'IAC Position
        realTimeData.iacPosition = SignedIntConversion(receiveBytes(111), receiveBytes(112))
        'Lamdba1
        realTimeData.lambda1.cal = SignedIntConversion(receiveBytes(113), receiveBytes(114)) / 1000
        'Lambda Control Disable 1
        realTimeData.lambdaControlDisable1 = receiveBytes(115)
        'Lambda Control Desired Lambda
        realTimeData.lambdaControlDesiredLambda.cal = SignedIntConversion(receiveBytes(116), receiveBytes(117)) / 1000
        'Total Crank Errors
        realTimeData.totalCrankErrors = receiveBytes(118) * 256 + receiveBytes(119)
        'SFM Data Acquisition Device byte 120

        dataAcquisitionSfmDevice = receiveBytes(121)

        'Primary Soft Rev Limit Flag
        realTimeData.primarySoftRevLimitFlag = receiveBytes(122)
        'Secondary Soft Rev Limit Flag
        realTimeData.secondarySoftRevLimitFlag = receiveBytes(123)
        'Lambda Control Disable 2
        realTimeData.lambdaControlDisable2 = receiveBytes(124)
        'System Status 2
        realTimeData.systemStatus2 = receiveBytes(125)
        'Time Counter
        realTimeData.timeCounter = receiveBytes(126) * 256 + receiveBytes(127)
        'Fire on End of Tooth
        realTimeData.fireOnToothEdgeFlag = receiveBytes(128)
        'Fuel Disable
        realTimeData.fuelDisable = receiveBytes(41) + receiveBytes(132) * 256 + receiveBytes(130) * (256 * 256)
        ' The 24-bit fuel disable value is assembled from three bytes that are not adjacent: byte
        ' 41 is the low part, byte 132 the middle and byte 130 the high part. For example 1, 0 and
        ' 2 give 1 + 0 + 2*65536 = 131073, and the largest value, 16,777,215, still fits in an
        ' Integer.
        If realTimeData.fuelDisable > 0 Then
            ' Any nonzero disable value overrides the fuel reading decoded from bytes 14-15
            ' earlier, so this check has to stay after that assignment.
            realTimeData.fuel.cal = 0
        End If
        'Ignition Disable
        realTimeData.ignitionDisable = receiveBytes(43) + receiveBytes(133) * 256 + receiveBytes(131) * (256 * 256)
        'Sensor High Status
        realTimeData.sensorHighStatus = receiveBytes(134)
        'Sensor High Status Latched
        realTimeData.sensorHighStatusLatched = receiveBytes(135)
        'Sensor Low Status
        realTimeData.sensorLowStatus = receiveBytes(136)
        'Sensor Low Status Latched
        realTimeData.sensorLowStatusLatched = receiveBytes(137)
        'PWM Duty
        realTimeData.pwmDuty(0) = receiveBytes(138)
        ' Each PWM duty entry is a single unscaled byte from the consecutive bytes 138-145.
        realTimeData.pwmDuty(1) = receiveBytes(139)
        realTimeData.pwmDuty(2) = receiveBytes(140)
        realTimeData.pwmDuty(3) = receiveBytes(141)
        realTimeData.pwmDuty(4) = receiveBytes(142)
        realTimeData.pwmDuty(5) = receiveBytes(143)
        realTimeData.pwmDuty(6) = receiveBytes(144)
        realTimeData.pwmDuty(7) = receiveBytes(145)
        'P2 Config Status 1
        realTimeData.p2ConfigStatus1 = receiveBytes(146)
        'P2 Config Status 2
        realTimeData.p2ConfigStatus2 = receiveBytes(147)
        'P2 Config Status 3
        realTimeData.p2ConfigStatus3 = receiveBytes(148)
        'User Temp 1
        realTimeData.user1Temp.cal = frmGlobal.EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(149), receiveBytes(150))))
        'User Temp 2
        realTimeData.user2Temp.cal = frmGlobal.EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(151), receiveBytes(152))))

        'TC Driven Wheel Speed
        realTimeData.tcDrivenWheelSpeed(0) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(153), receiveBytes(154)))
        ' Driven and non-driven wheel speeds each take three consecutive signed pairs, converted
        ' to display speed by frmGlobal.ecuUnitsToSpeed.
        realTimeData.tcDrivenWheelSpeed(1) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(155), receiveBytes(156)))
        realTimeData.tcDrivenWheelSpeed(2) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(157), receiveBytes(158)))
        'TC Non-Driven Wheel Speed
        realTimeData.tcNonDrivenWheelSpeed(0) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(159), receiveBytes(160)))
        realTimeData.tcNonDrivenWheelSpeed(1) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(161), receiveBytes(162)))
        realTimeData.tcNonDrivenWheelSpeed(2) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(163), receiveBytes(164)))
        'TC Slip Percent
        realTimeData.tcSlipPercent = SignedIntConversion(receiveBytes(165), receiveBytes(166)) / 10
        'TC State
        realTimeData.tcState = receiveBytes(167)
        'Other Status
        realTimeData.otherStatus = receiveBytes(168)
        'TC Ignition Cut Percent
        realTimeData.tcIgnitionCutPercent = receiveBytes(169)

        ' The value is narrowed to Short before it goes to ecuUnitsToSpeedRateOfChange, the same
        ' way the temperature and pressure converters are fed with CShort.
        tempShort = CShort((SignedIntConversion(receiveBytes(170), receiveBytes(171))))
        'TC Wheel Speed Rate Of Chang

        realTimeData.tcWheelSpeedRateOfChange = frmGlobal.ecuUnitsToSpeedRateOfChange(tempShort)


        ' No of injectors and coils
        realTimeData.numberOfInjectors = receiveBytes(172)
        ' Injector and coil counts are single bytes, so each is limited to 0-255.
        realTimeData.numberOfCoils = receiveBytes(173)

        'Charge Time
        realTimeData.chargeTime = receiveBytes(174) * 256 + receiveBytes(175)
        'Boost Soft Rev Limit Flag
        realTimeData.boostSoftRevLimitFlag = receiveBytes(176)
        'Acq Wrap Flag
        realTimeData.dataAcqWrapFlag = receiveBytes(177)
        'IAC RPM
        realTimeData.iacRpm = SignedIntConversion(receiveBytes(178), receiveBytes(179))

        'Using Secondary Tables
        If (realTimeData.systemStatus1 And SYSTEM_STATUS_SECONDARY_ARRAY_BIT) = SYSTEM_STATUS_SECONDARY_ARRAY_BIT Then
            ' The masked comparison is True only when every bit of
            ' SYSTEM_STATUS_SECONDARY_ARRAY_BIT is set in systemStatus1. The flag must be set
            ' here, before the lambda display scaling near the end, which uses it to pick the
            ' primary or secondary ratio.
            usingSecondaryTablesFlag = True
        Else
            ' The flag is cleared again on every packet without the bit, so it follows the latest
            ' systemStatus1 and never stays latched.
            usingSecondaryTablesFlag = False
        End If
        'Compensation factors
        compFactors.airTempFuelComp = SignedIntConversion(receiveBytes(180), receiveBytes(181))
        ' The compensation factors are stored as converted signed integers with no divisor, unlike
        ' most realTimeData fields, so any scaling for display is applied elsewhere.
        compFactors.waterTempFuelComp = SignedIntConversion(receiveBytes(182), receiveBytes(183))
        compFactors.startingFuelComp = SignedIntConversion(receiveBytes(184), receiveBytes(185))
        compFactors.accelFuelComp = SignedIntConversion(receiveBytes(186), receiveBytes(187))
        ' The eight user fuel comps take consecutive pairs from byte 188 to byte 203, two bytes
        ' per index.
        compFactors.userFuelComp(0) = SignedIntConversion(receiveBytes(188), receiveBytes(189))
        compFactors.userFuelComp(1) = SignedIntConversion(receiveBytes(190), receiveBytes(191))
        compFactors.userFuelComp(2) = SignedIntConversion(receiveBytes(192), receiveBytes(193))
        compFactors.userFuelComp(3) = SignedIntConversion(receiveBytes(194), receiveBytes(195))
        compFactors.userFuelComp(4) = SignedIntConversion(receiveBytes(196), receiveBytes(197))
        compFactors.userFuelComp(5) = SignedIntConversion(receiveBytes(198), receiveBytes(199))
        compFactors.userFuelComp(6) = SignedIntConversion(receiveBytes(200), receiveBytes(201))
        compFactors.userFuelComp(7) = SignedIntConversion(receiveBytes(202), receiveBytes(203))
        ' The air and water temperature ignition comps take bytes 204-207; the user ignition comps
        ' follow from byte 208 to byte 223.
        compFactors.airTempIgnitionComp = SignedIntConversion(receiveBytes(204), receiveBytes(205))

        compFactors.waterTempIgnitionComp = SignedIntConversion(receiveBytes(206), receiveBytes(207))
        ' The user ignition comps take consecutive pairs from byte 208 to byte 223.
        compFactors.userIgnitionComp(0) = SignedIntConversion(receiveBytes(208), receiveBytes(209))
        compFactors.userIgnitionComp(1) = SignedIntConversion(receiveBytes(210), receiveBytes(211))
        compFactors.userIgnitionComp(2) = SignedIntConversion(receiveBytes(212), receiveBytes(213))
        compFactors.userIgnitionComp(3) = SignedIntConversion(receiveBytes(214), receiveBytes(215))
        compFactors.userIgnitionComp(4) = SignedIntConversion(receiveBytes(216), receiveBytes(217))
        compFactors.userIgnitionComp(5) = SignedIntConversion(receiveBytes(218), receiveBytes(219))
        compFactors.userIgnitionComp(6) = SignedIntConversion(receiveBytes(220), receiveBytes(221))
        compFactors.userIgnitionComp(7) = SignedIntConversion(receiveBytes(222), receiveBytes(223))
        ' Bytes 224-237 continue the compensation block in pairs, from battery voltage comp
        ' through lambda long-term fuel.
        compFactors.batteryVoltFuelComp = SignedIntConversion(receiveBytes(224), receiveBytes(225))
        compFactors.fuelOpenTimeLookup = SignedIntConversion(receiveBytes(226), receiveBytes(227))
        compFactors.ignitionAngleLookup = SignedIntConversion(receiveBytes(228), receiveBytes(229))
        compFactors.barometerFuelComp = SignedIntConversion(receiveBytes(230), receiveBytes(231))
        compFactors.digitalInputFuelComp = SignedIntConversion(receiveBytes(232), receiveBytes(233))
        ' The lambda 1 short-term fuel factor is read here, while the lambda 2 short-term factor
        ' comes from bytes 302-303 further down.
        compFactors.lambda1Stf = SignedIntConversion(receiveBytes(234), receiveBytes(235))
        compFactors.lambdaLtf = SignedIntConversion(receiveBytes(236), receiveBytes(237))

        ' Bytes 240-243 between this pair and the MAP fuel comp are the single-byte fuel lookup
        ' indexes decoded further down.
        compFactors.tcIgnitionComp = SignedIntConversion(receiveBytes(238), receiveBytes(239))

        ' Bytes 248-249 between these pairs and the cylinder comps are the staged flag and
        ' random2SyncFlag, decoded further down.
        compFactors.mapFuelComp = SignedIntConversion(receiveBytes(244), receiveBytes(245))
        compFactors.digitalInputIgnComp = SignedIntConversion(receiveBytes(246), receiveBytes(247))


        ' The eight per-cylinder fuel comps take consecutive pairs from byte 250 to byte 265.
        compFactors.cylinderCompFuel(0) = SignedIntConversion(receiveBytes(250), receiveBytes(251))
        compFactors.cylinderCompFuel(1) = SignedIntConversion(receiveBytes(252), receiveBytes(253))
        compFactors.cylinderCompFuel(2) = SignedIntConversion(receiveBytes(254), receiveBytes(255))
        compFactors.cylinderCompFuel(3) = SignedIntConversion(receiveBytes(256), receiveBytes(257))
        compFactors.cylinderCompFuel(4) = SignedIntConversion(receiveBytes(258), receiveBytes(259))
        compFactors.cylinderCompFuel(5) = SignedIntConversion(receiveBytes(260), receiveBytes(261))
        compFactors.cylinderCompFuel(6) = SignedIntConversion(receiveBytes(262), receiveBytes(263))
        compFactors.cylinderCompFuel(7) = SignedIntConversion(receiveBytes(264), receiveBytes(265))

        ' The same bytes 283-284 are decoded again into realTimeData.iacIgnitionComp with a
        ' divisor of 10, so a converted 55 is 55 here and 5.5 there.
        compFactors.iacIgnitionComp = SignedIntConversion(receiveBytes(283), receiveBytes(284))
        ' Byte 128 is also the fire-on-tooth-edge flag decoded earlier. This field is reassigned
        ' from bytes 530-531 under IAC Fuel Comp further down, so only that later value remains
        ' when the method returns.
        compFactors.iacFuelComp = SignedIntConversion(receiveBytes(128), receiveBytes(129))

        'Cylinder Comp Ignition
        compFactors.cylinderCompIgnition(0) = SignedIntConversion(receiveBytes(403), receiveBytes(404))
        ' The per-cylinder ignition comps sit much further into the packet than the fuel ones, in
        ' consecutive pairs from byte 403 to byte 418.
        compFactors.cylinderCompIgnition(1) = SignedIntConversion(receiveBytes(405), receiveBytes(406))
        compFactors.cylinderCompIgnition(2) = SignedIntConversion(receiveBytes(407), receiveBytes(408))
        compFactors.cylinderCompIgnition(3) = SignedIntConversion(receiveBytes(409), receiveBytes(410))
        compFactors.cylinderCompIgnition(4) = SignedIntConversion(receiveBytes(411), receiveBytes(412))
        compFactors.cylinderCompIgnition(5) = SignedIntConversion(receiveBytes(413), receiveBytes(414))
        compFactors.cylinderCompIgnition(6) = SignedIntConversion(receiveBytes(415), receiveBytes(416))
        compFactors.cylinderCompIgnition(7) = SignedIntConversion(receiveBytes(417), receiveBytes(418))

        'Lookup Load / RPM Fuel
        realTimeData.lookupLoad1Fuel = receiveBytes(240)
        ' Each lookup index is one byte, 0 to 255, and is never negative. These four bytes become
        ' the rpm and load indexes for the lambdaArray writes at the end, which is why
        ' IsLambdaCell still checks the upper bounds.
        realTimeData.lookupLoad2Fuel = receiveBytes(241)
        realTimeData.lookupRpm1Fuel = receiveBytes(242)
        realTimeData.lookupRpm2Fuel = receiveBytes(243)
        'Staged Flag
        realTimeData.stagedFlag = receiveBytes(248)
        ' Stored as a raw single byte with no interpretation here.
        realTimeData.random2SyncFlag = receiveBytes(249)

        ' Divided by 10, so a converted 125 becomes 12.5.
        realTimeData.tcDesiredValue = SignedIntConversion(receiveBytes(266), receiveBytes(267)) / 10

        'IAC Load
        realTimeData.iacLoad = SignedIntConversion(receiveBytes(268), receiveBytes(269))
        'IAC_state
        realTimeData.iacState = receiveBytes(270)
        'IAC Temp
        realTimeData.iacTemp = SignedIntConversion(receiveBytes(271), receiveBytes(272))
        'IAC Desired Position
        realTimeData.iacDesiredPosition = SignedIntConversion(receiveBytes(273), receiveBytes(274))
        'IAC Start Pos

        realTimeData.iacStartPosition = SignedIntConversion(receiveBytes(275), receiveBytes(276))


        'IAC Target RPM
        realTimeData.iacTargetRpm = SignedIntConversion(receiveBytes(277), receiveBytes(278))


        ' Byte 279 is also the first byte of the pair decoded next as the IAC nominal position.
        realTimeData.pulse2SyncFlag = receiveBytes(279)


        'IAC nominal Position
        realTimeData.iacNominalPosition = SignedIntConversion(receiveBytes(279), receiveBytes(280))
        'IAC Park Position
        realTimeData.iacParkPosition = SignedIntConversion(receiveBytes(281), receiveBytes(282))
        'IAC Ignition Comp
        realTimeData.iacIgnitionComp = SignedIntConversion(receiveBytes(283), receiveBytes(284)) / 10

        'Starting Comp State
        realTimeData.startingCompState = receiveBytes(287)
        'Starting Comp Time
        realTimeData.startingCompTime = (receiveBytes(288) * 256 + receiveBytes(289)) / 100
        'Starting Comp Decay Time
        realTimeData.startingCompDecayTime = (receiveBytes(290) * 256 + receiveBytes(291)) / 100
        'Starting Comp Delay Time
        realTimeData.startingCompDelayTime = (receiveBytes(292) * 256 + receiveBytes(293)) / 100
        'Starting COmp Temp
        realTimeData.startingCompTemp = SignedIntConversion(receiveBytes(294), receiveBytes(295))
        'Starting Comp Percent After Start
        realTimeData.startingCompPercentAfterStart = SignedIntConversion(receiveBytes(296), receiveBytes(297))
        'Starting Comp precent before start
        realTimeData.startingCompPercentBeforeStart = SignedIntConversion(receiveBytes(298), receiveBytes(299))
        'Lambda 2
        realTimeData.lambda2.cal = SignedIntConversion(receiveBytes(300), receiveBytes(301)) / 1000
        'Lambda 2 Short Term Fuel Compensation
        compFactors.lambda2Stf = SignedIntConversion(receiveBytes(302), receiveBytes(303))
        'MAF Reading
        realTimeData.maf.cal = SignedIntConversion(receiveBytes(304), receiveBytes(305)) / 50
        'MAF Load
        realTimeData.mafLoad.cal = SignedIntConversion(receiveBytes(306), receiveBytes(307)) / 100
        'MAF LOAD Rate
        realTimeData.mafLoadRate = SignedIntConversion(receiveBytes(308), receiveBytes(309)) / 50
        'MAF Input
        realTimeData.mafInput = SignedIntConversion(receiveBytes(310), receiveBytes(311))
        'Lambda Control Startup Delay Counter
        realTimeData.lambdaControlStartupDelayCounter = receiveBytes(312) * 256 + receiveBytes(313)
        'Lambda Control Time
        realTimeData.lcTime = SignedIntConversion(receiveBytes(314), receiveBytes(315)) / 100
        'Lambda Control State
        realTimeData.lcState = receiveBytes(316)
        'Lambda Control Rev Limit RPM
        realTimeData.lcRevLimitRpm = SignedIntConversion(receiveBytes(317), receiveBytes(318))
        'ShiftLight Ignition Cut Percent
        realTimeData.slIgnitionCutPercent = receiveBytes(319)

        'Accel State
        realTimeData.accelState = receiveBytes(320)
        'Accel Base Comp
        realTimeData.accelBaseComp = SignedIntConversion(receiveBytes(321), receiveBytes(322)) / 10
        'Accel Time
        realTimeData.accelTime = SignedIntConversion(receiveBytes(323), receiveBytes(324)) / 100
        'Accel Load Comp
        realTimeData.accelLoadComp = SignedIntConversion(receiveBytes(325), receiveBytes(326)) / 10
        'Accel Temp Comp
        realTimeData.accelTempComp = SignedIntConversion(receiveBytes(327), receiveBytes(328)) / 10

        'Accel RPM Conmp
        realTimeData.accelRpmComp = SignedIntConversion(receiveBytes(329), receiveBytes(330)) / 10
        'Accel Input
        realTimeData.accelInput = SignedIntConversion(receiveBytes(331), receiveBytes(332)) / 10
        'Accel Input Rate Of Change


        realTimeData.accelInputRateOfChange = SignedIntConversion(receiveBytes(333), receiveBytes(334))

        'Accel Input Rate Of Change Peak
        realTimeData.accelInputRateOfChangePeak = SignedIntConversion(receiveBytes(339), receiveBytes(340))

        ' The input, its rate of change and its peak are all assigned before this check, so all
        ' three are converted when the accel type is MAP. The accel RPM, temperature and fuel comp
        ' peak read afterwards are not affected.
        If engineData.accelType = ACCEL_TYPE_MAP Then
            ' The input was already divided by 10 before psi2kpa is applied, so the conversion
            ' works on the scaled value.
            realTimeData.accelInput = frmGlobal.psi2kpa(realTimeData.accelInput)
            ' The rate of change has no divisor before conversion, unlike the input itself.
            realTimeData.accelInputRateOfChange = frmGlobal.psi2kpa(realTimeData.accelInputRateOfChange)
            ' The peak from bytes 339-340 is converted the same way.
            realTimeData.accelInputRateOfChangePeak = frmGlobal.psi2kpa(realTimeData.accelInputRateOfChangePeak)
        End If


        'Accel RPM 
        realTimeData.accelRpm = SignedIntConversion(receiveBytes(335), receiveBytes(336))
        'Accel Temp
        realTimeData.accelTemp = frmGlobal.EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(337), receiveBytes(338))))
        'Accel Fuel Comp PEak

        realTimeData.accelFuelCompPeak = SignedIntConversion(receiveBytes(341), receiveBytes(342)) + 1000

        ' The signed peak is offset by 1000 and then floored at zero: a converted -1200 becomes
        ' -200 and then 0, while 250 becomes 1250.
        If realTimeData.accelFuelCompPeak < 0 Then realTimeData.accelFuelCompPeak = 0

        'RPM Rate of Change
        realTimeData.rpmRateOfChange = SignedIntConversion(receiveBytes(345), receiveBytes(346))
        'TPS Rate OF Change
        realTimeData.tpsRateOfChange = SignedIntConversion(receiveBytes(347), receiveBytes(348))
        'MAP Rate Of Change
        realTimeData.mapRateOfChange = SignedIntConversion(receiveBytes(349), receiveBytes(350))

        ' The fuel pump on and delay flags are single bytes stored unscaled.
        realTimeData.fuelPumpOnFlag = receiveBytes(351)
        ' Stored unscaled from byte 352, right after the pump on flag.
        realTimeData.fuelPumpDelayFalg = receiveBytes(352)
        'Fuel Pump Disable 2
        realTimeData.fuelPumpDisable2 = receiveBytes(353)
        'Fuel Pump Disable 1
        realTimeData.fuelPumpDisable1 = receiveBytes(354)

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(0) = SignedIntConversion(receiveBytes(355), receiveBytes(356))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(0) = SignedIntConversion(receiveBytes(357), receiveBytes(358))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(1) = SignedIntConversion(receiveBytes(359), receiveBytes(360))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(1) = SignedIntConversion(receiveBytes(361), receiveBytes(362))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(2) = SignedIntConversion(receiveBytes(363), receiveBytes(364))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(2) = SignedIntConversion(receiveBytes(365), receiveBytes(366))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(3) = SignedIntConversion(receiveBytes(367), receiveBytes(368))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(3) = SignedIntConversion(receiveBytes(369), receiveBytes(370))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(4) = SignedIntConversion(receiveBytes(371), receiveBytes(372))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(4) = SignedIntConversion(receiveBytes(373), receiveBytes(374))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(5) = SignedIntConversion(receiveBytes(375), receiveBytes(376))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(5) = SignedIntConversion(receiveBytes(377), receiveBytes(378))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(6) = SignedIntConversion(receiveBytes(379), receiveBytes(380))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(6) = SignedIntConversion(receiveBytes(381), receiveBytes(382))

        'pwmCtrlMeasured
        realTimeData.pwmCtrlMeasured(7) = SignedIntConversion(receiveBytes(383), receiveBytes(384))
        'pwmCtrlDesired
        realTimeData.pwmCtrlDesired(7) = SignedIntConversion(receiveBytes(385), receiveBytes(386))


        'pwmCtrlError
        realTimeData.pwmCtrlError(0) = SignedIntConversion(receiveBytes(465), receiveBytes(466))
        'pwmCtrlError
        realTimeData.pwmCtrlError(1) = SignedIntConversion(receiveBytes(467), receiveBytes(468))
        'pwmCtrlError
        realTimeData.pwmCtrlError(2) = SignedIntConversion(receiveBytes(469), receiveBytes(470))
        'pwmCtrlError
        realTimeData.pwmCtrlError(3) = SignedIntConversion(receiveBytes(471), receiveBytes(472))
        'pwmCtrlError
        realTimeData.pwmCtrlError(4) = SignedIntConversion(receiveBytes(473), receiveBytes(474))
        'pwmCtrlError
        realTimeData.pwmCtrlError(5) = SignedIntConversion(receiveBytes(475), receiveBytes(476))
        'pwmCtrlError
        realTimeData.pwmCtrlError(6) = SignedIntConversion(receiveBytes(477), receiveBytes(478))
        'pwmCtrlError
        realTimeData.pwmCtrlError(7) = SignedIntConversion(receiveBytes(479), receiveBytes(480))

        ' Called only after the measured, desired and error values for all eight PWM channels are
        ' stored, so it sees this packet's values for all three arrays; the PWM state, time and
        ' feed-forward fields decoded later still hold the previous packet's values at this point.
        calPwmCtrlData()


        'UAV Fuel Flow
        realTimeData.uavFuelFlow = receiveBytes(343) * 256 + receiveBytes(344)
        'UAV Fuel Consumption
        realTimeData.uavFuelConsumption = ((receiveBytes(387) * 256.0# + receiveBytes(388)) * 256.0# + receiveBytes(389)) * 256.0# + receiveBytes(390)

        ' The four bytes 387-390 are combined with the first byte most significant, in Double
        ' arithmetic because of the 256.0# literal, so a first byte of 128 or more cannot overflow
        ' Integer. The result is then divided by 2 and by 3600: a raw total of 7200 gives 1.
        realTimeData.uavFuelConsumption = realTimeData.uavFuelConsumption / 2 / 3600
        realTimeData.uavFuelConsumption = realTimeData.uavFuelConsumption

        'UAV CAM MAP units
        realTimeData.uavMapUnits = frmGlobal.EcuUnitsToPressure(CShort(SignedIntConversion(receiveBytes(393), receiveBytes(394))))
        'UAV Fuel Correction factor
        realTimeData.uavFuelCorrectionFactor = (receiveBytes(395) * 256 + receiveBytes(396)) / 1000
        'Lambda Transport Delay
        realTimeData.lambdaTransportDelay = CShort(SignedIntConversion(receiveBytes(391), receiveBytes(392)))
        'Digital Input frequency
        realTimeData.digitalInputFrequency(4).cal = SignedIntConversion(receiveBytes(397), receiveBytes(398)) / 2
        ' These three frequencies use a divisor of 2, so a converted 500 gives 250, unlike the
        ' divisor of 5 for frequencies 0-3.
        realTimeData.digitalInputFrequency(5).cal = SignedIntConversion(receiveBytes(399), receiveBytes(400)) / 2
        realTimeData.digitalInputFrequency(6).cal = SignedIntConversion(receiveBytes(401), receiveBytes(402)) / 2

        'PWM State
        realTimeData.pwmState(0) = receiveBytes(419)
        ' Each PWM state entry is one unscaled byte from bytes 419-426.
        realTimeData.pwmState(1) = receiveBytes(420)
        realTimeData.pwmState(2) = receiveBytes(421)
        realTimeData.pwmState(3) = receiveBytes(422)
        realTimeData.pwmState(4) = receiveBytes(423)
        realTimeData.pwmState(5) = receiveBytes(424)
        realTimeData.pwmState(6) = receiveBytes(425)
        realTimeData.pwmState(7) = receiveBytes(426)
        'PWM Time
        realTimeData.pwmTime(0) = SignedIntConversion(receiveBytes(427), receiveBytes(428)) / 100
        ' Each PWM time is divided by 100, so a converted 250 gives 2.5.
        realTimeData.pwmTime(1) = SignedIntConversion(receiveBytes(429), receiveBytes(430)) / 100
        realTimeData.pwmTime(2) = SignedIntConversion(receiveBytes(431), receiveBytes(432)) / 100
        realTimeData.pwmTime(3) = SignedIntConversion(receiveBytes(433), receiveBytes(434)) / 100
        realTimeData.pwmTime(4) = SignedIntConversion(receiveBytes(435), receiveBytes(436)) / 100
        realTimeData.pwmTime(5) = SignedIntConversion(receiveBytes(437), receiveBytes(438)) / 100
        realTimeData.pwmTime(6) = SignedIntConversion(receiveBytes(439), receiveBytes(440)) / 100
        realTimeData.pwmTime(7) = SignedIntConversion(receiveBytes(441), receiveBytes(442)) / 100
        'Test Injector Counter
        realTimeData.testInjectorCounter = receiveBytes(443) * 256 + receiveBytes(444)
        'Test Injector Status
        realTimeData.testInjectorStatus = receiveBytes(445)
        'Shift Light Speed
        realTimeData.slSpeed = receiveBytes(446) * 256 + receiveBytes(447)
        'Shift Light State
        realTimeData.slState = receiveBytes(448)


        'User Analog[0] userRaw
        realTimeData.userAnalog(0).userRaw = SignedIntConversion(receiveBytes(449), receiveBytes(450))
        'User Analog[1] userRaw
        realTimeData.userAnalog(1).userRaw = SignedIntConversion(receiveBytes(451), receiveBytes(452))
        'User Analog[2] userRaw
        realTimeData.userAnalog(2).userRaw = SignedIntConversion(receiveBytes(453), receiveBytes(454))
        'User Analog[3] userRaw
        realTimeData.userAnalog(3).userRaw = SignedIntConversion(receiveBytes(455), receiveBytes(456))
        'User Analog[4] userRaw
        realTimeData.userAnalog(4).userRaw = SignedIntConversion(receiveBytes(457), receiveBytes(458))
        'User Analog[5] userRaw
        realTimeData.userAnalog(5).userRaw = SignedIntConversion(receiveBytes(459), receiveBytes(460))
        'User Analog[6] userRaw
        realTimeData.userAnalog(6).userRaw = SignedIntConversion(receiveBytes(461), receiveBytes(462))
        'User Analog[7] userRaw
        realTimeData.userAnalog(7).userRaw = SignedIntConversion(receiveBytes(463), receiveBytes(464))


        'LC Ignition Comp
        compFactors.lcIgnitionComp = SignedIntConversion(receiveBytes(481), receiveBytes(482))


        'Lambda 1 Raw
        realTimeData.lambda1.raw = ((receiveBytes(492) * 256) + receiveBytes(493)) / 64
        'Lambda 2 Raw
        realTimeData.lambda2.raw = ((receiveBytes(494) * 256) + receiveBytes(495)) / 64


        'UAV Cylinder Temp 1
        realTimeData.uavCylinderTemp1 = SignedIntConversion(receiveBytes(496), receiveBytes(497)) / 10
        'UAV Cylinder Temp 2
        realTimeData.uavCylinderTemp2 = SignedIntConversion(receiveBytes(498), receiveBytes(499)) / 10
        'UAV Exhaust Temp 1
        realTimeData.uavExhaustTemp1 = SignedIntConversion(receiveBytes(500), receiveBytes(501)) / 10
        'UAV Exhaust Temp 2
        realTimeData.uavExhaustTemp2 = SignedIntConversion(receiveBytes(502), receiveBytes(503)) / 10

        ' When systemTempType is 0, the four cylinder and exhaust temperatures already divided by
        ' 10 are scaled by 9/5 and offset by 32.2. A decoded 100.0 becomes 212.2. Any other type
        ' leaves them as decoded.
        If engineData.systemTempType = 0 Then
            ' The conversion is applied in place, so it must run exactly once per packet after the
            ' divided values are stored.
            realTimeData.uavCylinderTemp1 = realTimeData.uavCylinderTemp1 * 9 / 5 + 32.2
            realTimeData.uavCylinderTemp2 = realTimeData.uavCylinderTemp2 * 9 / 5 + 32.2
            realTimeData.uavExhaustTemp1 = realTimeData.uavExhaustTemp1 * 9 / 5 + 32.2
            realTimeData.uavExhaustTemp2 = realTimeData.uavExhaustTemp2 * 9 / 5 + 32.2
        End If


        'Barometer Raw

        realTimeData.barometer.raw = (receiveBytes(504) * 256 + receiveBytes(505)) / 64
        'Data Acq sub-sector

        realTimeData.dataAcqSubSector = receiveBytes(506) * 256 + receiveBytes(507)
        'Data Sub-Sub
        realTimeData.dataAcqSubSubSector = receiveBytes(508)
        ' The page number puts 16 sub-sub-sectors in each sub-sector: sub-sector 3 with
        ' sub-sub-sector 5 gives page 53. A sub-sub-sector byte of 16 or more runs into the next
        ' sub-sector's numbers.
        realTimeData.dataAcqPage = realTimeData.dataAcqSubSector * 16 + realTimeData.dataAcqSubSubSector

        'PWM feed Forward()
        realTimeData.pwmFeedForward(0) = receiveBytes(509)
        ' The PWM feed-forward values are single unscaled bytes from the consecutive bytes
        ' 509-516.
        realTimeData.pwmFeedForward(1) = receiveBytes(510)
        realTimeData.pwmFeedForward(2) = receiveBytes(511)
        realTimeData.pwmFeedForward(3) = receiveBytes(512)
        realTimeData.pwmFeedForward(4) = receiveBytes(513)
        realTimeData.pwmFeedForward(5) = receiveBytes(514)
        realTimeData.pwmFeedForward(6) = receiveBytes(515)
        realTimeData.pwmFeedForward(7) = receiveBytes(516)

        'IAC Adaptive Offset
        realTimeData.iacAdaptiveOffset = SignedIntConversion(receiveBytes(517), receiveBytes(518))


        'Lambda Control temp Units
        realTimeData.lambdaControlTempUnits = frmGlobal.EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(519), receiveBytes(520))))

        'User Input Ignition Cut Percent
        realTimeData.userInputIgnitionCutPercent(0) = receiveBytes(521)
        ' The per-input ignition cut percents are single bytes 521-528, followed by the overall
        ' cut percent in byte 529.
        realTimeData.userInputIgnitionCutPercent(1) = receiveBytes(522)
        realTimeData.userInputIgnitionCutPercent(2) = receiveBytes(523)
        realTimeData.userInputIgnitionCutPercent(3) = receiveBytes(524)
        realTimeData.userInputIgnitionCutPercent(4) = receiveBytes(525)
        realTimeData.userInputIgnitionCutPercent(5) = receiveBytes(526)
        realTimeData.userInputIgnitionCutPercent(6) = receiveBytes(527)
        realTimeData.userInputIgnitionCutPercent(7) = receiveBytes(528)
        'Ignition Cut Percent
        realTimeData.ignitionCutPercent = receiveBytes(529)

        'IAC Fuel Comp
        realTimeData.iacFuelComp = SignedIntConversion(receiveBytes(530), receiveBytes(531)) / 10
        ' The same bytes are kept twice: divided by 10 in realTimeData and unscaled in
        ' compFactors, so a converted 35 gives 3.5 and 35. This replaces the compFactors value
        ' taken from bytes 128-129 earlier.
        compFactors.iacFuelComp = SignedIntConversion(receiveBytes(530), receiveBytes(531))

        'IAC Bump Fuel Comp
        realTimeData.iacBumpFuelComp = SignedIntConversion(receiveBytes(536), receiveBytes(537)) / 10
        ' The bump fuel comp is also stored both divided by 10 and unscaled. Its bytes 536-537
        ' come after the min and max positions in the packet, though it is decoded before them.
        compFactors.iacBumpFuelComp = SignedIntConversion(receiveBytes(536), receiveBytes(537))

        'IAC Min Position
        realTimeData.iacMinPosition = SignedIntConversion(receiveBytes(532), receiveBytes(533))
        'IAC Max Position
        realTimeData.iacMaxPosition = SignedIntConversion(receiveBytes(534), receiveBytes(535))
        'Oil Injection Pulse Per Minute
        realTimeData.oilInjectionPulsePerMin = receiveBytes(538) * 256 + receiveBytes(539)

        'Speedo Speed 
        realTimeData.speedoSpeed = SignedIntConversion(receiveBytes(540), receiveBytes(541)) / 10 * 60 / 88

        ' Divided by 5 like digital input frequencies 0-3. The speedo speed above is divided by 10
        ' and scaled by 60/88, so a converted 880 becomes 88 and then 60.
        realTimeData.speedoFrequency = SignedIntConversion(receiveBytes(542), receiveBytes(543)) / 5

        'Hbridge State
        realTimeData.hbridgeState(0) = receiveBytes(544)
        'Hbridge Magnitude
        realTimeData.hbridgeMag(0) = receiveBytes(545) / 2
        'Hbridge Direction
        realTimeData.hbridgeDir(0) = receiveBytes(546)
        'Hbridge State 2
        realTimeData.hbridgeState(1) = receiveBytes(547)
        'Hbridge Magnitude
        realTimeData.hbridgeMag(1) = receiveBytes(548) / 2
        'Hbridge Direction
        realTimeData.hbridgeDir(1) = receiveBytes(549)
        'Hbridge State 3
        realTimeData.hbridgeState(2) = receiveBytes(550)
        'Hbridge Magnitude
        realTimeData.hbridgeMag(2) = receiveBytes(551) / 2
        'Hbridge Direction
        realTimeData.hbridgeDir(2) = receiveBytes(552)
        'Hbridge State 4
        realTimeData.hbridgeState(3) = receiveBytes(553)
        'Hbridge Magnitude
        realTimeData.hbridgeMag(3) = receiveBytes(554) / 2
        'Hbridge Direction
        realTimeData.hbridgeDir(3) = receiveBytes(555)


        ' Applies only when lambdaDisplayType is 1. Lambda 1, lambda 2 and the desired lambda are
        ' multiplied by the ratio for the active table set and divided by 100: a lambda of 1.000
        ' with a ratio of 1470 becomes 14.7.
        If engineData.lambdaDisplayType = 1 Then
            ' Relies on usingSecondaryTablesFlag having been refreshed from systemStatus1 earlier
            ' in this call, so the ratio always matches the current packet.
            If usingSecondaryTablesFlag Then
                ' Scaled in place, so the secondary ratio is applied once per decode of a freshly
                ' read value.
                realTimeData.lambda1.cal = realTimeData.lambda1.cal * engineData.lambdaSecondaryStochRatio / 100
                realTimeData.lambda2.cal = realTimeData.lambda2.cal * engineData.lambdaSecondaryStochRatio / 100
                realTimeData.lambdaControlDesiredLambda.cal = realTimeData.lambdaControlDesiredLambda.cal * engineData.lambdaSecondaryStochRatio / 100
            Else
                ' The primary ratio is used whenever the secondary table bit is clear.
                realTimeData.lambda1.cal = realTimeData.lambda1.cal * engineData.lambdaPrimaryStochRatio / 100
                realTimeData.lambda2.cal = realTimeData.lambda2.cal * engineData.lambdaPrimaryStochRatio / 100
                realTimeData.lambdaControlDesiredLambda.cal = realTimeData.lambdaControlDesiredLambda.cal * engineData.lambdaPrimaryStochRatio / 100
            End If
        End If

        ' The lambda 1 reading, after any display scaling above, is written into every cell formed
        ' by the two fuel rpm indexes and the two fuel load indexes, so up to four cells get the
        ' same value. When both rpm or both load indexes are equal, the same cell is simply
        ' written more than once.
        If IsLambdaCell(realTimeData.lookupRpm1Fuel, realTimeData.lookupLoad1Fuel) Then
            lambdaArray(realTimeData.lookupRpm1Fuel, realTimeData.lookupLoad1Fuel) = realTimeData.lambda1.cal
        End If
        ' Same reading, first rpm index with the second load index; skipped if either index falls
        ' outside the array.
        If IsLambdaCell(realTimeData.lookupRpm1Fuel, realTimeData.lookupLoad2Fuel) Then
            lambdaArray(realTimeData.lookupRpm1Fuel, realTimeData.lookupLoad2Fuel) = realTimeData.lambda1.cal
        End If
        ' Same reading, second rpm index with the first load index.
        If IsLambdaCell(realTimeData.lookupRpm2Fuel, realTimeData.lookupLoad1Fuel) Then
            lambdaArray(realTimeData.lookupRpm2Fuel, realTimeData.lookupLoad1Fuel) = realTimeData.lambda1.cal
        End If
        ' Same reading, second rpm index with the second load index. Lambda 2 is never stored into
        ' lambdaArray.
        If IsLambdaCell(realTimeData.lookupRpm2Fuel, realTimeData.lookupLoad2Fuel) Then
            lambdaArray(realTimeData.lookupRpm2Fuel, realTimeData.lookupLoad2Fuel) = realTimeData.lambda1.cal
        End If


        ' Called last, after every field, the lambda display scaling and the lambdaArray writes,
        ' so it sees only values from this packet.
        CalUserData()
    End Sub
End Module
