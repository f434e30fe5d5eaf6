''' <summary>
''' Lets the user view and change the shared colours for table marks, window backgrounds and tracers
''' on the fuel, ignition and desired lambda windows. The constructor builds seventeen label and
''' button rows. SetupWindow restores the saved geometry, then SetupFrame fills in the label text
''' and button colours before MoveFrame lays the rows out. A click opens a colour picker seeded with
''' the matching shared colour. A changed pick is written back to that variable and the affected
''' grids and forms are recoloured. Position, size, state and open flag live in the shared
''' saveWindow slot chosen by windowNumber.
''' </summary>
Public Class frmSystemColors
    ''' <summary>
    ''' Index of this form's slot in saveWindow. It is set once in the constructor and used by every
    ''' save and restore of position and state.
    ''' </summary>
    Dim windowNumber As Integer
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' Both arrays have upper bound 16, so each holds 17 entries (0 to 16). The label and button at
    ''' the same index form one row of the window.
    ''' </summary>
    Dim myLabels(16) As Label
    Dim myButton(16) As Button

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 20
        Dim index As Integer
        ' Controls are created once here and reused. SetupFrame only changes their text and
        ' colours, and MoveFrame only moves them.
        For index = 0 To UBound(myLabels)
            myLabels(index) = New System.Windows.Forms.Label
            myLabels(index).Visible = True
            myLabels(index).AutoSize = True
            myLabels(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            Me.Controls.Add(myLabels(index))
            myButton(index) = New Button
            myButton(index).Visible = True
            Me.Controls.Add(myButton(index))
            ' The row index stored in Tag is how the shared click handler tells which colour a
            ' button stands for.
            myButton(index).Tag = index
            AddHandler myButton(index).Click, AddressOf myButtonClick
        Next index

        Me.Text = "System Colors"
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 20
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a close made by the user clears the open flag. Closes for other reasons leave
            ' it set.
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = CInt(WindowState)
        ' With this flag set, the close is cancelled and the form is only hidden, so this instance
        ' and its controls stay alive for a later SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Bounds are applied while the form is still Normal, before the saved state is set. A form
        ' restored as Maximized therefore keeps the saved Normal bounds underneath.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True

        ' SetupFrame must run before MoveFrame. Both index the same 17 label and button pairs that
        ' the constructor created.
        SetupFrame()
        setupFlag = False
        MoveFrame()
    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are saved only in the Normal state, so minimized or maximized sizes never
        ' overwrite the saved restore size.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    Private Sub SetupFrame()
        ' The text order must match the colour order below and the Case ranges in myButtonClick.
        ' Rows 0 to 3 are fuel, 4 to 7 ignition, 8 to 11 desired lambda, and 12 to 16 backgrounds
        ' and tracers.
        myLabels(0).Text = "Fuel Table Mark #1"
        myLabels(1).Text = "Fuel Table Mark #2"
        myLabels(2).Text = "Fuel Table Mark #3"
        myLabels(3).Text = "Fuel Table Mark #4"
        myLabels(4).Text = "Ignition Table Mark #1"
        myLabels(5).Text = "Ignition Table Mark #2"
        myLabels(6).Text = "Ignition Table Mark #3"
        myLabels(7).Text = "Ignition Table Mark #4"
        myLabels(8).Text = "Desired Lambda Table Mark #1"
        myLabels(9).Text = "Desired Lambda Table Mark #2"
        myLabels(10).Text = "Desired Lambda Table Mark #3"
        myLabels(11).Text = "Desired Lambda Table Mark #4"
        myLabels(12).Text = "Fuel Adjustment Background"
        myLabels(13).Text = "Ignition Adjustment BackGround"
        myLabels(14).Text = "Fuel Tracer"
        myLabels(15).Text = "Ignition Tracer"
        myLabels(16).Text = "Desired Lambda Tracer"


        ' Button colours are read fresh from the shared variables on every call, so calling
        ' SetupFrame again picks up any change made elsewhere.
        myButton(0).BackColor = FuelArrayMarkerColor(0)
        myButton(1).BackColor = FuelArrayMarkerColor(1)
        myButton(2).BackColor = FuelArrayMarkerColor(2)
        myButton(3).BackColor = FuelArrayMarkerColor(3)
        myButton(4).BackColor = IgnitionArrayMarkerColor(0)
        myButton(5).BackColor = IgnitionArrayMarkerColor(1)
        myButton(6).BackColor = IgnitionArrayMarkerColor(2)
        myButton(7).BackColor = IgnitionArrayMarkerColor(3)
        myButton(8).BackColor = DesiredLambdaArrayMarkerColor(0)
        myButton(9).BackColor = DesiredLambdaArrayMarkerColor(1)
        myButton(10).BackColor = DesiredLambdaArrayMarkerColor(2)
        myButton(11).BackColor = DesiredLambdaArrayMarkerColor(3)
        myButton(12).BackColor = FuelFormsBackGroundColor
        myButton(13).BackColor = IgnitionFormsBackGroundColor
        myButton(14).BackColor = FuelTracerColor
        myButton(15).BackColor = IgnitionTracerColor
        myButton(16).BackColor = DesiredLambdaTracerColor

    End Sub

    Private Sub MoveFrame()
        Dim top As Integer
        Dim left As Integer
        Dim width As Integer
        Dim height As Integer
        Dim index As Integer

        left = 10
        top = 10
        width = 180
        height = 30

        ' Rows are 30 pixels apart starting at y = 10, with buttons 180 pixels to the right of the
        ' labels. For example, row 16 puts its button at (190, 490) and its label 5 pixels lower
        ' at (10, 495), which lines the text up with the button face.
        For index = 0 To UBound(myLabels)
            myLabels(index).Location = New Point(left, top + height * index + 5)
            myButton(index).Location = New Point(left + width, top + height * index)
        Next index

        ' This places the reset button one row below the last one: 10 + 30 * 17 = 520.
        ResetButton.Location = New Point(10, top + height * 17)

    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim thisColor As Color
        Dim myIndex As Int32

        ' The index comes from the Tag set in the constructor, not from the button's position on
        ' the form.
        myIndex = CInt(CType(sender, Button).Tag)

        Select Case myIndex
            Case 0 To 3
                thisColor = FuelArrayMarkerColor(myIndex)
            Case 4 To 7
                thisColor = IgnitionArrayMarkerColor(myIndex - 4)
            Case 8 To 11
                thisColor = DesiredLambdaArrayMarkerColor(myIndex - 8)
            Case 12
                thisColor = FuelFormsBackGroundColor
            Case 13
                thisColor = IgnitionFormsBackGroundColor
            Case 14
                thisColor = FuelTracerColor
            Case 15
                thisColor = IgnitionTracerColor
            Case 16
                thisColor = DesiredLambdaTracerColor
            Case Else
                MsgBox("Invalid button")
        End Select

        ' The dialog opens showing the current colour, so accepting it without a change leaves
        ' nothing to store.
        Dim MyDialog As New ColorDialog
        MyDialog.Color = thisColor

        Dim pickedColor As System.Drawing.Color
        If MyDialog.ShowDialog() = DialogResult.OK Then
            pickedColor = MyDialog.Color
        Else
            pickedColor = thisColor
        End If
        MyDialog.Dispose()

        ' Cancelling the dialog sets pickedColor to the current colour, so this test fails and
        ' nothing is stored or redrawn. Picking the same colour again does the same.
        If pickedColor <> thisColor Then
            Select Case myIndex
                Case 0 To 3
                    FuelArrayMarkerColor(myIndex) = pickedColor
                    ResetFuelGridColors()
                Case 4 To 7
                    IgnitionArrayMarkerColor(myIndex - 4) = pickedColor
                    ResetIgnitionGridColors()
                Case 8 To 11
                    DesiredLambdaArrayMarkerColor(myIndex - 8) = pickedColor
                    ResetLambdaGridColors()
                Case 12
                    FuelFormsBackGroundColor = pickedColor
                    resetFuelFormColors()
                Case 13
                    IgnitionFormsBackGroundColor = pickedColor
                    resetIgnitionFormColors()
                Case 14
                    FuelTracerColor = pickedColor
                    resetTracerColors()
                Case 15
                    IgnitionTracerColor = pickedColor
                    resetTracerColors()
                Case 16
                    DesiredLambdaTracerColor = pickedColor
                    resetTracerColors()
                Case Else
                    MsgBox("Invalid button")
            End Select
            ' Only the first fuel mark and the first ignition mark trigger a colour update on the
            ' main form.
            If myIndex = 0 Or myIndex = 4 Then
                frmMain.updateCompAColors()
            End If
        End If

        ' Refreshes every button, including the one just clicked, from the shared colour
        ' variables.
        SetupFrame()

    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        ' ResetSystemColors runs first so that every refresh step below reads the reset values.
        ' The buttons, the three grids, the main form and the background and tracer forms are then
        ' redrawn in turn.
        ResetSystemColors()
        SetupFrame()
        ResetFuelGridColors()
        ResetIgnitionGridColors()
        ResetLambdaGridColors()
        frmMain.updateCompAColors()
        resetFuelFormColors()
        resetIgnitionFormColors()
        resetTracerColors()
    End Sub

    ''' <summary>
    ''' Rebuilds every fuel grid cell colour from engineData.extraArray through
    ''' frmEthernet.decodeColorIndex, passing 1 as its last argument. The grid is reloaded only if
    ''' it is showing.
    ''' </summary>
    Private Sub ResetFuelGridColors()
        Dim col As Integer
        Dim row As Integer
        Dim colMax As Integer
        Dim rowMax As Integer
        Dim extraIndex As Integer

        rowMax = UBound(arrayData.fuel.backgroundColor, 1)
        colMax = UBound(arrayData.fuel.backgroundColor, 2)

        For col = 0 To UBound(arrayData.fuel.backgroundColor, 2)
            For row = 0 To UBound(arrayData.fuel.backgroundColor, 1)
                ' Each 2 by 2 block of cells shares one extraArray entry. For example, with colMax
                ' = 15 there are 8 blocks per row pair, so cell row 5, col 3 maps to 1 + 2 * 8 =
                ' 17.
                extraIndex = (col \ 2) + (row \ 2) * ((colMax \ 2) + 1)
                arrayData.fuel.backgroundColor(row, col) = frmEthernet.decodeColorIndex(engineData.extraArray(extraIndex), col, row, 1)
            Next row
        Next col

        ' A hidden grid is skipped here. Its stored backgroundColor array has still been updated
        ' above.
        If frmMain.frmFuelGrid.Visible Then
            frmMain.frmFuelGrid.LoadData()
            frmMain.frmFuelGrid.refreshCursor()
        End If

    End Sub

    ''' <summary>
    ''' Same block mapping as the fuel grid, applied to the ignition grid's array with 2 as the last
    ''' decodeColorIndex argument.
    ''' </summary>
    Private Sub ResetIgnitionGridColors()
        Dim col As Integer
        Dim row As Integer
        Dim colMax As Integer
        Dim rowMax As Integer
        Dim extraIndex As Integer

        rowMax = UBound(arrayData.ignition.backgroundColor, 1)
        colMax = UBound(arrayData.ignition.backgroundColor, 2)

        For col = 0 To colMax
            For row = 0 To rowMax
                extraIndex = (col \ 2) + (row \ 2) * ((colMax \ 2) + 1)
                arrayData.ignition.backgroundColor(row, col) = frmEthernet.decodeColorIndex(engineData.extraArray(extraIndex), col, row, 2)
            Next row
        Next col

        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.LoadData()
            frmMain.frmIgnitionGrid.refreshCursor()
        End If

    End Sub

    ''' <summary>
    ''' Same block mapping again for the desired lambda grid, with 3 as the last decodeColorIndex
    ''' argument.
    ''' </summary>
    Private Sub ResetLambdaGridColors()
        Dim col As Integer
        Dim row As Integer
        Dim colMax As Integer
        Dim rowMax As Integer
        Dim extraIndex As Integer

        rowMax = UBound(arrayData.desiredLambda.backgroundColor, 1)
        colMax = UBound(arrayData.desiredLambda.backgroundColor, 2)

        For col = 0 To colMax
            For row = 0 To rowMax
                extraIndex = (col \ 2) + (row \ 2) * ((colMax \ 2) + 1)
                arrayData.desiredLambda.backgroundColor(row, col) = frmEthernet.decodeColorIndex(engineData.extraArray(extraIndex), col, row, 3)
            Next row
        Next col

        If frmMain.frmDesiredLambdaGrid.Visible Then
            frmMain.frmDesiredLambdaGrid.LoadData()
            frmMain.frmDesiredLambdaGrid.refreshCursor()
        End If

    End Sub
    ''' <summary>
    ''' Applies the ignition background to the frmCompArray forms 2 and 3 and to the ignition grid,
    ''' but only to those that are visible.
    ''' </summary>
    Private Sub resetIgnitionFormColors()
        If frmMain.frmCompArray(2).Visible = True Then
            frmMain.frmCompArray(2).BackColor = IgnitionFormsBackGroundColor
        End If
        If frmMain.frmCompArray(3).Visible = True Then
            frmMain.frmCompArray(3).BackColor = IgnitionFormsBackGroundColor
        End If
        If frmMain.frmIgnitionGrid.Visible = True Then
            frmMain.frmIgnitionGrid.BackColor = IgnitionFormsBackGroundColor
        End If
    End Sub
    ''' <summary>
    ''' Applies the fuel background to frmCompArray forms 0 and 1 and to both the fuel grid and the
    ''' desired lambda grid. Only visible forms are changed.
    ''' </summary>
    Private Sub resetFuelFormColors()
        If frmMain.frmCompArray(0).Visible = True Then
            frmMain.frmCompArray(0).BackColor = FuelFormsBackGroundColor
        End If
        If frmMain.frmCompArray(1).Visible = True Then
            frmMain.frmCompArray(1).BackColor = FuelFormsBackGroundColor
        End If
        If frmMain.frmFuelGrid.Visible = True Then
            frmMain.frmFuelGrid.BackColor = FuelFormsBackGroundColor
        End If
        If frmMain.frmDesiredLambdaGrid.Visible = True Then
            frmMain.frmDesiredLambdaGrid.BackColor = FuelFormsBackGroundColor
        End If

    End Sub

    Private Sub resetTracerColors()
    End Sub


End Class
