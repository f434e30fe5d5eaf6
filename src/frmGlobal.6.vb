' Shared helpers for the tuning data held in engineData and arrayData. They build the load-axis
' breakpoints and their text labels, preset MAP sensor, barometer and thermistor calibration
' values, and build temperatureArray from three thermistor calibration points. The rest are small
' byte, string, hex, voltage and pressure conversions. createLoadControlDefaults fills loadArray
' first and then calls SetupLoadLabels, because the labels are derived from the breakpoints.
' ComputeTemperatureArray reads the resistance points that pickThermistorResistance or the user
' stored in tempSensorResistance, and uses computeInverse and computeDeterminate to solve its
' curve fit.
Option Explicit On

Imports System.IO
Imports System.Text


Partial Module frmGlobal

    ''' <summary>
    ''' Positions in loadControlArray, kept in engineData.loadType; TPS 0 and MAP 1 as for VVC.
    ''' </summary>
    Public Const LOAD_TYPE_MAP As Byte = 1
    Public Const LOAD_TYPE_TPS As Byte = 0
    Public Const LOAD_TYPE_MAF As Byte = 2


    ' map sensor pressure ranges
    Public Const MAP_SENSOR_TYPE_NONE As Byte = 0
    ''' <summary>
    ''' With this code, pickMapCalValues leaves the stored calibration values untouched instead of
    ''' applying a preset.
    ''' </summary>
    Public Const MAP_SENSOR_TYPE_USER_DEFINED As Byte = 1
    Public Const MAP_SENSOR_TYPE_1_ATM As Byte = 2
    Public Const MAP_SENSOR_TYPE_2_ATM As Byte = 3
    Public Const MAP_SENSOR_TYPE_3_ATM As Byte = 4
    Public Const MAP_SENSOR_TYPE_YAMAHA_1 As Byte = 5
    Public Const MAP_SENSOR_TYPE_YAHAHA_2 As Byte = 6
    Public Const MAP_SENSOR_TYPE_KAWASAKI_1 As Byte = 7
    ''' <summary>
    ''' The four FREQ types get the same preset pair in pickMapCalValues.
    ''' </summary>
    Public Const MAP_SENSOR_TYPE_FREQ_1 As Byte = 8
    Public Const MAP_SENSOR_TYPE_FREQ_2 As Byte = 9
    Public Const MAP_SENSOR_TYPE_FREQ_3 As Byte = 10
    Public Const MAP_SENSOR_TYPE_FREQ_4 As Byte = 11

    ''' <summary>
    ''' Integer-divides by REV_LIMIT_BOOST_BIT; CByte throws OverflowException if the quotient
    ''' exceeds 255.
    ''' </summary>
    Public Function HighByteUI(ByVal data As UInt16) As Byte
        Return CByte(data \ REV_LIMIT_BOOST_BIT)
    End Function

    ''' <summary>
    ''' VB "/" is floating-point division, so a count is scaled over 1024 steps to 5 V: 512 gives
    ''' 2.5.
    ''' </summary>
    Public Function BitsToVolts(ByVal data As UInt16) As Single
        Return CSng(data / 1024 * 5)
    End Function

    ''' <summary>
    ''' Same scaling but to a 22 full scale: 512 gives 11.
    ''' </summary>
    Public Function BitsToVolts22(ByVal data As UInt16) As Single
        Return CSng(data / 1024 * 22)
    End Function

    Public Sub setupRpmLables()
        Dim i As Integer
        ' The loop is inclusive, so rpmArray and rpmLabels need rpmPoints + 1 elements.
        For i = 0 To arrayData.rpmPoints
            'sets up text labels being used for horizontal values
            arrayData.rpmLabels(i) = arrayData.rpmArray(i).ToString(arrayData.rpmFormat)
        Next
    End Sub

    ''' <summary>
    ''' Each branch records the format in loadFormat and writes the labels in reverse order:
    ''' loadArray(0) goes to loadLabels(loadPoints), so with loadPoints = 3, i = 0 lands at index 3
    ''' and the lowest load ends up last. An unknown loadType leaves labels and format unchanged.
    ''' CShort throws OverflowException for breakpoints above 32767.
    ''' </summary>
    Public Sub SetupLoadLabels()
        Dim i As Integer

        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                arrayData.loadFormat = "F1"

                For i = 0 To arrayData.loadPoints
                    'sets up text labels being used for vertical values
                    arrayData.loadLabels(arrayData.loadPoints - i) = (EcuUnitsToPercent(CShort(arrayData.loadArray(i)))).ToString("F1")
                Next

            Case LOAD_TYPE_MAP
                arrayData.loadFormat = "F2"

                For i = 0 To arrayData.loadPoints
                    'sets up text labels being used for vertical values
                    arrayData.loadLabels(arrayData.loadPoints - i) = (EcuUnitsToPressure(CShort(arrayData.loadArray(i)))).ToString("F2")
                Next

            Case LOAD_TYPE_MAF
                arrayData.loadFormat = "F2"

                For i = 0 To arrayData.loadPoints
                    'sets up text labels being used for vertical values
                    arrayData.loadLabels(arrayData.loadPoints - i) = (EcuUnitsToGramsPerRev(CShort(arrayData.loadArray(i)))).ToString("F2")
                Next


        End Select
    End Sub

    ''' <summary>
    ''' Builds evenly spaced breakpoints. Despite the names, lower is the first value and upper is
    ''' the step. Example, MAP with systemPressureType 0 and a 2 ATM sensor: points 0 to 3 are 2.5,
    ''' 3.5, 4.5 and 5.5 before PressureToEcuUnits converts them.
    ''' </summary>
    Public Sub createLoadControlDefaults()
        Dim lower As Single = 0
        Dim upper As Single = 1
        Dim i As Integer

        Select Case engineData.loadType

            Case LOAD_TYPE_MAP

                ' systemPressureType 0 selects the small start and step set; any other value
                ' selects the set based on 10.0.
                If engineData.systemPressureType = 0 Then
                    Select Case engineData.mapSensorType
                        Case MAP_SENSOR_TYPE_2_ATM
                            lower = 2.5
                            upper = 1.0
                        Case MAP_SENSOR_TYPE_3_ATM
                            lower = 2.5
                            upper = 1.5
                        ' Every MAP sensor type other than 2 ATM and 3 ATM, including none, uses
                        ' the smallest step.
                        Case Else
                            lower = 2.5
                            upper = 0.5
                    End Select

                    For i = 0 To arrayData.loadPoints
                        arrayData.loadArray(i) = CUShort(PressureToEcuUnits(lower + upper * (i)))
                    Next i
                Else
                    Select Case engineData.mapSensorType
                        Case MAP_SENSOR_TYPE_2_ATM
                            lower = 10.0
                            upper = 7.6
                        Case MAP_SENSOR_TYPE_3_ATM
                            lower = 10.0
                            upper = 11.4
                        Case Else
                            lower = 10.0
                            upper = 3.8
                    End Select

                    For i = 0 To arrayData.loadPoints
                        arrayData.loadArray(i) = CUShort(PressureToEcuUnits(lower + upper * (i)))
                    Next i
                End If


            ' Point i is i * 4 percent, so i = 10 gives 40 before conversion to ECU units.
            Case LOAD_TYPE_TPS
                For i = 0 To arrayData.loadPoints
                    arrayData.loadArray(i) = CUShort(PercentToEcuUnits(i * 4))
                Next i


            ' Point i is i * 0.5 grams per rev, so i = 6 gives 3.0.
            Case LOAD_TYPE_MAF
                For i = 0 To arrayData.loadPoints
                    arrayData.loadArray(i) = CUShort(GramsPerRevToEcuUnits(CSng(i * 0.5)))
                Next i


        End Select

        'Now configure labels
        SetupLoadLabels()


        ' Only grid windows that are currently visible are set up again, so they show the new axis
        ' immediately.
        If frmMain.frmFuelGrid.Visible = True Then frmMain.frmFuelGrid.SetupWindow()
        If frmMain.frmIgnitionGrid.Visible = True Then frmMain.frmIgnitionGrid.SetupWindow()
        If frmMain.frmDesiredLambdaGrid.Visible = True Then frmMain.frmDesiredLambdaGrid.SetupWindow()

    End Sub

    ''' <summary>
    ''' Hex returns no leading zero, so values below 16 get one: 10 gives "0A", 171 gives "AB".
    ''' </summary>
    Public Function hex1(ByVal x As Byte) As String
        ' returns a 2 digit hex string
        If x < 16 Then
            hex1 = "0" & Hex(x)
        Else
            hex1 = Hex(x)
        End If
    End Function

    ''' <summary>
    ''' Returns the four bytes BinaryWriter writes for a Single, which are always little-endian;
    ''' ByteArrayToSingle reverses this.
    ''' </summary>
    Public Function SingleToByteArray(ByVal data As Single) As Byte()

        Using memStream As New MemoryStream()
            Using binWriter As New BinaryWriter(memStream)

                binWriter.Write(data)
                ' ToArray is read inside the Using blocks, before the writer and stream are
                ' disposed.
                Return memStream.ToArray()
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Reads the first four bytes as a little-endian Single and ignores any extra bytes; fewer than
    ''' four bytes throw EndOfStreamException.
    ''' </summary>
    Public Function ByteArrayToSingle(ByVal data As Byte()) As Single

        Using memStream As New MemoryStream(data)
            Using bRead As BinaryReader = New BinaryReader(memStream)

                Return bRead.ReadSingle()
            End Using
        End Using

    End Function

    Public Function StringToByteArray(ByVal tmpStr As String) As Byte()
        'Converts a String value into a Byte Array
        Dim tmpVal As UTF8Encoding = New UTF8Encoding()
        ' Characters outside ASCII encode to several bytes each, so the result can be longer than
        ' the string.
        Dim tmpBytes As Byte() = tmpVal.GetBytes(tmpStr)
        ' commas are replaced by spaces
        Dim i As Integer
        ' Byte 44 is a comma and 32 is a space. An empty string gives an empty array, whose UBound
        ' is -1, so the loop is skipped.
        For i = 0 To UBound(tmpBytes, 1)
            If tmpBytes(i) = 44 Then
                tmpBytes(i) = 32
            End If
        Next

        Return tmpBytes
    End Function

    ''' <summary>
    ''' Maps each byte through Chr. Bytes above 127 are read with the system ANSI code page, so this
    ''' undoes StringToByteArray only for ASCII text. An empty array returns "".
    ''' </summary>
    Public Function ByteArrayToString(ByVal dataArray() As Byte) As String
        'converts an Ascii Byte Array into a String
        Dim tmpStr As String = ""
        Dim i As Integer

        For i = 0 To UBound(dataArray, 1)
            tmpStr = tmpStr & Chr(dataArray(i))
        Next

        Return tmpStr
    End Function

    ''' <summary>
    ''' Right-pads with spaces up to length; longer strings come back unchanged, not cut. For
    ''' example, ("AB", 5) gives "AB   ".
    ''' </summary>
    Public Function padEnd(ByVal tmpStr As String, ByVal length As Integer) As String
        padEnd = tmpStr
        If Len(padEnd) < length Then
            padEnd = tmpStr & Space(length - Len(padEnd))
        End If
        Return padEnd
    End Function

    ''' <summary>
    ''' Left-pads with spaces up to length, so ("7", 3) gives "  7"; longer strings come back
    ''' unchanged.
    ''' </summary>
    Public Function pad(ByVal tmpStr As String, ByVal length As Integer) As String
        pad = tmpStr
        If Len(pad) < length Then
            pad = Space(length - Len(pad)) & tmpStr
        End If
        Return pad
    End Function

    ''' <summary>
    ''' Uses the ratio of one standard atmosphere in each unit, so 101.325 gives 14.696; psi2kpa
    ''' applies the inverse ratio.
    ''' </summary>
    Public Function kpa2psi(ByVal kpa As Single) As Single
        Return CSng(kpa * 14.696 / 101.325)
    End Function

    Public Function psi2kpa(ByVal psi As Single) As Single
        Return CSng(psi * 101.325 / 14.696)
    End Function

    ''' <summary>
    ''' The parameters are Object, so the Select and the comparisons below are late-bound. The
    ''' preset pair is passed through kpa2psi and rounded by CShort before storing. For example,
    ''' 1977 times 14.696 / 101.325 is about 286.7, which is stored as 287. An unknown type shows a
    ''' message and then stores the zero defaults of the locals.
    ''' </summary>
    Public Sub pickMapCalValues(ByVal sensorType As Object, ByVal channelIndex As Object)

        Dim lowerCalValue As Int16
        Dim upperCalValue As Int16

        Select Case sensorType
            Case MAP_SENSOR_TYPE_NONE
                upperCalValue = 0
                lowerCalValue = 0
            Case MAP_SENSOR_TYPE_USER_DEFINED
                'do nothing - use set value or prev set value
            Case MAP_SENSOR_TYPE_1_ATM
                lowerCalValue = 1977
                upperCalValue = 9531
            Case MAP_SENSOR_TYPE_2_ATM
                lowerCalValue = 2800
                upperCalValue = 18800
            Case MAP_SENSOR_TYPE_3_ATM
                lowerCalValue = 3255
                upperCalValue = 28412
            Case MAP_SENSOR_TYPE_KAWASAKI_1
                lowerCalValue = 1189
                upperCalValue = 11409
            Case MAP_SENSOR_TYPE_YAMAHA_1
                lowerCalValue = -98
                upperCalValue = 12937
            Case MAP_SENSOR_TYPE_YAHAHA_2
                lowerCalValue = 1247
                upperCalValue = 11129
            Case MAP_SENSOR_TYPE_FREQ_1
                lowerCalValue = 15010
                upperCalValue = 8170
            Case MAP_SENSOR_TYPE_FREQ_2
                lowerCalValue = 15010
                upperCalValue = 8170
            Case MAP_SENSOR_TYPE_FREQ_3
                lowerCalValue = 15010
                upperCalValue = 8170
            Case MAP_SENSOR_TYPE_FREQ_4
                lowerCalValue = 15010
                upperCalValue = 8170
            Case Else
                MsgBox("unknown Map Type")
        End Select

        'kPa to psi conversion
        lowerCalValue = CShort(kpa2psi(lowerCalValue))
        upperCalValue = CShort(kpa2psi(upperCalValue))

        ' Channel 0 writes the MAP sensor fields; any other channel index writes the barometer
        ' fields. USER_DEFINED skips both, so the values already set stay.
        If sensorType <> MAP_SENSOR_TYPE_USER_DEFINED Then
            If channelIndex = 0 Then
                engineData.mapSensorLowerCal = lowerCalValue
                engineData.mapSensorUpperCal = upperCalValue
            Else
                engineData.barometerLowerCal = lowerCalValue
                engineData.barometerUpperCal = upperCalValue
            End If
        End If

        ' finally, if a user defined sensor is selected for the barometer
        '  and a barometer channel is set, put in some default values..

        If channelIndex = 1 Then 'baro
            If sensorType = MAP_SENSOR_TYPE_USER_DEFINED Then
                ' These barometer defaults are written after the preset step and are not passed
                ' through kpa2psi.
                If engineData.barometerChannel >= 10 Then
                    engineData.barometerLowerCal = 8950
                    engineData.barometerUpperCal = 15700
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes three resistance points, in ECU units, into the channel's row of
    ''' tempSensorResistance. ComputeTemperatureArray pairs columns 0, 1 and 2 with 0, 20 and 80
    ''' degrees C. Type 1 leaves the row unchanged. Types 0 and 2 share one set, and types 7 to 9
    ''' share another. An unknown type only shows a message.
    ''' </summary>
    Public Sub pickThermistorResistance(ByVal sensorType As Byte, ByVal channelIndex As Byte)
        Select Case sensorType
            Case 0
                engineData.tempSensorResistance(channelIndex, 0) = 9256
                engineData.tempSensorResistance(channelIndex, 1) = 3457
                engineData.tempSensorResistance(channelIndex, 2) = 329

            Case 1

            Case 2
                engineData.tempSensorResistance(channelIndex, 0) = 9256
                engineData.tempSensorResistance(channelIndex, 1) = 3457
                engineData.tempSensorResistance(channelIndex, 2) = 329
            Case 3
                engineData.tempSensorResistance(channelIndex, 0) = 9516
                engineData.tempSensorResistance(channelIndex, 1) = 3555
                engineData.tempSensorResistance(channelIndex, 2) = 338
            Case 4
                engineData.tempSensorResistance(channelIndex, 0) = 9750
                engineData.tempSensorResistance(channelIndex, 1) = 3747
                engineData.tempSensorResistance(channelIndex, 2) = 377
            Case 5
                engineData.tempSensorResistance(channelIndex, 0) = 6310
                engineData.tempSensorResistance(channelIndex, 1) = 2469
                engineData.tempSensorResistance(channelIndex, 2) = 254
            Case 6
                engineData.tempSensorResistance(channelIndex, 0) = 6200
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 270
            Case 7
                engineData.tempSensorResistance(channelIndex, 0) = 5896
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323
            Case 8
                engineData.tempSensorResistance(channelIndex, 0) = 5896
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323
            Case 9
                engineData.tempSensorResistance(channelIndex, 0) = 5896
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323
            Case 10
                engineData.tempSensorResistance(channelIndex, 0) = 6552
                engineData.tempSensorResistance(channelIndex, 1) = 2587
                engineData.tempSensorResistance(channelIndex, 2) = 281
            Case Else
                MsgBox("error: pickThermistorArray")

        End Select
    End Sub

    ''' <summary>
    ''' Above 15000 each unit counts double: 20000 gives 15000 + 5000 * 2 = 25000. The subtraction
    ''' runs in Integer, so 65535 gives 116070 without overflow.
    ''' </summary>
    Public Function EcuUnitsToTempResistance(ByVal data As UInt16) As Single
        If data > 15000US Then
            Return CSng(15000 + (data - 15000) * 2)
        Else
            Return data
        End If
    End Function

    ''' <summary>
    ''' Inverse of EcuUnitsToTempResistance: 25000 gives 20000. CUShort rounds and throws for
    ''' results outside 0 to 65535, that is for values above 116070 or negative values.
    ''' </summary>
    Public Function TempResistanceToEcuUnits(ByVal value As Single) As UInt16
        If value > CSng(15000.0) Then
            Return CUShort(CSng(15000.0) + (value - CSng(15000.0)) / 2)
        Else
            Return CUShort(value)
        End If
    End Function


    ''' <summary>
    ''' Fits 1/T = A + B ln R + C (ln R)^3 through the three calibration points by inverting a 3x3
    ''' matrix. It then builds a 256-entry lookup in tenths of a degree F. Each entry takes the
    ''' resistance for one of 256 equal steps of a 5 V divider with a fixed series resistor. Any
    ''' exception shows a message and returns False; otherwise the result is True.
    ''' </summary>
    Public Function ComputeTemperatureArray(ByVal sensorType As Byte, ByVal channelIndex As Byte) As Boolean

        ' calculates a temperature table from three measured resistance/temperature readings

        Dim valueT As Single
        Dim lowResIfApplicable As Single
        Dim sensorRes As Single
        Dim x(255) As Single  ' voltages
        Dim r(2) As Single     ' resistors
        Dim t(2) As Single     ' temps associated with resisitors
        Dim tHi As Single

        Dim tL(2, 2) As Single
        Dim InverseL(2, 2) As Single
        Dim Coeff(2) As Single
        Dim i As Integer
        Dim kelvinOffset As Single
        Dim failIndicator As Boolean

        kelvinOffset = 273.15
        failIndicator = True

        Try
            r(0) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 0))
            r(1) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 1))
            r(2) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 2))

            ' Sensor type 0 skips the fit and fills every entry with 680, which is 68.0 on the
            ' tenths-of-a-degree-F scale.
            If sensorType <> 0 Then

                ' setup known measured resistances and corresponding temps and define temps as 1/K
                t(0) = 1 / (0 + kelvinOffset)     '1/K0
                t(1) = 1 / (20 + kelvinOffset)   '1/K1
                t(2) = 1 / (80 + kelvinOffset)     '1/K2

                ' matrix of 1, ln(R) and ln(R)^3 for the resistors for which we have cal values
                tL(0, 0) = 1
                tL(1, 0) = 1
                tL(2, 0) = 1
                tL(0, 1) = CSng(Math.Log(CDbl(r(0))))
                tL(1, 1) = CSng(Math.Log(CDbl(r(1))))
                tL(2, 1) = CSng(Math.Log(CDbl(r(2))))
                tL(0, 2) = CSng(Math.Pow(Math.Log(CDbl(r(0))), 3))
                tL(1, 2) = CSng(Math.Pow(Math.Log(CDbl(r(1))), 3))
                tL(2, 2) = CSng(Math.Pow(Math.Log(CDbl(r(2))), 3))

                ' If the determinant is zero, for example with two equal resistances, InverseL
                ' stays all zeros. The coefficients are then zero, 1/0 gives Infinity, and CShort
                ' throws, so the function returns False.
                computeInverse(tL, InverseL)

                ' Coeff is InverseL multiplied by the column vector t, which solves tL * Coeff =
                ' t.
                Coeff(0) = t(0) * InverseL(0, 0) + t(1) * InverseL(0, 1) + t(2) * InverseL(0, 2)
                Coeff(1) = t(0) * InverseL(1, 0) + t(1) * InverseL(1, 1) + t(2) * InverseL(1, 2)
                Coeff(2) = t(0) * InverseL(2, 0) + t(1) * InverseL(2, 1) + t(2) * InverseL(2, 2)

                valueT = 5
                ' Channels 2 and 3 always use a 2100 series resistance. Other channels use 20000
                ' when the 20 degree point r(1) is at least 15000.
                If channelIndex = 2 Or channelIndex = 3 Then
                    lowResIfApplicable = 2100
                Else
                    'Select lowRes
                    If r(1) >= 15000US Then
                        lowResIfApplicable = 20000
                    Else
                        lowResIfApplicable = 2100
                    End If
                End If

                ' Steps 0 and 255 are skipped: step 0 gives zero resistance, whose logarithm is
                ' infinite, and step 255 gives x = 5 with nothing across the resistor. Example: i
                ' = 51 gives x = 1.0, and with 2100 the resistance is 2100 * 1 / 4 = 525.
                For i = 1 To 254
                    x(i) = (i * valueT) / 255
                    If valueT - x(i) <> 0 Then
                        sensorRes = (x(i) * lowResIfApplicable) / (valueT - x(i))
                    Else
                        sensorRes = 0
                    End If

                    ' NTC Thermistor
                    temperatureArray(i) = CShort(1 / (Coeff(0) + Coeff(1) * Math.Log(sensorRes) + Coeff(2) * Math.Pow(Math.Log(sensorRes), 3)) - kelvinOffset)

                    ' convert to Fahrenheit, now in 10th's of a degree.
                    tHi = CSng((temperatureArray(i) * 9 / 5 + 32.2) * 10)

                    ' Clamps so that CShort cannot overflow. The earlier CShort already rounded to
                    ' whole degrees C, so 25 becomes (45 + 32.2) * 10 = 772.
                    If tHi > CSng(32760.0) Then
                        tHi = 32760
                    ElseIf tHi < CSng(-32760.0) Then
                        tHi = -32760
                    End If

                    temperatureArray(i) = CShort(tHi)
                Next

                ' extrapolate the ends.
                temperatureArray(0) = temperatureArray(1)
                ' The skipped end steps copy their neighbours.
                temperatureArray(255) = temperatureArray(254)

            Else ' fill the temperature array for NONE
                For i = 0 To 255
                    temperatureArray(i) = 680
                Next i
            End If


        Catch
            ' Reached on any exception in the block, including overflow or a logarithm of an
            ' invalid resistance.
            failIndicator = False
            frmMain.myMsgBox("An error occured while calibrating your temperature sensor (thermistor). Please check you values and try again!", myMsgBoxType.Critical)

        End Try

        Return failIndicator

    End Function


    '
    'Function computeDeterminate:
    '
    '     This function computes the determinate of a 3 by 3 matrix.
    '
    Function computeDeterminate(ByVal x(,) As Single) As Single

        ' Expands along the first column. Arrays that are not 3x3 return the function's default of
        ' 0, which computeInverse treats as singular.
        If (UBound(x, 1) = 2) And (UBound(x, 2) = 2) Then
            computeDeterminate = ((x(0, 0) * (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2))) _
                                  - (x(1, 0) * (x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2))) _
                                  + (x(2, 0) * (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2))))
        End If

    End Function

    '
    'Function computeInverse:
    '
    '     This function computes the inverse of a 3 by 3 matrix.
    '
    '
    Sub computeInverse(ByVal x(,) As Single, ByRef y(,) As Single)
        Dim determinate As Single

        determinate = computeDeterminate(x)

        ' A zero determinant leaves y untouched, so callers see whatever y held before, zeros for
        ' a fresh array.
        If determinate <> 0 Then
            ' Each y(r, c) is the cofactor of x(c, r) divided by the determinant, that is the
            ' adjugate over the determinant; the identity matrix maps to itself.
            y(0, 0) = (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) / determinate
            y(0, 1) = -(x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2)) / determinate
            y(0, 2) = (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2)) / determinate

            y(1, 0) = -(x(2, 2) * x(1, 0) - x(2, 0) * x(1, 2)) / determinate
            y(1, 1) = (x(2, 2) * x(0, 0) - x(2, 0) * x(0, 2)) / determinate
            y(1, 2) = -(x(1, 2) * x(0, 0) - x(1, 0) * x(0, 2)) / determinate

            y(2, 0) = (x(2, 1) * x(1, 0) - x(2, 0) * x(1, 1)) / determinate
            y(2, 1) = -(x(2, 1) * x(0, 0) - x(2, 0) * x(0, 1)) / determinate
            y(2, 2) = (x(1, 1) * x(0, 0) - x(1, 0) * x(0, 1)) / determinate
        End If
    End Sub

    Public Function FileExists(ByVal FileFullPath As String) As Boolean
        ' Checks for existence of filename
        Dim strExistingFile As FileInfo
        ' FileInfo.Exists returns False for a directory path as well as for a missing file.
        strExistingFile = New FileInfo(FileFullPath)
        Return strExistingFile.Exists
    End Function

    ''' <summary>
    ''' Replaces every character that is not a letter, digit, punctuation, symbol or white space
    ''' with a space. The result is then right-padded to at least 64 characters, and longer input is
    ''' not cut. For example, "AB" followed by a null character becomes "AB " plus 61 spaces.
    ''' </summary>
    Public Function ConvertToDisplayableString(ByVal inStr As String) As String
        Dim outStr As String = ""
        Dim inChar As Char = ControlChars.NullChar
        Dim iCount As Integer

        For iCount = 0 To Len(inStr) - 1
            ' Mid is 1-based, hence iCount + 1.
            inChar = CChar(Mid(inStr, iCount + 1, 1))
            If Char.IsLetterOrDigit(inChar) Or _
                Char.IsPunctuation(inChar) Or _
                Char.IsSymbol(inChar) Or _
                Char.IsWhiteSpace(inChar) Then
                outStr &= inChar
            Else
                outStr &= " "
            End If
        Next

        If Len(outStr) < 64 Then
            outStr &= Space(64 - Len(outStr))
        End If

        Return outStr
    End Function

End Module
