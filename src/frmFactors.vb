Option Explicit On

''' <summary>
''' Read-only live view of the compensation factors in compFactors, one page at a time. typeFlag 0
''' shows the fuel factors (window 16, pages 0..4 in frmFuelFactorsIndex), 1 the ignition factors
''' (window 17, pages 0..3 in frmIgnitionFactorsIndex). The page index is saved with the config.
''' </summary>
Public Class frmFactors
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selects the saveWindow slot and the focus code. New sets it to either
    ''' frmFuelFactorsWindowNumber or frmIgnitionFactorsWindowNumber, depending on typeFlag.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Zero selects the fuel pages; any other value selects the ignition pages, because every test
    ''' here is "= 0" with an Else.
    ''' </summary>
    Private myType As Byte
    ''' <summary>
    ''' True until the first SetupWindow has built the controls; pageCombo ignores its events while
    ''' it is set.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Both controls stay Nothing until the first SetupWindow calls SetupFrame. The setupFlag test
    ''' in updateValues keeps refreshes from touching them before then.
    ''' </summary>
    Private pageCombo As MyComboBox
    Private dataGrid As simpleGrid
    ''' <summary>
    ''' Sets the grid height and how many rows are blanked. The user and cylinder pages fill every
    ''' one of these rows.
    ''' </summary>
    Private Const ROWS As Integer = 8

    ''' <summary>
    ''' Only the title, border and window slot are set here. The controls are built later, so
    ''' SetupWindow must run before the form shows any data.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        myType = typeFlag
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.Manual
        If myType = 0 Then
            windowNumber = frmFuelFactorsWindowNumber
            Me.Text = "Fuel Compensation Factors"
        Else
            windowNumber = frmIgnitionFactorsWindowNumber
            Me.Text = "Ignition Compensation Factors"
        End If

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = NO_FORM_WITH_FOCUS
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag, so windows closed by shutdown reopen.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        ' The state is saved on every close, including a hidden-only close, so the next
        ' SetupWindow restores it.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' Hidden rather than disposed, so the frmMain field stays usable.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Order matters: restore position and state, show the form, build the controls once, colour
    ''' the form, select the saved page, then refresh once.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        ' Only the location is restored. The size comes from the ClientSize set in SetupFrame,
        ' since the border is fixed.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' setupFlag starts True and is cleared below, so SetupFrame runs only on the first call.
        ' Later calls reuse the same controls.
        If setupFlag = True Then
            SetupFrame()
        End If
        If myType = 0 Then
            Me.BackColor = FuelFormsBackGroundColor
        Else
            Me.BackColor = IgnitionFormsBackGroundColor
        End If

        ' The page index may have been reset or loaded from a config file since the last show.
        setupFlag = True
        ' Setting SelectedIndex raises SelectedIndexChanged. With setupFlag raised, the handler
        ' neither writes the index back nor refreshes, so updateValues runs just once, below.
        pageCombo.SelectedIndex = pageIndex()
        setupFlag = False
        updateValues()

    End Sub

    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Reads the shared page index for this type. The handler writes the same global, and
    ''' updateValues selects its page from it directly.
    ''' </summary>
    Private Function pageIndex() As Integer
        If myType = 0 Then
            Return frmFuelFactorsIndex
        Else
            Return frmIgnitionFactorsIndex
        End If
    End Function

    ''' <summary>
    ''' Builds the page combo and the label/value grid once.
    ''' </summary>
    Private Sub SetupFrame()
        Dim row, col As Integer

        pageCombo = New MyComboBox
        Me.Controls.Add(pageCombo)
        ' The item order must match the Case numbers in updateValues, so the combo index is the
        ' page number. For example, "Lambda" is index 2 and Case 2.
        With pageCombo
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Location = New Point(10, 10)
            ' Matches the grid width set below, so the combo lines up exactly above the grid.
            .Width = 252
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            If myType = 0 Then
                .Items.AddRange(New Object() {"Engine", "Pressure and Idle", "Lambda", "User", "Cylinder"})
            Else
                .Items.AddRange(New Object() {"Temperature", "Control", "User", "Cylinder"})
            End If
            AddHandler .SelectedIndexChanged, AddressOf pageCombo_SelectedIndexChanged
        End With

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = ROWS
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .ReadOnly = True
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .Columns(0).Width = 150
            .Columns(1).Width = 100
            For col = 0 To 1
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next col
            For row = 0 To ROWS - 1
                .Rows(row).Height = 22
                For col = 0 To 1
                    ' Each cell gets its own style: column 0 uses the label colours and column 1
                    ' the data colours.
                    With .Item(col, row).Style
                        .Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Font = New Font("Arial", fontSize9, FontStyle.Regular)
                        If col = 0 Then
                            .ForeColor = foreColorLabel
                            .BackColor = backColorLabel
                        Else
                            .ForeColor = foreColorData
                            .BackColor = backColorData
                        End If
                        ' Selection colours copy the normal ones so nothing looks selected.
                        .SelectionBackColor = .BackColor
                        .SelectionForeColor = .ForeColor
                    End With
                Next col
            Next row
            ' 150 + 100 plus one pixel per column line, and 8 rows of 22 plus the border.
            .Size = New Point(252, ROWS * 22 + 2)
            ' The grid sits 8 pixels below the combo. The client area then adds a 10 pixel margin
            ' on the right and bottom, fixing the form's size.
            .Location = New Point(10, pageCombo.Bottom + 8)
        End With

        Me.ClientSize = New Size(dataGrid.Right + 10, dataGrid.Bottom + 10)

    End Sub

    ''' <summary>
    ''' A user choice is stored in the shared global so it persists across shows, then the new page
    ''' is drawn at once.
    ''' </summary>
    Private Sub pageCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then
            If myType = 0 Then
                frmFuelFactorsIndex = pageCombo.SelectedIndex
            Else
                frmIgnitionFactorsIndex = pageCombo.SelectedIndex
            End If
            updateValues()
        End If
    End Sub

    ''' <summary>
    ''' Shows one row: the factor's name and, while online, its value (already scaled) with unit.
    ''' </summary>
    Private Sub showRow(ByVal row As Integer, ByVal name As String, ByVal value As Single, ByVal unit As String)
        ' The name is always written. The value is written only online, and updateValues has
        ' already blanked it, so offline rows show a name with an empty value.
        dataGrid(0, row).Value = name
        If ecuOnline = True Then
            ' One decimal plus the unit. For example, 12.5 with " %" shows "12.5 %".
            dataGrid(1, row).Value = value.ToString("F1") & unit
        End If
    End Sub

    ''' <summary>
    ''' Uses the user channel's trimmed name. A blank name falls back to a numbered label, so i = 2
    ''' gives "User 3".
    ''' </summary>
    Private Function userLabel(ByVal i As Integer) As String
        userLabel = Trim(engineData.user(i).nameString)
        If userLabel = "" Then userLabel = "User " & (i + 1)
    End Function

    ''' <summary>
    ''' Refreshes the current page from compFactors. Factors come in tenths (125 = 12.5 % or 12.5
    ''' degrees); the battery fuel comp is a time in hundredths of a ms. Offline, values are blank.
    ''' </summary>
    Public Sub updateValues()
        Dim i As Integer
        Dim pct As String = " %"
        Dim deg As String = " " & myDegChar

        ' Exits until SetupFrame has built the grid, since dataGrid is Nothing before then.
        If setupFlag = True Then Exit Sub

        ' Clears all rows first, so a shorter page such as Lambda, which has three rows, does not
        ' keep rows left over from the previous page.
        For i = 0 To ROWS - 1
            dataGrid(0, i).Value = ""
            dataGrid(1, i).Value = ""
        Next i

        With compFactors
            If myType = 0 Then
                Select Case frmFuelFactorsIndex
                    Case 0
                        ' The division gives a Single. For example, -35 becomes -3.5 and shows as
                        ' "-3.5 %".
                        showRow(0, "Air Temp", .airTempFuelComp / 10, pct)
                        showRow(1, "Coolant Temp", .waterTempFuelComp / 10, pct)
                        showRow(2, "Starting", .startingFuelComp / 10, pct)
                        showRow(3, "Accel", .accelFuelComp / 10, pct)
                        ' Divided by 100 rather than 10, so 150 shows as "1.5 ms".
                        showRow(4, "Battery", .batteryVoltFuelComp / 100, " ms")
                    Case 1
                        showRow(0, "MAP", .mapFuelComp / 10, pct)
                        showRow(1, "Barometer", .barometerFuelComp / 10, pct)
                        showRow(2, "Digital Input", .digitalInputFuelComp / 10, pct)
                        showRow(3, "Idle (IAC)", .iacFuelComp / 10, pct)
                        showRow(4, "Idle Bump", .iacBumpFuelComp / 10, pct)
                    Case 2
                        ' Only rows 0 to 2 are filled; rows 3 to 7 stay blank from the clearing
                        ' loop.
                        showRow(0, "Lambda 1 STF", .lambda1Stf / 10, pct)
                        showRow(1, "Lambda 2 STF", .lambda2Stf / 10, pct)
                        showRow(2, "Lambda LTF", .lambdaLtf / 10, pct)
                    Case 3
                        For i = 0 To ROWS - 1
                            ' Each row is labelled by userLabel, so renamed user channels show
                            ' their names here.
                            showRow(i, userLabel(i), .userFuelComp(i) / 10, pct)
                        Next i
                    Case 4
                        For i = 0 To ROWS - 1
                            ' Cylinders are numbered from 1 while the array index starts at 0, so
                            ' index 0 is "Cylinder 1".
                            showRow(i, "Cylinder " & (i + 1), .cylinderCompFuel(i) / 10, pct)
                        Next i
                End Select
            Else
                Select Case frmIgnitionFactorsIndex
                    Case 0
                        ' deg is a space and the degree character, so 55 shows as "5.5 " followed
                        ' by the degree sign.
                        showRow(0, "Air Temp", .airTempIgnitionComp / 10, deg)
                        showRow(1, "Coolant Temp", .waterTempIgnitionComp / 10, deg)
                    Case 1
                        ' Uses the same tenths scaling as the fuel factors. Only four rows are
                        ' filled; the rest stay blank.
                        showRow(0, "Digital Input", .digitalInputIgnComp / 10, deg)
                        showRow(1, "Traction Control", .tcIgnitionComp / 10, deg)
                        showRow(2, "Idle (IAC)", .iacIgnitionComp / 10, deg)
                        showRow(3, "Launch Control", .lcIgnitionComp / 10, deg)
                    Case 2
                        For i = 0 To ROWS - 1
                            ' Same labels as the fuel user page, but read from the ignition array.
                            showRow(i, userLabel(i), .userIgnitionComp(i) / 10, deg)
                        Next i
                    Case 3
                        For i = 0 To ROWS - 1
                            showRow(i, "Cylinder " & (i + 1), .cylinderCompIgnition(i) / 10, deg)
                        Next i
                End Select
            End If
        End With

    End Sub

End Class
