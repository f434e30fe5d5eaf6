' A fixed-size Windows Forms window for setting up and controlling data acquisition. The
' constructor builds everything beyond the designer buttons and labels: a start-configuration
' frame holding four combo boxes and a value text box, each with a label and a change handler, and
' a download-length frame with nine radio buttons, a custom-minutes text box and Get File / Cancel
' buttons. The window uses slot 21 of the shared saveWindow table to restore its position when
' SetupWindow runs and to record it again after moves, resizes and closes. It also writes 21 or 0
' to the shared windowWithFocus while it is active or inactive.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmDataAcquisition
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' Owned components are released only on an explicit Dispose, not when disposing is
            ' False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataAcquisition))
        Me.GetDirectoryButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.BulkButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ChannelButton = New System.Windows.Forms.Button()
        Me.eraseButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'GetDirectoryButton
        '
        Me.GetDirectoryButton.Location = New System.Drawing.Point(22, 68)
        Me.GetDirectoryButton.Name = "GetDirectoryButton"
        Me.GetDirectoryButton.Size = New System.Drawing.Size(100, 41)
        Me.GetDirectoryButton.TabIndex = 1
        Me.GetDirectoryButton.Text = "Get Directory"
        Me.GetDirectoryButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(232, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Status"
        '
        'StartButton
        '
        Me.StartButton.Location = New System.Drawing.Point(22, 314)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(100, 40)
        Me.StartButton.TabIndex = 8
        Me.StartButton.Text = "Manual Start"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'BulkButton
        '
        Me.BulkButton.Location = New System.Drawing.Point(22, 381)
        Me.BulkButton.Name = "BulkButton"
        Me.BulkButton.Size = New System.Drawing.Size(100, 40)
        Me.BulkButton.TabIndex = 9
        Me.BulkButton.Text = "Bulk Erase (68 seconds)"
        Me.BulkButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(175, 303)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Label3"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(232, 41)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Status"
        '
        'ChannelButton
        '
        Me.ChannelButton.Location = New System.Drawing.Point(22, 13)
        Me.ChannelButton.Name = "ChannelButton"
        Me.ChannelButton.Size = New System.Drawing.Size(100, 41)
        Me.ChannelButton.TabIndex = 17
        Me.ChannelButton.Text = "Channel Selection"
        Me.ChannelButton.UseVisualStyleBackColor = True
        '
        'eraseButton
        '
        Me.eraseButton.Location = New System.Drawing.Point(22, 146)
        Me.eraseButton.Name = "eraseButton"
        Me.eraseButton.Size = New System.Drawing.Size(100, 41)
        Me.eraseButton.TabIndex = 18
        Me.eraseButton.Text = "Erase Files"
        Me.eraseButton.UseVisualStyleBackColor = True
        '
        'frmDataAcquisition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(702, 462)
        Me.Controls.Add(Me.eraseButton)
        Me.Controls.Add(Me.ChannelButton)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BulkButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GetDirectoryButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDataAcquisition"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmDataAcquisition"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' WithEvents lets handlers for these designer controls be attached with Handles clauses.
    ''' </summary>
    Friend WithEvents GetDirectoryButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents BulkButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ChannelButton As System.Windows.Forms.Button
    Friend WithEvents eraseButton As System.Windows.Forms.Button

    ''' <summary>
    ''' The same value 21 is written to windowWithFocus, so it identifies this window in both
    ''' places.
    ''' </summary>
    Private windowNumber As Integer                         'number for this window, only used for saving
    ''' <summary>
    ''' True only for the duration of the SetupFrame call made from SetupWindow.
    ''' </summary>
    Private setupFlag As Boolean

    Private frame As MyFrameBox                             'triggering

    Private channelLabel As Label
    Private channelCombo As MyComboBox
    Private andOrCombo As MyComboBox
    Private andOrLabel As New Label
    Private greaterLessCombo As MyComboBox
    Private greaterLessLabel As Label
    Private conditionLabel As Label
    Private conditionCombo As MyComboBox
    Private valueLabel As Label
    Private valueText As MyTextBox

    Private cancelFlag As Boolean                           'cancel button is pushed
    Private initTimeFlag As Boolean                         '_initial time flag has been set or not
    Private fileNameSave As String                          '_file name given for storing data acquisition data
    Private loopCounter As Byte
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 1025 bytes, indexes 0 to 1024.
    ''' </summary>
    Private dataAcqHeader(1024) As Byte                     '_acquire header info

    Private fileLengthFrame As MyFrameBox                   'length of file to download
    ''' <summary>
    ''' Upper bound 8 gives nine radio buttons; text index 7 is All Data and index 8 is Custom Min.
    ''' </summary>
    Private fileLengthButton(8) As System.Windows.Forms.RadioButton
    Private fileLengthText As MyTextBox
    Private fileLengthLabel As Label
    Private myFileLengthInSec As Single
    Public timeForNextFileFlag As Boolean
    Private getFileButtonFlag As Boolean
    Private getFileButton As Button
    Private myCancelButton As Button
    Private timePerPage As Single                           '_time per page
    Private totalStorageMinutes As Single                   '_minutes that the page size will hold
    Private myValidDataFlag As Boolean                      'flag that blocks (true) or allows (false) user to look at data
    Private myCurrentPage As Integer

    Private debugData As Integer
    ''' <summary>
    ''' Status codes 0 to 8 for the acquisition state.
    ''' </summary>
    Private Const DATA_ACQ_EVENT_NOT_AVALIBLE As Integer = 0
    Private Const DATA_ACQ_EVENT_INIT As Integer = 1
    Private Const DATA_ACQ_EVENT_ARMED As Integer = 2
    Private Const DATA_ACQ_EVENT_RUNNING As Integer = 3
    Private Const DATA_ACQ_EVENT_STOP As Integer = 4
    Private Const DATA_ACQ_EVENT_ERROR As Integer = 5
    Private Const DATA_ACQ_EVENT_OFF As Integer = 6
    Private Const DATA_ACQ_EVENT_WAIT_FOR_SUB_SECTOR_ERASE As Integer = 7
    Private Const DATA_ACQ_EVENT_WAIT_FOR_ERASE As Integer = 8

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        '
        ' sets up the form
        Me.Text = "Data Acquisition Setup and Control"

        ' The trigger controls below are children of this frame, so their positions are relative
        ' to it; no locations are set in the constructor.
        frame = New MyFrameBox                              'triggering
        Me.Controls.Add(frame)
        frame.Text = "Start Configuration "
        channelCombo = New MyComboBox
        frame.Controls.Add(channelCombo)
        AddHandler channelCombo.SelectedIndexChanged, AddressOf channelCombo_SelectedIndexChanged
        channelLabel = New Label
        frame.Controls.Add(channelLabel)
        channelLabel.Text = "Switch"
        channelLabel.AutoSize = True
        andOrCombo = New MyComboBox
        frame.Controls.Add(andOrCombo)
        AddHandler andOrCombo.SelectedIndexChanged, AddressOf AndOrCombo_SelectedIndexChanged
        andOrLabel = New Label
        frame.Controls.Add(andOrLabel)
        andOrLabel.Text = "Logical Operator"
        andOrLabel.AutoSize = True
        conditionCombo = New MyComboBox
        frame.Controls.Add(conditionCombo)
        AddHandler conditionCombo.SelectedIndexChanged, AddressOf conditionCombo_SelectedIndexChanged
        conditionLabel = New Label
        frame.Controls.Add(conditionLabel)
        conditionLabel.Text = "Parameter"
        conditionLabel.AutoSize = True
        greaterLessCombo = New MyComboBox
        frame.Controls.Add(greaterLessCombo)
        AddHandler greaterLessCombo.SelectedIndexChanged, AddressOf greaterLessCombo_SelectedIndexChanged
        greaterLessLabel = New Label
        frame.Controls.Add(greaterLessLabel)
        greaterLessLabel.Text = "Relationship"
        greaterLessLabel.AutoSize = True
        valueText = New MyTextBox
        frame.Controls.Add(valueText)
        AddHandler valueText.LostFocus, AddressOf valueTextLostFocus
        valueLabel = New Label
        frame.Controls.Add(valueLabel)
        valueLabel.Text = "Value"
        valueLabel.AutoSize = True

        windowNumber = 21

        ' The window starts with the shared manual-start request cleared and its button disabled.
        frmGlobal.manualStartEnableFlag = False             'disable START_TO_RECORD button
        frmGlobal.manualStartFlag = False

        loopCounter = 0
                                                            'FILE LENGTH FRAME
        fileLengthFrame = New MyFrameBox
        Me.Controls.Add(fileLengthFrame)
        fileLengthFrame.Text = "Length of File to Download"
        Dim index As Integer                                'create the download length buttons
        ' Every radio button shares FileLengthButtonCheckedChanged, so that handler has to tell
        ' them apart by sender.
        For index = 0 To UBound(fileLengthButton)
            fileLengthButton(index) = New RadioButton
            fileLengthFrame.Controls.Add(fileLengthButton(index))
            With fileLengthButton(index)
                .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf FileLengthButtonCheckedChanged
            End With
        Next index
        fileLengthButton(0).Text = "   1 min"
        fileLengthButton(1).Text = "   5 min"
        fileLengthButton(2).Text = "  10 min"
        fileLengthButton(3).Text = "  20 min"
        fileLengthButton(4).Text = "  30 min"
        fileLengthButton(5).Text = "  45 min"
        fileLengthButton(6).Text = "  60 min"
        fileLengthButton(7).Text = "All Data"
        fileLengthButton(8).Text = "Custom Min"
        ' The All Data button is still created and still has the handler attached; it is only
        ' hidden.
        fileLengthButton(7).Visible = False                 'hide the all data option for now

        fileLengthText = New MyTextBox                      'text to allow custom length download
        fileLengthFrame.Controls.Add(fileLengthText)
        ' The custom length allows 0 to 30000; the start value 2 formatted with F1 replaces the
        ' earlier "2" text with "2.0".
        With fileLengthText
            .myMinValue = 0
            .myMaxValue = 30000
            .myValue = 2
            .Width = 50
            .myFormat = "F1"
            .Text = "2"
            .TextAlign = HorizontalAlignment.Center
            .Text = Format(.myValue, .myFormat)
            AddHandler .LostFocus, AddressOf FileLengthTextLostFocus
        End With

        ' Unlike the other length controls, this label is placed on the form itself, not inside
        ' fileLengthFrame.
        fileLengthLabel = New Label                         'data is arranged in pages (files is a more usual term)
        Me.Controls.Add(fileLengthLabel)
        With fileLengthLabel
            .AutoSize = True
            .Font = New Drawing.Font("Arial", fontSize9, FontStyle.Regular)
        End With

        getFileButton = New Button
        fileLengthFrame.Controls.Add(getFileButton)
        With getFileButton
            .Size = New Point(100, 40)
            .Text = "Get File"
            AddHandler .Click, AddressOf GetFileButton_Click
        End With
        myCancelButton = New Button
        fileLengthFrame.Controls.Add(myCancelButton)
        With myCancelButton
            .Size = New Point(100, 40)
            .Text = "Cancel"
            AddHandler .Click, AddressOf MyCancelButton_Click
        End With

        ' The designer-created bulk erase button stays on the form but is hidden.
        BulkButton.Visible = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' windowWithFocus is 21 while this form is active and is reset to 0 when it loses
        ' activation.
        windowWithFocus = 21
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close made by the user marks the window closed in the saved state; closes for
        ' other reasons leave open as True.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        ' The window state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' Cancelling the close and hiding the form keeps this instance alive instead of disposing
        ' it.
        If overrideDisposeFlag Then                         'flag on when program is going to end
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        'place the form
        saveWindow(windowNumber).open = True
        ' Position and size are applied only in Normal state; the client size is fixed at 390x460,
        ' replacing the designer's 702x462, and the saved width and height are not used here.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(390, 460)
        End If
        ' The saved state is applied after the bounds, so a window saved as maximized opens
        ' maximized.
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        ' setupFlag stays True for exactly the length of the SetupFrame call.
        setupFlag = True
        SetupFrame()
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are stored only in Normal state, so maximized or minimized bounds never overwrite
        ' the saved position.
        If (Me.WindowState = FormWindowState.Normal) Then
            'save the non-maximized form size
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub


    ''' <summary>
    ''' ResizeEnd is raised when the user finishes moving or resizing, so either action saves the
    ''' position.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

End Class
