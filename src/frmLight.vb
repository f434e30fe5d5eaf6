'**********************************************************************************************************
'frmLight.vb - Display the startup flash light information.
'This does not include the Auto Cal light flash.
'**********************************************************************************************************
Public Class frmLight

    ''' <summary>
    ''' Index of this form's entry in the shared saveWindow array; the constructor sets it to 12,
    ''' the same value frmActivated writes to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer

    ''' <summary>
    ''' True until SetupFrame has created the labels and check boxes, so Resize events raised before
    ''' then do not call moveFrame on controls that do not exist yet.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Set while loadData writes the Checked states, so the CheckedChanged events it raises do not
    ''' make decodeData send values back to the processor.
    ''' </summary>
    Private loadDataFlag As Boolean

    ''' <summary>
    ''' The size given here is replaced in the constructor, which resizes the array to one check box
    ''' per entry of infoLightArray.
    ''' </summary>
    Private myCheckBox(10) As CheckBox
    Private myLabel(2) As Label

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        windowNumber = 12

        Text = "Info Light Config"

        '
        ' Setup frame
        '
        ReDim myCheckBox(UBound(infoLightArray)) 'adjust size of array based on array size in global

    End Sub

    '**********************************************************************************************************
    'Allow hotkeys in this window specific to this window.
    '**********************************************************************************************************
    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

        ' Tells the rest of the program that window 12 has focus, so hotkeys for this window
        ' apply.
        windowWithFocus = 12

    End Sub

    '**********************************************************************************************************
    'Do not inhibit main window hotkeys.
    '**********************************************************************************************************
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate

        ' Zero means no child window holds focus, so the main window's hotkeys work again.
        windowWithFocus = 0

    End Sub

    '**********************************************************************************************************
    'On form closing, do not close but hide the window for later viewing.
    'Save its visibility and active state before closing. Only do this on a manual close.
    '**********************************************************************************************************
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close by the user marks the window as not open; the window state is saved for
        ' every close reason.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = WindowState

        '
        'If the overrideDisposeFlag is set, then cancel this close request.
        '
        If overrideDisposeFlag Then
            ' Cancelling the close and hiding the form keeps it and its controls alive, so
            ' SetupWindow can show it again later.
            e.Cancel = True
            Visible = False
        End If

    End Sub

    '**********************************************************************************************************
    'Call this routine to properly setup the window.
    '**********************************************************************************************************
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        'Restore window to saved position
        If WindowState = FormWindowState.Normal Then
            ' The saved position is applied only in the Normal state, while the client area is
            ' always reset to a fixed size.
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            ClientSize = New Point(400, 360)
        End If

        WindowState = saveWindow(windowNumber).windowState

        Visible = True

        ' Controls are built only on the first call; later calls just show the form and refresh
        ' the check boxes from engineData.
        If setupFlag Then SetupFrame()

        loadData()

    End Sub

    '**********************************************************************************************************
    'Save the window position in the saveWindow array so that it can be used next time it is opened
    '**********************************************************************************************************
    Public Sub SaveFormPosition() 'procedure has to be public, not private.

        ' Bounds are saved only in the Normal state, so a minimized or maximized size never
        ' overwrites the saved position.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If

    End Sub

    '**********************************************************************************************************
    'Move the controls on the form to a fixed position.
    '**********************************************************************************************************
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize

        ' Resize events can fire while the form is still being set up, so layout waits until
        ' setupFlag is cleared.
        If Not setupFlag Then moveFrame()

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeEnd

        ' Saves the position only when a user move or resize ends, not on every Resize event.
        SaveFormPosition()

        Refresh()

    End Sub

    '**********************************************************************************************************
    'Configure the form.
    '**********************************************************************************************************
    Private Sub SetupFrame()
        Dim x As Integer

        SuspendLayout()

        Font = New Font("Arial", fontSize8, FontStyle.Regular)

        '
        ' Labels
        '
        For x = 0 To UBound(myLabel)
            myLabel(x) = New Label
            myLabel(x).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            Controls.Add(myLabel(x))
            myLabel(x).AutoSize = True
        Next

        myLabel(0).Text = "Select the information for the Info Light to display."
        myLabel(1).Text = "The following cannot be disabled." + vbCrLf + vbCrLf + _
                          "1) 2 second startup flash." + vbCrLf + _
                          "2) Info light stays on for an internal ECU error." + vbCrLf + _
                          "3) TPS Auto Cal (rapid flash)"
        myLabel(2).Text = "Note: The number is the blink code. (i.e. 31 = three blinks followed by 1 blink)"

        '
        ' Check boxes
        '
        For x = 0 To UBound(myCheckBox)
            ' The Tag holds the check box index; bit mapping in loadData and decodeData uses the
            ' array index instead.
            myCheckBox(x) = New CheckBox
            Controls.Add(myCheckBox(x))
            myCheckBox(x).AutoSize = True
            myCheckBox(x).Text = infoLightArray(x)
            myCheckBox(x).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            myCheckBox(x).Tag = x
            ' Every check box shares one handler, so any change rebuilds and compares both enable
            ' bytes.
            AddHandler myCheckBox(x).CheckedChanged, AddressOf myCheckBoxCheckChanged
        Next

        ResumeLayout()

        ' Cleared before moveFrame so that later Resize events lay out the new controls.
        setupFlag = False

        loadData()

        moveFrame()

        ' Hiding check box 0 does not change its bit; loadData and decodeData still read and write
        ' bit 0 of infoLightEnable1.
        If ignitionOnlyFlag Then
            myCheckBox(0).Visible = False
        Else
            myCheckBox(0).Visible = True
        End If

    End Sub
    '**********************************************************************************************************
    'Save frame data when checkbox check is changed by user.
    '**********************************************************************************************************
    Private Sub myCheckBoxCheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Returns without writing anything while loadData is filling the boxes.
        decodeData()

    End Sub

    '**********************************************************************************************************
    'Display current data.
    '**********************************************************************************************************
    Private Sub loadData()
        Dim checkByte As Byte
        Dim x As Integer

        ' Setting Checked raises CheckedChanged, so this flag must stay set until both loops have
        ' finished.
        loadDataFlag = True
        For x = 0 To 7
            ' Check box x maps to bit x of infoLightEnable1; for example a value of 9 checks boxes
            ' 0 and 3.
            checkByte = 2 ^ x
            If (engineData.infoLightEnable1 And checkByte) = checkByte Then
                myCheckBox(x).Checked = True
            Else
                myCheckBox(x).Checked = False
            End If
        Next

        ' Boxes from index 8 upward map to infoLightEnable2, with box 8 as bit 0; with eleven
        ' boxes this covers bits 0 to 2. The code needs at least eight check boxes.
        For x = 0 To UBound(myCheckBox) - 8
            checkByte = 2 ^ x
            If (engineData.infoLightEnable2 And checkByte) = checkByte Then
                myCheckBox(x + 8).Checked = True
            Else
                myCheckBox(x + 8).Checked = False
            End If
        Next
        loadDataFlag = False

    End Sub

    '**********************************************************************************************************
    'Display is set. Save it back to processor.
    '**********************************************************************************************************
    Private Sub decodeData()
        Dim checkByte As Byte
        Dim x As Integer

        ' Events raised by loadData arrive while this flag is set and are ignored.
        If Not loadDataFlag Then

            checkByte = 0
            For x = 0 To 7
                If myCheckBox(x).Checked = True Then
                    ' Builds the byte from scratch, so boxes 0 and 3 checked gives 1 + 8 = 9.
                    checkByte = checkByte + (2 ^ x)
                End If
            Next
            ' Writes to the processor only when the byte differs from engineData; a single box
            ' change alters just one byte, so one write follows.
            If engineData.infoLightEnable1 <> checkByte Then
                engineData.infoLightEnable1 = checkByte
                frmEthernet.WriteDigitalArrays()
            End If

            checkByte = 0
            ' Same bit layout as the second loop of loadData, so the two stay symmetric.
            For x = 0 To UBound(myCheckBox) - 8
                If myCheckBox(x + 8).Checked = True Then
                    checkByte = checkByte + (2 ^ x)
                End If
            Next
            ' Both enable bytes are sent through frmEthernet.WriteDigitalArrays, whichever one
            ' changed.
            If engineData.infoLightEnable2 <> checkByte Then
                engineData.infoLightEnable2 = checkByte
                frmEthernet.WriteDigitalArrays()
            End If
        End If

    End Sub

    '**********************************************************************************************************
    'Set form elements to a fixed position.
    '**********************************************************************************************************
    Private Sub moveFrame()
        Dim pixelCount As Single
        Dim x As Integer

        ' Items are stacked top to bottom at a fixed left margin of 15, each placed from the
        ' Bottom of the one above it.
        myLabel(0).Location = New Point(15, 15)

        myLabel(1).Location = New Point(15, myLabel(0).Bottom + 10)
        ' Check boxes start 20 pixels below the second label and sit 20 pixels apart; if that
        ' label ends at 100, box 0 is at 120 and box 10 at 320.
        pixelCount = myLabel(1).Bottom + 20

        For x = 0 To UBound(myCheckBox)
            myCheckBox(x).Location = New Point(15, pixelCount + (20 * x))
        Next

        ' The note label follows the last check box, so its position tracks the number of entries
        ' in infoLightArray.
        pixelCount = myCheckBox(UBound(myCheckBox)).Bottom + 20
        myLabel(2).Location = New Point(15, pixelCount)

    End Sub

End Class
