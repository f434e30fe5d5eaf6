' Handles edits to the idle-air-control tables on this form and builds its auto-fill controls.
' When a grid cell finishes editing, gridCellEndEdit reads the typed number, falling back to the
' stored table value in display units if the text won't convert. It then hands that number to
' adjustArray once for every cell in the current selection rectangle, and finally calls
' frmEthernet.WriteIdle(False). adjustArray converts the display value into ECU units, stores it
' in the matching engineData array and writes the converted-back value into the cell. For the
' load, temperature, target-error and fuel-position axes, an edit is first checked against its
' neighbours, and a rejected edit shows a message and calls loadData instead of storing.
' setupAutoFill creates the auto-fill frames, buttons, labels and text boxes on three tabs, with
' every button routed to afbuttonClick.
Partial Public Class frmIac
    Inherits System.Windows.Forms.Form

    'IAC

    'auto fill


    Private Sub gridCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        ' While setupFlag is True the handler does nothing, so no value is converted, stored or
        ' sent.
        If setupFlag = False Then
            Dim newValue As Single
            Dim logSavingFlag As Boolean
            ' The grid's Tag holds its gridNames value, which picks the branch here and again in
            ' adjustArray. The sender must be a simpleGrid or the CType throws.
            Dim index As Object = CType(sender, simpleGrid).Tag

            ' logSavingFlag is passed to adjustArray as checkForIncreasingFlag. It is set True
            ' only for the Idle_Load, Idle_Temp, Ign_Target_Error, Fuel_Position,
            ' Auto_Min_Position and Auto_Max_Position grids.
            logSavingFlag = False

            Select Case index
                Case gridNames.Idle_Load
                    logSavingFlag = True
                    With loadGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisColor
                        Try
                            ' If the cell text can't be converted to Single (empty or
                            ' non-numeric), the Catch uses the currently stored value instead. The
                            ' load axis runs down the rows, so its fallback is indexed by
                            ' e.RowIndex.
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            ' The fallback uses the same unit conversion as the stored load type.
                            ' If iacLoadType matches none of the three cases, newValue keeps its
                            ' initial 0.
                            Select Case engineData.iacLoadType
                                Case IAC_LOAD_TYPE_TPS
                                    newValue = EcuUnitsToPercent(engineData.iacLoadArray(e.RowIndex))
                                Case IAC_LOAD_TYPE_MAP
                                    newValue = EcuUnitsToPressure(engineData.iacLoadArray(e.RowIndex))
                                Case IAC_LOAD_TYPE_MAF
                                    newValue = EcuUnitsToGramsPerRev(engineData.iacLoadArray(e.RowIndex))
                            End Select
                        End Try

                    End With

                Case gridNames.Idle_Temp
                    logSavingFlag = True
                    With tempGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            ' The temperature axis runs across the columns, so its fallback is
                            ' indexed by e.ColumnIndex.
                            newValue = EcuUnitsToTemperature(engineData.iacTempArray(e.ColumnIndex))
                        End Try
                    End With

                Case gridNames.Idle_Park
                    With parkGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            ' The park table is the only two-dimensional one, and it is indexed
                            ' (row, column).
                            newValue = EcuUnitsToIacPosition(engineData.iacParkArray(e.RowIndex, e.ColumnIndex))
                        End Try
                    End With

                Case gridNames.Idle_Target_Rpm
                    With targetRpmgrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            ' Target RPM is held in engineData without any unit conversion.
                            newValue = engineData.iacTargetRpmArray(e.ColumnIndex)
                        End Try
                    End With

                Case gridNames.Idle_Start_Position
                    With startPositionGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            newValue = EcuUnitsToIacPosition(engineData.iacStartPositionArray(e.ColumnIndex))
                        End Try
                    End With

                    'Ignition
                Case gridNames.Ign_Comp
                    With ignCompGrid
                        ' The ignition and fuel grids use myGridColor/myAxisColor rather than
                        ' gridColor/axisColor.
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myGridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            newValue = EcuUnitsToAngle(engineData.iacIgnCompArray(e.ColumnIndex))
                        End Try
                    End With

                Case gridNames.Ign_Target_Error
                    logSavingFlag = True
                    With ignTargetGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myAxisColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            ' Target error, like target RPM, is stored raw with no conversion.
                            newValue = engineData.iacIgnTargetErrorArray(e.ColumnIndex)
                        End Try
                    End With

                    'Fuel 
                Case gridNames.Fuel_Comp
                    With fuelCompGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myGridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            newValue = EcuUnitsToPercent(engineData.iacFuelCompArray(e.ColumnIndex))
                        End Try
                    End With

                Case gridNames.Fuel_Position
                    logSavingFlag = True
                    With fuelPositionGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myAxisColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            ' The stored position is narrowed with CByte before conversion,
                            ' matching how adjustArray displays it.
                            newValue = EcuUnitsToIacPosition(CByte(engineData.iacFuelPositionArray(e.ColumnIndex)))
                        End Try
                    End With

                Case gridNames.Auto_Min_Position
                    logSavingFlag = True
                    With minPositionGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            newValue = EcuUnitsToIacPosition(engineData.iacMinPositionArray(e.ColumnIndex))
                        End Try
                    End With

                Case gridNames.Auto_Max_Position
                    logSavingFlag = True
                    With maxPositionGrid
                        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridColor
                        Try
                            newValue = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                        Catch
                            newValue = EcuUnitsToIacPosition(engineData.iacMaxPositionArray(e.ColumnIndex))
                        End Try
                    End With

                Case Else
                    MsgBox("unKnown gridCellEndEdit")
            End Select

            ' The single edited value is applied to every selected cell, rows outer and columns
            ' inner. For example, a selection of rows 0–1 and columns 2–4 gives six adjustArray
            ' calls in the order (2,0), (3,0), (4,0), (2,1), (3,1), (4,1).
            For y As Integer = selectedRowMin To selectedRowMax
                For x As Integer = selectedColMin To selectedColMax
                    adjustArray(newValue, x, y, CInt(index), logSavingFlag)
                Next
            Next
            ' The idle tables are sent once, after every selected cell has been stored, not once
            ' per cell.
            frmEthernet.WriteIdle(False)
        End If
    End Sub

    ''' <summary>
    ''' Converts one display value to a Short in ECU units and stores it in the engineData array
    ''' chosen by index. The cell then shows the value converted back from ECU units, so any
    ''' rounding is visible. With checkForIncreasingFlag False (the default) no order test is made.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim validFlag As Boolean = True
        Dim value As Short

        Select Case index

            Case gridNames.Idle_Load
                With loadGrid
                    ' This conversion exists only for the order test below; the store branch
                    ' repeats the same conversion.
                    Select Case engineData.iacLoadType
                        Case IAC_LOAD_TYPE_TPS
                            value = PercentToEcuUnits(newValue)
                        Case IAC_LOAD_TYPE_MAP
                            value = PressureToEcuUnits(newValue)
                        Case IAC_LOAD_TYPE_MAF
                            value = GramsPerRevToEcuUnits(newValue)
                    End Select

                    If checkForIncreasingFlag Then
                        validFlag = False
                        ' The load axis has rows 0–3 and must decrease downward, using strict
                        ' comparisons in ECU units. Example with stored rows 200, 150, 100, 50:
                        ' editing row 1 to 120 passes (100 < 120 < 200), while 220 or exactly 100
                        ' fails.
                        Select Case row
                            Case 0
                                If value > engineData.iacLoadArray(row + 1) Then validFlag = True
                            Case 3
                                If value < engineData.iacLoadArray(row - 1) Then validFlag = True
                            Case Else
                                If value > engineData.iacLoadArray(row + 1) And value < engineData.iacLoadArray(row - 1) Then validFlag = True
                        End Select
                    Else
                        validFlag = True
                    End If

                    If validFlag Then
                        Select Case engineData.iacLoadType
                            Case IAC_LOAD_TYPE_TPS
                                value = PercentToEcuUnits(newValue)
                                engineData.iacLoadArray(row) = value
                                .Item(col, row).Value = EcuUnitsToPercent(value).ToString("F1")
                            Case IAC_LOAD_TYPE_MAP
                                value = PressureToEcuUnits(newValue)
                                engineData.iacLoadArray(row) = value
                                .Item(col, row).Value = EcuUnitsToPressure(value).ToString("F1")
                            Case IAC_LOAD_TYPE_MAF
                                value = GramsPerRevToEcuUnits(newValue)
                                engineData.iacLoadArray(row) = value
                                .Item(col, row).Value = EcuUnitsToGramsPerRev(value).ToString("F2")
                        End Select
                    Else
                        ' On rejection nothing is written to iacLoadArray, and loadData() is
                        ' called instead.
                        frmMain.myMsgBox("Load axis must be decreasing", myMsgBoxType.Ok)
                        loadData()
                    End If



                End With

            Case gridNames.Idle_Temp
                value = TemperatureToEcuUnits(newValue)
                If checkForIncreasingFlag Then
                    validFlag = False
                    ' The temperature axis has columns 0–7 and must increase left to right, with
                    ' strict comparisons. Column 0 only has to be below column 1, and column 7
                    ' only above column 6.
                    Select Case col
                        Case 0
                            If value < engineData.iacTempArray(col + 1) Then validFlag = True
                        Case 7
                            If value > engineData.iacTempArray(col - 1) Then validFlag = True
                        Case Else
                            If value < engineData.iacTempArray(col + 1) And value > engineData.iacTempArray(col - 1) Then validFlag = True
                    End Select
                Else
                    validFlag = True
                End If

                If validFlag Then
                    value = TemperatureToEcuUnits(newValue)
                    engineData.iacTempArray(col) = value
                    ' The temperature is stored, then shown rounded to whole degrees.
                    tempGrid.Item(col, row).Value = EcuUnitsToTemperature(value).ToString("F0")
                Else
                    frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok)
                    loadData()
                End If

            Case gridNames.Idle_Park
                value = IacPositionToEcuUnits(newValue)
                ' Park cells have no order rule, so any converted value is stored directly at
                ' (row, col).
                engineData.iacParkArray(row, col) = value
                parkGrid.Item(col, row).Value = EcuUnitsToIacPosition(value)

            Case gridNames.Auto_Min_Position
                value = IacPositionToEcuUnits(newValue)
                engineData.iacMinPositionArray(col) = value
                minPositionGrid.Item(col, row).Value = EcuUnitsToIacPosition(value)

            Case gridNames.Auto_Max_Position
                value = IacPositionToEcuUnits(newValue)
                engineData.iacMaxPositionArray(col) = value
                maxPositionGrid.Item(col, row).Value = EcuUnitsToIacPosition(value)

            Case gridNames.Idle_Target_Rpm
                value = CShort(newValue)
                engineData.iacTargetRpmArray(col) = value
                targetRpmgrid.Item(col, row).Value = value.ToString("F0")

            Case gridNames.Idle_Start_Position
                value = IacPositionToEcuUnits(newValue)
                engineData.iacStartPositionArray(col) = value
                startPositionGrid.Item(col, row).Value = EcuUnitsToIacPosition(value)

            Case gridNames.Ign_Comp
                value = AngleToEcuUnits(newValue)
                engineData.iacIgnCompArray(col) = value
                ignCompGrid.Item(col, row).Value = EcuUnitsToAngle(value).ToString("F1")

            Case gridNames.Fuel_Comp
                value = PercentToEcuUnits(newValue)
                engineData.iacFuelCompArray(col) = value
                fuelCompGrid.Item(col, row).Value = EcuUnitsToPercent(value).ToString("F1")

            Case gridNames.Ign_Target_Error
                value = CShort(newValue)
                ' The target-error axis has columns 0–7 and must increase, compared as raw
                ' integers. Example with neighbours -50 and 50: editing the middle cell to 0
                ' passes, while 50 or 60 fails.
                If checkForIncreasingFlag Then
                    validFlag = False
                    Select Case col
                        Case 0
                            If value < engineData.iacIgnTargetErrorArray(col + 1) Then validFlag = True
                        Case 7
                            If value > engineData.iacIgnTargetErrorArray(col - 1) Then validFlag = True
                        Case Else
                            If value < engineData.iacIgnTargetErrorArray(col + 1) And value > engineData.iacIgnTargetErrorArray(col - 1) Then validFlag = True
                    End Select
                Else
                    validFlag = True
                End If

                If validFlag Then
                    engineData.iacIgnTargetErrorArray(col) = value
                    ignTargetGrid.Item(col, row).Value = value.ToString("F0")
                Else
                    frmMain.myMsgBox("Target Error axis must be increasing", myMsgBoxType.Ok)
                    loadData()
                End If

            Case gridNames.Fuel_Position
                value = IacPositionToEcuUnits(newValue)
                ' The fuel-position axis follows the same increasing, strict, columns 0–7 rule,
                ' compared in ECU units.
                If checkForIncreasingFlag Then
                    validFlag = False
                    Select Case col
                        Case 0
                            If value < engineData.iacFuelPositionArray(col + 1) Then validFlag = True
                        Case 7
                            If value > engineData.iacFuelPositionArray(col - 1) Then validFlag = True
                        Case Else
                            If value < engineData.iacFuelPositionArray(col + 1) And value > engineData.iacFuelPositionArray(col - 1) Then validFlag = True
                    End Select
                Else
                    validFlag = True
                End If

                If validFlag Then
                    engineData.iacFuelPositionArray(col) = value
                    ' The displayed value goes through CByte, which throws OverflowException if
                    ' the stored value lies outside 0–255.
                    fuelPositionGrid.Item(col, row).Value = (EcuUnitsToIacPosition(CByte(engineData.iacFuelPositionArray(col))))
                Else
                    frmMain.myMsgBox("Position axis must be increasing", myMsgBoxType.Ok)
                    loadData()
                End If

            Case Else
                MsgBox("unKnown adjustArray")
        End Select
    End Sub

    ''' <summary>
    ''' Builds the auto-fill controls into arrays that must already be dimensioned. afLabel is
    ''' filled in the afText loop, so it needs at least as many elements as afText. Frames 0, 1 and
    ''' 2 go onto the set-point, ignition and fuel tabs.
    ''' </summary>
    Private Sub setupAutoFill()
        For x As Integer = 0 To UBound(afFrame)
            afFrame(x) = New MyFrameBox
            afFrame(x).Text = "Auto Fill"
        Next
        setPointTab.Controls.Add(afFrame(0))
        ignitionTab.Controls.Add(afFrame(1))
        fuelTab.Controls.Add(afFrame(2))

        For x As Integer = 0 To UBound(afButton)
            afButton(x) = New Button
            With afButton(x)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                ' The shared afbuttonClick handler tells buttons apart by this Tag: 0 Load, 1
                ' Temp, 2 Target Error, 3 Position.
                .Tag = x
                ' Buttons 0 and 1 share frame 0 side by side, so they are made narrow; the others
                ' each sit alone in their frame.
                If x < 2 Then .Width = 40 Else .Width = 100
                AddHandler .Click, AddressOf afbuttonClick
            End With
        Next

        ' Every text box gets the same ±30000 limits and F1 format, whatever its frame.
        For x As Integer = 0 To UBound(afText)
            afText(x) = New MyTextBox
            With afText(x)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 30000
                .myMinValue = -30000
                .Width = 65
                .myFormat = "F1"
            End With
            afLabel(x) = New Label
            With afLabel(x)
                .AutoSize = True
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            End With
        Next

        afFrame(0).Controls.Add(afButton(0))
        afFrame(0).Controls.Add(afButton(1))
        afFrame(1).Controls.Add(afButton(2))
        afFrame(2).Controls.Add(afButton(3))

        afButton(0).Text = "Load"
        afButton(1).Text = "Temp"
        afButton(2).Text = "Target Error"
        afButton(3).Text = "Position"

        afFrame(0).Controls.Add(afLabel(0))
        afFrame(0).Controls.Add(afLabel(1))

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"

        afFrame(1).Controls.Add(afLabel(2))
        afFrame(1).Controls.Add(afLabel(3))

        afLabel(2).Text = "Max"
        afLabel(3).Text = "Min"

        afFrame(2).Controls.Add(afLabel(4))
        afFrame(2).Controls.Add(afLabel(5))

        afLabel(4).Text = "Max"
        afLabel(5).Text = "Min"

        afFrame(0).Controls.Add(afText(0))
        afFrame(0).Controls.Add(afText(1))

        ' Each frame's upper box (y 15) is labelled Max and its lower box (y 40) Min. The defaults
        ' are 100.0/0.0 for the set-point and fuel frames and 175/-175 for ignition target error.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afFrame(1).Controls.Add(afText(2))
        afFrame(1).Controls.Add(afText(3))

        afText(2).Text = "175"
        afText(3).Text = "-175"

        afFrame(2).Controls.Add(afText(4))
        afFrame(2).Controls.Add(afText(5))

        afText(4).Text = "100.0"
        afText(5).Text = "0.0"

        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)
        afButton(0).Location = New Point(10, 60)
        ' Button 1's position is taken from button 0's Right edge, so it depends on button 0's
        ' width being set earlier.
        afButton(1).Location = New Point(afButton(0).Right + 10, 60)

        afLabel(2).Location = New Point(10, 15)
        afLabel(3).Location = New Point(10, 40)
        afButton(2).Location = New Point(20, 60)

        afLabel(4).Location = New Point(10, 15)
        afLabel(5).Location = New Point(10, 40)
        afButton(3).Location = New Point(20, 60)

        ' Each text box sits at x 60 in its own frame, raised by LabelToTextBoxOffset so it lines
        ' up with the label at y 15 or 40.
        afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)
        afText(2).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(3).Location = New Point(60, 40 - LabelToTextBoxOffset)
        afText(4).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(5).Location = New Point(60, 40 - LabelToTextBoxOffset)
    End Sub

End Class
