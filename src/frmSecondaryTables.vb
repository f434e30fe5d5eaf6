''' <summary>
''' A window for managing the primary and secondary fuel, ignition and target-lambda tables: it
''' swaps the two sets, or copies one table from one set to the other. The constructor sets
''' setupFlag, and the first Load builds the controls once in SetupFrame and then clears the flag;
''' until then, moveWindow and setupEnables do nothing because the controls are still Nothing.
''' SetupWindow sets Visible, which raises Load the first time, and then lays out the controls.
''' Swapping exchanges the arrays in arrayData and toggles usingSecondaryTablesFlag. Copying reads
''' that flag to work out which array currently holds each set, then calls
''' WritePrimarySecondaryArrays and reloads any visible grid form.
''' </summary>
Public Class frmSecondaryTables
    ''' <summary>
    ''' Index into saveWindow for this form's stored position and state; the same value 54 is
    ''' written to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True until the controls exist, so code that touches them skips its work while it is
    ''' True.
    ''' </summary>
    Private setupFlag As Boolean                                                    ' indicates window being setup


    Private swapButton As Button
    Private swapLabel As Label
    ''' <summary>
    ''' Six buttons, indices 0 to 5: 0 to 2 go in the first frame (fuel, ignition, lambda) and 3 to
    ''' 5 in the second, in the same order.
    ''' </summary>
    Private copyButton(5) As Button
    Private myFrame(1) As MyFrameBox

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 54
        ' Makes the first Load build the controls; the flag is never set True again, so they are
        ' built only once.
        setupFlag = True
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End Sub

    '  Sub to handle if this window is active
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 54
    End Sub
    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Clears the focus marker set by frmActivated.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' will pick up user trying to close window from menu or clicking X in upper corner
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = Me.WindowState

        ' do not actually dispose of window so it can be re-used
        ' if intentional closure from exit parent, will have forced it down through overrideDisposeFlag
        If overrideDisposeFlag Then
            ' Cancelling and hiding keeps the form and its controls alive, so setupFlag stays
            ' False and SetupFrame is not run again when the window is reused.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Private Sub frmSecondaryTables_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If setupFlag Then
            SetupFrame()
            setupFlag = False
            ' This call does the real work; the one inside SetupFrame ran while setupFlag was
            ' still True and did nothing.
            setupEnables()
        End If
    End Sub

    ' set up window making it visible or bringing it to the top of the display
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The stored position and a fixed 370 by 210 client area are applied only in the normal
        ' state; a minimized or maximized state is applied on the next line.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(370, 210)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        ' The first time the form becomes visible, Load runs here and builds the controls before
        ' moveWindow lays them out.
        Me.Visible = True
        Me.Text = "Primary/Secondary Tables Setup"
        moveWindow()
    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are saved only in the normal state, so the sizes of a minimized or maximized
        ' window never overwrite the stored normal ones.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' will pick up sizing via border, move or size from menu
        SaveFormPosition()
        Me.Refresh()
    End Sub


    Private Sub SetupFrame()
        Dim i As Integer

        swapButton = New Button
        swapButton.Text = "Swap Tables"
        swapButton.TextAlign = ContentAlignment.MiddleCenter
        swapButton.AutoSize = True
        Me.Controls.Add(swapButton)
        AddHandler swapButton.Click, AddressOf swapButtonClick

        swapLabel = New Label
        swapLabel.Text = "Use a digital input to swap tables!"
        swapLabel.AutoSize = True
        Me.Controls.Add(swapLabel)

        ' use the form setup of 3 copy buttons in each frame
        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
        Next

        myFrame(0).Text = "Copy Primary to Secondary "
        myFrame(1).Text = "Copy Secondary to Primary"

        Dim buttonWidth As Integer
        For i = 0 To UBound(copyButton)
            copyButton(i) = New Button
            copyButton(i).TextAlign = ContentAlignment.MiddleCenter
            ' Indices 0 to 2 go into the first frame and 3 to 5 into the second.
            If i < 3 Then
                myFrame(0).Controls.Add(copyButton(i))
            Else
                myFrame(1).Controls.Add(copyButton(i))
            End If
            ' copyButtonClick reads this index back from Tag to choose the table and the direction
            ' of the copy.
            copyButton(i).Tag = i                                                           ' which button is it?
            AddHandler copyButton(i).Click, AddressOf copyButtonClick
        Next
        copyButton(0).Text = "Fuel"
        copyButton(1).Text = "Ignition"
        copyButton(2).Text = "Target Lambda"
        copyButton(3).Text = "Fuel"
        copyButton(4).Text = "Ignition"
        copyButton(5).Text = "Target Lambda"
        ' "Target Lambda" is the longest caption, so its auto-sized width becomes the fixed width
        ' of all six buttons, and the buttons line up.
        copyButton(2).AutoSize = True
        buttonWidth = copyButton(2).Width                                               ' get width of longest button
        For i = 0 To UBound(copyButton)
            copyButton(i).Width = buttonWidth                                           ' set all to that width
        Next

        ' Both calls return at once here because setupFlag is still True; layout and enabling
        ' happen later, after Load clears it.
        moveWindow()
        setupEnables()
    End Sub

    Public Sub setupEnables()
        If Not setupFlag Then
            Dim visibleFlag As Boolean

            ' swap button only offered when offline
            If ecuOnline Then
                visibleFlag = False
            Else
                visibleFlag = True
            End If

            swapButton.Visible = visibleFlag
            swapLabel.Visible = Not visibleFlag
        End If
    End Sub

    Sub moveWindow()
        Dim x As Integer

        If Not setupFlag Then
            ' don't set this up when frame being created
            myFrame(0).Location = New Point(10, 50)
            myFrame(0).Size = New Point(170, 150)
            ' The second frame sits 10 pixels to the right of the first, at x = 10 + 170 + 10 =
            ' 190, with the same size.
            myFrame(1).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
            myFrame(1).Size = myFrame(0).Size

            ' Centres the first column in a 170-wide frame; a button 90 wide gives x = (170 - 90)
            ' / 2 = 40. Division with / yields a Double, which is rounded when stored in the
            ' Integer.
            x = (myFrame(0).Width - copyButton(0).Width) / 2
            copyButton(0).Location = New Point(x, 30)
            copyButton(1).Location = New Point(copyButton(0).Left, copyButton(0).Bottom + 10)
            copyButton(2).Location = New Point(copyButton(0).Left, copyButton(1).Bottom + 10)

            ' The second frame's column is placed at a fixed x of 30 instead of being centred.
            copyButton(3).Location = New Point(30, 30)
            copyButton(4).Location = New Point(copyButton(3).Left, copyButton(3).Bottom + 10)
            copyButton(5).Location = New Point(copyButton(3).Left, copyButton(4).Bottom + 10)

            ' The button and the label share the centred top spot; only one of them is visible at
            ' a time.
            x = (ClientSize.Width - swapButton.Width) / 2
            swapButton.Location = New Point(x, 10)

            x = (ClientSize.Width - swapLabel.Width) / 2
            swapLabel.Location = New Point(x, 10)
        End If
    End Sub

    Private Sub swapButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i, j, rowsUpperBound, columnsUpperBound As Integer
        Dim tempLambda As Short
        Dim tempInteger As UInt16

        ' The bounds of fuelSwapped are used for all three table pairs, so each pair is expected
        ' to have the same shape.
        rowsUpperBound = UBound(arrayData.fuelSwapped, 1)
        columnsUpperBound = UBound(arrayData.fuelSwapped, 2)
        ' An online click changes nothing; the button is hidden then anyway.
        If Not ecuOnline Then
            ' swap fuel array
            For i = 0 To rowsUpperBound
                For j = 0 To columnsUpperBound
                    ' Each cell is exchanged through a temporary; the fuel and ignition cells use
                    ' UInt16 and the lambda cells use Short.
                    tempInteger = arrayData.fuel.raw(i, j)
                    arrayData.fuel.raw(i, j) = arrayData.fuelSwapped(i, j)
                    arrayData.fuelSwapped(i, j) = tempInteger
                Next j
            Next i
            'swap ignition array
            For i = 0 To rowsUpperBound
                For j = 0 To columnsUpperBound
                    tempInteger = arrayData.ignition.raw(i, j)
                    arrayData.ignition.raw(i, j) = arrayData.ignitionSwapped(i, j)
                    arrayData.ignitionSwapped(i, j) = tempInteger
                Next j
            Next i
            'swap desired lambda array
            For i = 0 To rowsUpperBound
                For j = 0 To columnsUpperBound
                    tempLambda = arrayData.desiredLambda.raw(i, j)
                    arrayData.desiredLambda.raw(i, j) = arrayData.desiredLambdaSwapped(i, j)
                    arrayData.desiredLambdaSwapped(i, j) = tempLambda
                Next j
            Next i

            ' toggle flag
            usingSecondaryTablesFlag = Not usingSecondaryTablesFlag

            ' update data in all tables
            If frmMain.frmFuelGrid.Visible Then
                frmMain.frmFuelGrid.LoadData()
            End If
            If frmMain.frmIgnitionGrid.Visible Then
                frmMain.frmIgnitionGrid.LoadData()
            End If
            If frmMain.frmDesiredLambdaGrid.Visible Then
                frmMain.frmDesiredLambdaGrid.LoadData()
            End If
        End If
    End Sub

    Private Sub copyButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i, j, rowsUpperBound, columnsUpperBound, buttonNumber As Integer
        ' Gets the index 0 to 5 stored by SetupFrame.
        buttonNumber = CType(sender, Button).Tag
        rowsUpperBound = UBound(arrayData.fuelSwapped, 1)
        columnsUpperBound = UBound(arrayData.fuelSwapped, 2)

        ' buttons actually always copy to secondary tables for online in the case of trims
        If usingSecondaryTablesFlag Then                                              ' if using secondary arrays
            If buttonNumber < 3 Then                                            ' and copy from primary
                buttonNumber = buttonNumber + 3                                 '   convert button to use secondary buttons
            Else                                                                ' if copy from secondary
                buttonNumber = buttonNumber - 3                                 '   convert button to use primary buttons
            End If
        End If

        Select Case buttonNumber
            Case 0
                For i = 0 To rowsUpperBound
                    For j = 0 To columnsUpperBound
                        arrayData.fuelSwapped(i, j) = arrayData.fuel.raw(i, j)
                    Next j
                Next i
                ' The first argument is False in cases 0 to 2, which write the Swapped arrays, and
                ' True in cases 3 to 5, which write .raw. The second argument picks the table: 0
                ' for fuel, 1 for ignition, 2 for lambda.
                WritePrimarySecondaryArrays(False, 0)
            Case 1
                For i = 0 To rowsUpperBound
                    For j = 0 To columnsUpperBound
                        arrayData.ignitionSwapped(i, j) = arrayData.ignition.raw(i, j)
                    Next j
                Next i
                WritePrimarySecondaryArrays(False, 1)
            Case 2
                For i = 0 To rowsUpperBound
                    For j = 0 To columnsUpperBound
                        arrayData.desiredLambdaSwapped(i, j) = arrayData.desiredLambda.raw(i, j)
                    Next j
                Next i
                WritePrimarySecondaryArrays(False, 2)
            Case 3
                For i = 0 To rowsUpperBound
                    For j = 0 To columnsUpperBound
                        arrayData.fuel.raw(i, j) = arrayData.fuelSwapped(i, j)
                    Next j
                Next i
                WritePrimarySecondaryArrays(True, 0)

                ' Only the cases that change .raw reload a grid, since the grid forms are
                ' refreshed from those arrays after a swap.
                If frmMain.frmFuelGrid.Visible Then
                    frmMain.frmFuelGrid.LoadData()
                End If
            Case 4
                For i = 0 To rowsUpperBound
                    For j = 0 To columnsUpperBound
                        arrayData.ignition.raw(i, j) = arrayData.ignitionSwapped(i, j)
                    Next j
                Next i
                WritePrimarySecondaryArrays(True, 1)

                If frmMain.frmIgnitionGrid.Visible Then
                    frmMain.frmIgnitionGrid.LoadData()
                End If
            Case 5
                For i = 0 To rowsUpperBound
                    For j = 0 To columnsUpperBound
                        arrayData.desiredLambda.raw(i, j) = arrayData.desiredLambdaSwapped(i, j)
                    Next j
                Next i
                WritePrimarySecondaryArrays(True, 2)

                If frmMain.frmDesiredLambdaGrid.Visible Then
                    frmMain.frmDesiredLambdaGrid.LoadData()
                End If
            Case Else
                ' Reached only if a Tag falls outside 0 to 5; it shows the value it got.
                MsgBox("copyButton " & buttonNumber)
        End Select
    End Sub
End Class
