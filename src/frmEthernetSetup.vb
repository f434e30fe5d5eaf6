' Provides a small window for choosing the Ethernet receive timeout, keeping its position, state
' and open flag in slot 58 of the shared saveWindow table. SetupWindow restores the saved
' geometry, shows the form and builds its controls through SetupFrame, and selection changes are
' ignored while setupFlag is set. Picking an entry afterwards rewrites the global
' ethernetTimeOutValue in milliseconds, which ReadDiagnostic applies as the socket receive
' timeout. When overrideDisposeFlag is set, closing becomes hiding, so the same instance may be
' set up again.
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic
Imports System
Imports System.Threading
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Graphics
Imports Microsoft.VisualBasic.DateAndTime

Public Class frmEthernetSetup

    Dim windowNumber As Integer   ' this windows number as listed in the saveWindow table
    Dim setupFlag As Boolean      ' true if we are setting up this window

    ' controls
    Dim timeOutCombo As MyComboBox
    Dim timeOutLabel As Label
    Dim myLabel As Label

    '------------------------------------------------------------------------------------------
    '	NEW
    '------------------------------------------------------------------------------------------
    Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This number is both the saveWindow slot used throughout and the value written to
        ' windowWithFocus on activation.
        windowNumber = 58
        Text = "Ethernet Setup"
    End Sub

    '------------------------------------------------------------------------------------------
    '	FORM ACTIVATED
    '------------------------------------------------------------------------------------------
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Marks this window as focused using the same number as windowNumber; deactivation resets
        ' it to 0.
        windowWithFocus = 58
    End Sub

    '------------------------------------------------------------------------------------------
    '	FORM DEACTIVATED
    '------------------------------------------------------------------------------------------
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    '-------------------------------------------------------------------------------------------------------------------------------------------
    '   Form Closing
    '-------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only a user close marks the window as not open; for other close reasons the saved open
        ' flag stays as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' save my windows state
        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form hidden, keeping this
        ' instance and its controls alive for a later SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Visible = False
        End If
    End Sub

    '------------------------------------------------------------------------------------------
    '   SETUP WINDOW
    '------------------------------------------------------------------------------------------
    Public Sub SetupWindow()

        ' Saved top and left are applied only while the form is in Normal state, and the saved
        ' WindowState is applied afterwards. The client area is fixed at 300 by 300 rather than
        ' taken from the saved width and height.
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            ClientSize = New Point(300, 300)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Visible = True
        ' setupFlag stays True while SetupFrame builds the controls, so the initial selection
        ' cannot overwrite ethernetTimeOutValue.
        setupFlag = True
        SetupFrame()
        setupFlag = False
    End Sub

    '------------------------------------------------------------------------------------------
    '	STORE FORM POSITION INTO SAVEWINDOW TABLE
    '------------------------------------------------------------------------------------------
    Public Sub SaveFormPosition()
        ' Bounds are recorded only in Normal state, so minimised or maximised sizes never replace
        ' the stored ones.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    '-------------------------------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------------------------------

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' ResizeEnd also fires when a move ends, so this keeps the saved position current after
        ' dragging.
        SaveFormPosition()
        Refresh()
    End Sub

    '------------------------------------------------------------------------------------------
    '   SETUP FRAME
    '------------------------------------------------------------------------------------------
    Private Sub SetupFrame()
        Dim tempInteger As Integer

        ' Controls left from an earlier setup of this hidden instance are removed before new ones are built.
        If timeOutCombo IsNot Nothing Then
            timeOutCombo.Dispose()
            timeOutLabel.Dispose()
            myLabel.Dispose()
        End If

        ' Receive Timeout
        timeOutCombo = New MyComboBox
        Controls.Add(timeOutCombo)
        timeOutCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        timeOutCombo.Items.Clear()
        ' The combo lists ethernetTimeOutArray in order, and its positions are what the handler
        ' turns into milliseconds.
        For tempInteger = 0 To UBound(ethernetTimeOutArray)
            timeOutCombo.Items.Add(ethernetTimeOutArray(tempInteger))
        Next
        ' Reverses the handler's mapping by dividing milliseconds by 1000 and rounding to an
        ' index: 3000 selects entry 3, while 500 gives 0.5, which rounds to 0 and selects entry 0.
        tempInteger = ethernetTimeOutValue / 1000
        ' A stored value past the end of the list shows entry 0 without changing
        ' ethernetTimeOutValue.
        If tempInteger > UBound(ethernetTimeOutArray) Then
            timeOutCombo.SelectedIndex = 0
        Else
            timeOutCombo.SelectedIndex = tempInteger
        End If
        ' The handler is attached after the initial selection, so filling and selecting the list
        ' does not raise it.
        AddHandler timeOutCombo.SelectedIndexChanged, AddressOf timeOutComboSelectedIndexChanged

        timeOutLabel = New Label
        Controls.Add(timeOutLabel)
        timeOutLabel.Text = "Receive Timeout"
        timeOutLabel.Location = New Point(20, 20)
        timeOutCombo.Location = New Point(20, 40)

        myLabel = New Label
        Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Location = New Point(10, 100)
            .Text = "Note:" & vbCrLf & _
                    "In order to improve direct connection performance." & vbCrLf & _
                    "Please set your PC IP address to 169.254.112.100"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With
    End Sub

    '------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------
    Private Sub timeOutComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ignored while SetupWindow is building the frame.
        If setupFlag = False Then
            ' Entry 0 means 500 ms, and any other entry n means n seconds, so entry 2 sets 2000
            ' ms. The new value takes effect on the next ReadDiagnostic, which copies it into the
            ' socket timeout.
            If timeOutCombo.SelectedIndex = 0 Then
                ethernetTimeOutValue = 500
            Else
                ethernetTimeOutValue = 1000 * timeOutCombo.SelectedIndex
            End If
        End If

    End Sub

End Class
