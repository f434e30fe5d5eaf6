''' <summary>
''' Dialog that edits the shared myGradient settings in one of two modes, chosen by the constructor
''' argument. Gradient mode shows the table's current max and min and the magnitude range mapped
''' from blue to red. Tracer mode shows an enable box, three tracer kinds, a solid color, the
''' lambda/AFR range and a frame for reading logged CSV data. The constructor builds every control
''' with setupFlag True so that the handlers stay inert; the Load handler then fills and lays them
''' out through loadData, clears the flag and applies the enables. Edits to the range boxes
''' recompute five evenly spaced gradient stops, which OnPaint draws as a color bar. The OK button
''' copies the boxes back into myGradient, while the CSV button parses a log into rawData and
''' averages lambda and a correction factor into the shared lambda arrays for each rpm/load cell.
''' </summary>
Public Class frmGradient
    ''' <summary>
    ''' Values for myIndex, set by the constructor. Most branches test only for the gradient value
    ''' and treat every other value as the tracer layout.
    ''' </summary>
    Const MY_INDEX_GRADIENT As Integer = 0
    Const MY_INDEX_TRACER As Integer = 1

    ''' <summary>
    ''' OnPaint compares myGradient.tracerType with TRACER_REAL_TIME to decide whether to hide the
    ''' color bar in tracer mode.
    ''' </summary>
    Const TRACER_REAL_TIME As Integer = 0
    Const TRACER_AFR As Integer = 1
    Const TRACER_DRIVE_2_TUNE As Integer = 2

    ''' <summary>
    ''' Holds the columns of the last CSV read by ReadDataFromFile. Each read replaces it, and
    ''' readFileButton_Click consumes it.
    ''' </summary>
    Private rawData As rawDataType

    ''' <summary>
    ''' data is indexed as (column, sample). points is the highest filled sample index, so -1 means
    ''' no rows were stored.
    ''' </summary>
    Private Structure rawDataType
        Dim fileName As String
        Dim fileNameNoPath As String
        Dim name() As String
        Dim data(,) As Single
        Dim points As Long
    End Structure

    ''' <summary>
    ''' True from construction until the Load handler runs loadData. While it is set, the LostFocus
    ''' and CheckedChanged handlers, setupEnables and OnPaint do nothing, so events fired while
    ''' controls are built and filled cannot write myGradient or paint with unset stops.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' loadData reads these settings when the form loads, and okButton_Click writes the edited
    ''' values back into this field.
    ''' </summary>
    Public myGradient As myGradientStruct
    ''' <summary>
    ''' Five stops. Entries 0 and 4 come from the range boxes of the current mode, and entries 1 to
    ''' 3 are interpolated by setupGradientColors. OnPaint reads the rgb of each stop.
    ''' </summary>
    Public myGradientColor() As myGradientColorStruct = New myGradientColorStruct(4) {}
    Private myLabel() As Label = New Label(1) {}
    Private myFrame As MyFrameBox
    ''' <summary>
    ''' In gradient mode, boxes 0 and 1 hold the magnitude range; in tracer mode, boxes 2 and 3 hold
    ''' the lambda/AFR range. Tag stores each box's index.
    ''' </summary>
    Private configlabel() As Label = New Label(3) {}
    Private configText() As MyTextBox = New MyTextBox(3) {}

    ''' <summary>
    ''' Buttons 0 to 2 select the solid, lambda/AFR colored and Drive-2-Tune tracer kinds. loadData
    ''' sets their captions and positions.
    ''' </summary>
    Private myRadioButton() As RadioButton = New RadioButton(2) {}
    Private myIndex As Byte
    Private enableCheckBox As CheckBox
    Private readFileButton As Button
    Private colorButton As Button
    Private label1 As Label
    Private numAvgLabel As Label
    Private numAvgText As MyTextBox


    ''' <summary>
    ''' Order matters here. loadData runs while setupFlag is still True, so setting Checked on the
    ''' radio buttons does not reach myRadioButtonCheckedChanged. Only after the flag clears does
    ''' setupEnables apply the enables.
    ''' </summary>
    Private Sub frmGradient_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        loadData()
        setupFlag = False
        setupEnables()
    End Sub

    ''' <summary>
    ''' Creates the controls and wires their handlers only. Text, positions and visibility are left
    ''' to loadData at Load time, and myType selects the mode.
    ''' </summary>
    Public Sub New(ByVal myType As Byte)
        Dim i As Integer
        myIndex = myType
        setupFlag = True

        InitializeComponent()
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next

        ' Each config box gets a LostFocus handler that recomputes the gradient stops. The F2
        ' format shows two decimals.
        For i = 0 To UBound(configlabel)
            configlabel(i) = New Label
            Me.Controls.Add(configlabel(i))
            With configlabel(i)
                .AutoSize = True
            End With

            configText(i) = New MyTextBox
            Me.Controls.Add(configText(i))
            With configText(i)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F2"
                .Tag = i
                AddHandler .LostFocus, AddressOf configTextLostFocus
            End With
        Next

        For i = 0 To UBound(myRadioButton)
            myRadioButton(i) = New RadioButton
            Me.Controls.Add(myRadioButton(i))
            With myRadioButton(i)
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf myRadioButtonCheckedChanged
            End With
        Next

        enableCheckBox = New System.Windows.Forms.CheckBox
        Me.Controls.Add(enableCheckBox)
        With enableCheckBox
            .Text = "Enable Tracer"
        End With

        ' The frame groups the Drive-2-Tune CSV controls. setupEnables enables it only when the
        ' third radio button is checked.
        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        myFrame.Text = "Drive-2-Tune"

        colorButton = New Button
        Me.Controls.Add(colorButton)
        AddHandler colorButton.Click, AddressOf colorButtonClick


        readFileButton = New Button
        myFrame.Controls.Add(readFileButton)
        AddHandler readFileButton.Click, AddressOf readFileButton_Click

        label1 = New Label
        myFrame.Controls.Add(label1)

        numAvgLabel = New Label
        myFrame.Controls.Add(numAvgLabel)

        numAvgText = New MyTextBox
        myFrame.Controls.Add(numAvgText)
        AddHandler numAvgText.LostFocus, AddressOf numAvgTextLostFocus

        ' Tracer mode needs the larger client area to fit the radio buttons, the lambda range and
        ' the frame stacked below one another.
        If myIndex = MY_INDEX_GRADIENT Then
            Me.ClientSize = New Point(370, 220)
        Else
            Me.ClientSize = New Point(420, 420)
        End If

    End Sub

    ''' <summary>
    ''' Stores the typed value in myGradient, then rewrites the box with its own format so that the
    ''' shown text matches what was kept.
    ''' </summary>
    Private Sub numAvgTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim temp As Single
        If setupFlag = False Then
            temp = numAvgText.SingleValue
            myGradient.numAverages = temp

            numAvgText.Text = Format(myGradient.numAverages, numAvgText.myFormat)
        End If
    End Sub

    ''' <summary>
    ''' Only tracer mode stores the selected kind immediately; in both modes the enables are
    ''' refreshed. A selection change fires this once for the button that clears and once for the
    ''' button that sets, and both calls end in the same state.
    ''' </summary>
    Private Sub myRadioButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If myIndex = MY_INDEX_TRACER Then
                If myRadioButton(0).Checked Then myGradient.tracerType = TRACER_TYPE_REAL_TIME
                If myRadioButton(1).Checked Then myGradient.tracerType = TRACER_TYPE_AFR
                If myRadioButton(2).Checked Then myGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE
            End If
            setupEnables()
        End If
    End Sub

    ''' <summary>
    ''' Sets texts, visibility and positions from myGradient. Positions chain from the previous
    ''' control's Bottom or Right, so moving one control shifts every control placed after it. The
    ''' gradient and tracer sets share the same left x, and only the current mode's set is shown.
    ''' </summary>
    Private Sub loadData()
        Dim i As Integer
        Dim bLabels As Boolean
        myLabel(0).Text = "Current Table Max " & myGradient.gridMax.ToString(myGradient.format)
        myLabel(1).Text = "Current Table Min " & myGradient.gridMin.ToString(myGradient.format)

        myLabel(0).Location = New Point(100, 10)
        myLabel(1).Location = New Point(100, myLabel(0).Bottom + 10)

        configlabel(0).Text = "Magnitude where the gradient is blue"
        configlabel(1).Text = "Magnitude where the gradient is red"

        configlabel(2).Text = "Lambda/AFR value where the gradient is blue"
        configlabel(3).Text = "Lambda/AFR value where the gradient is red"

        configText(0).Text = Format(myGradient.minValue, myGradient.format)
        configText(1).Text = Format(myGradient.maxValue, myGradient.format)

        configText(2).Text = Format(myGradient.minLambdaValue, myGradient.format)
        configText(3).Text = Format(myGradient.maxLambdaValue, myGradient.format)

        ' bLabels True shows the gradient controls and hides every tracer control; False does the
        ' reverse.
        If myIndex = MY_INDEX_GRADIENT Then
            bLabels = True
            Me.Text = "Setup Gradient based on Table Magnitude"
        Else
            bLabels = False
            Me.Text = "Setup Tracer"
        End If

        myLabel(0).Visible = bLabels
        myLabel(1).Visible = bLabels

        configlabel(0).Visible = bLabels
        configText(0).Visible = bLabels
        configlabel(1).Visible = bLabels
        configText(1).Visible = bLabels

        configlabel(2).Visible = Not bLabels
        configText(2).Visible = Not bLabels
        configlabel(3).Visible = Not bLabels
        configText(3).Visible = Not bLabels

        label1.Visible = Not bLabels
        readFileButton.Visible = Not bLabels

        enableCheckBox.Visible = Not bLabels
        colorButton.Visible = Not bLabels
        For i = 0 To UBound(myRadioButton)
            myRadioButton(i).Visible = Not bLabels
        Next
        myFrame.Visible = Not bLabels

        ' The magnitude boxes sit below the max/min labels. Because those labels are AutoSize,
        ' their Bottom reflects the Text set above.
        configText(0).Location = New Point(100, myLabel(1).Bottom + 20)
        configText(1).Location = New Point(100, configText(0).Bottom + 10)

        configlabel(0).Location = New Point(configText(0).Right + 10, configText(0).Top + 2)
        configlabel(1).Location = New Point(configText(0).Right + 10, configText(1).Top + 2)

        myRadioButton(0).Text = "Solid color tracer"
        myRadioButton(1).Text = "Color based on lambda/AFR value of the cell"
        myRadioButton(2).Text = "Drive-2-Tune"

        enableCheckBox.Location = New Point(100, 10)
        myRadioButton(0).Location = New Point(100, enableCheckBox.Bottom + 10)
        myRadioButton(1).Location = New Point(100, myRadioButton(0).Bottom + 10)
        myRadioButton(2).Location = New Point(100, myRadioButton(1).Bottom + 10)
        ' The color button shows the current tracer color as its face.
        colorButton.BackColor = myGradient.tracerColor
        colorButton.Location = New Point(myRadioButton(0).Right + 10, myRadioButton(0).Top)


        configText(2).Location = New Point(100, myRadioButton(2).Bottom + 20)
        configText(3).Location = New Point(100, configText(2).Bottom + 10)
        configlabel(2).Location = New Point(configText(2).Right + 10, configText(2).Top + 2)
        configlabel(3).Location = New Point(configText(3).Right + 10, configText(3).Top + 2)

        ' OK is centered horizontally and kept 10 pixels above the bottom of the client area sized
        ' in the constructor.
        okButton.Location = New Point((ClientSize.Width - okButton.Width) / 2, ClientSize.Height - okButton.Height - 10)

        myFrame.Location = New Point(100, configlabel(3).Bottom + 20)
        ' The frame width leaves 110 pixels: the 100-pixel left margin plus a 10-pixel right gap.
        ' For example, a tracer width of 420 gives a frame 310 wide.
        myFrame.Size = New Point(ClientSize.Width - 110, 170)
        label1.AutoSize = True
        label1.Text = "In order to read lambda/AFR from a .csv file the file" & vbCrLf & _
                      "must include at a minimum lambda/AFR,target lambda/AFR," & vbCrLf & _
                      "lambda/AFR STF, rpm and load." & vbCrLf & vbCrLf & _
                      "The engine configuration must be exaclty the same" & vbCrLf & _
                      "as when the data was stored."

        label1.Location = New Point(10, 20)

        readFileButton.AutoSize = True
        readFileButton.Text = "Read lambda/AFR data from .csv file"

        With numAvgLabel
            .AutoSize = True
            .Text = "Minimum number of lambda/AFR averages:"
        End With
        ' The box is given a range of 1 to 60000 and the whole-number format F0. Its value is
        ' loaded from myGradient.numAverages.
        With numAvgText
            .TextAlign = HorizontalAlignment.Center
            .Width = 50
            .myFormat = "F0"
            .myMinValue = 1
            .myMaxValue = 60000
            .myValue = myGradient.numAverages
            .Text = Format(.myValue, .myFormat)
        End With
        numAvgLabel.Location = New Point(10, label1.Bottom + 10)
        ' LabelToTextBoxOffset raises the box so that its text lines up with the label beside it.
        numAvgText.Location = New Point(numAvgLabel.Right + 10, numAvgLabel.Top - LabelToTextBoxOffset)

        readFileButton.Location = New Point((myFrame.Width - readFileButton.Width) / 2, numAvgLabel.Bottom + 10)

        ' Must follow the filling of the config boxes above, since it parses their text.
        setupGradientColors()

        ' Runs while setupFlag is True, so checking buttons here writes nothing back. If
        ' tracerType matches no case, no button is checked, and setupEnables later treats the
        ' state as not solid.
        If myIndex = MY_INDEX_TRACER Then
            'Setup tracer radio buttons and enable checkbox
            Select Case myGradient.tracerType
                Case TRACER_TYPE_REAL_TIME
                    myRadioButton(0).Checked = True
                Case TRACER_TYPE_AFR
                    myRadioButton(1).Checked = True
                Case TRACER_TYPE_DRIVE_2_TUNE
                    myRadioButton(2).Checked = True
            End Select

            If myGradient.tracerEnable Then
                enableCheckBox.Checked = True
            Else
                enableCheckBox.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The solid-color tracer (button 0) disables the lambda range and enables the color button;
    ''' any other choice does the reverse. The CSV frame is enabled only for Drive-2-Tune. Refresh
    ''' repaints the bar, which depends on these choices.
    ''' </summary>
    Private Sub setupEnables()
        Dim bEnable As Boolean

        If setupFlag = False Then
            If myRadioButton(0).Checked Then
                bEnable = False
            Else
                bEnable = True
            End If

            configText(2).Enabled = bEnable
            configText(3).Enabled = bEnable
            configlabel(2).Enabled = bEnable
            configlabel(3).Enabled = bEnable
            colorButton.Enabled = Not bEnable

            If myRadioButton(2).Checked Then
                myFrame.Enabled = True
            Else
                myFrame.Enabled = False
            End If
            Me.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' For example, bounds 0.8 and 1.2 give a step of 0.1 and stops 0.8, 0.9, 1.0, 1.1 and 1.2. A
    ''' reversed range gives a negative step and descending stops. CSng throws on text that is not a
    ''' number.
    ''' </summary>
    Private Sub setupGradientColors()
        Dim mystep As Single
        If myIndex = MY_INDEX_GRADIENT Then
            myGradientColor(0).value = CSng(configText(0).Text)
            myGradientColor(4).value = CSng(configText(1).Text)
        Else
            myGradientColor(0).value = CSng(configText(2).Text)
            myGradientColor(4).value = CSng(configText(3).Text)
        End If
        mystep = (myGradientColor(4).value - myGradientColor(0).value) / 4
        myGradientColor(1).value = myGradientColor(0).value + mystep
        myGradientColor(2).value = myGradientColor(0).value + mystep * 2
        myGradientColor(3).value = myGradientColor(0).value + mystep * 3

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Any config box losing focus recomputes all five stops from the boxes of the current mode.
    ''' </summary>
    Private Sub configTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            setupGradientColors()
        End If
    End Sub

    ''' <summary>
    ''' All four boxes are parsed in both modes, including the hidden ones, which still hold the
    ''' values loaded from myGradient.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click
        myGradient.minValue = CSng(configText(0).Text)
        myGradient.maxValue = CSng(configText(1).Text)
        myGradient.minLambdaValue = CSng(configText(2).Text)
        myGradient.maxLambdaValue = CSng(configText(3).Text)
        If myRadioButton(0).Checked Then myGradient.tracerType = TRACER_TYPE_REAL_TIME
        If myRadioButton(1).Checked Then myGradient.tracerType = TRACER_TYPE_AFR
        If myRadioButton(2).Checked Then myGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE
        If enableCheckBox.Checked = True Then
            myGradient.tracerEnable = True
        Else
            myGradient.tracerEnable = False
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' Draws four vertical gradient bands at the left edge, each blending stop i into stop i+1.
    ''' Each band is labelled at its top with its stop value, and the bottom is labelled with stop
    ''' 4. For example, a client height of 220 gives deltaY 50 and bands starting at y 10, 60, 110
    ''' and 160.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myPen As Pen
        Dim width As Integer
        Dim deltaY As Single
        Dim myBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim mystring As String
        Dim myStringLen As SizeF
        Dim i As Integer
        Dim okFlag As Boolean

        If setupFlag = False Then
            ' This first brush only feeds myPen. The loop disposes and replaces it, and the final
            ' brush is disposed at the end.
            myBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 10), _
                                                                  New Point(200, 10), _
                                                                  myGradientColor(4).rgb, _
                                                                  myGradientColor(3).rgb)
            myPen = New Pen(myBrush)
            okFlag = True

            If myIndex = MY_INDEX_TRACER Then
                If myGradient.tracerType = TRACER_REAL_TIME Then
                    okFlag = False
                End If
            End If

            If okFlag Then
                ' Twenty pixels of margin are split as 10 at the top and 10 at the bottom. Each
                ' band is 35 pixels wide.
                deltaY = (Me.ClientSize.Height - 20) / 4
                width = 35
                For i = 0 To 3
                    myBrush.Dispose()
                    myBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New Point(10, 10), _
                                                                          New Point(10, 10 + deltaY), _
                                                                          myGradientColor(i).rgb, _
                                                                          myGradientColor(i + 1).rgb)
                    e.Graphics.FillRectangle(myBrush, 10, deltaY * i + 10, width, deltaY)
                    mystring = Format(myGradientColor(i).value, myGradient.format)
                    myStringLen = e.Graphics.MeasureString(mystring, Me.Font)
                    ' The label's x is the bar width plus half the text width, so wider labels
                    ' start farther to the right.
                    e.Graphics.DrawString(mystring, Me.Font, System.Drawing.Brushes.Black, width + myStringLen.Width / 2, deltaY * i + myStringLen.Height / 2 + 1)
                Next
                'label the last one
                mystring = Format(myGradientColor(4).value, myGradient.format)
                myStringLen = e.Graphics.MeasureString(mystring, Me.Font)
                e.Graphics.DrawString(mystring, Me.Font, System.Drawing.Brushes.Black, width + myStringLen.Width / 2, deltaY * 4 - 1)
            End If
            myPen.Dispose()
            myBrush.Dispose()


        End If


    End Sub

    ''' <summary>
    ''' Returns the result of the last file read. With multiselect, each chosen file is read in turn
    ''' into rawData, so only the last file's data remains. Cancel returns False.
    ''' </summary>
    Private Function OpenFile() As Boolean
        Dim OFD As New OpenFileDialog
        Dim myFileName As String
        Dim i As Integer

        OpenFile = False

        OFD.InitialDirectory = directoryForCsv
        OFD.Title = "File to Overlay"
        OFD.Filter = "Text Files (*.csv)|*.csv|All Files (*.*)|*.*"
        OFD.Multiselect = True
        If OFD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            i = 0
            For Each myFileName In OFD.FileNames
                ' Remembers the folder for the next dialog.
                directoryForCsv = System.IO.Path.GetDirectoryName(myFileName)
                OpenFile = ReadDataFromFile(myFileName, OFD.SafeFileNames(i))
                i = i + 1

                If OpenFile = False Then
                    MsgBox("File Error! " & myFileName, MsgBoxStyle.Critical, msgBoxTitle)
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Parses a CSV whose first line is the header. Non-blank header names become columns, and each
    ''' later line with the same field count as the header is stored as a sample. Returns True if at
    ''' least one sample was stored.
    ''' </summary>
    Function ReadDataFromFile(ByVal FileName As String, ByVal FileNameNoPath As String) As Boolean
        Me.Cursor = Cursors.WaitCursor
        Dim MyReader As System.IO.StreamReader
        Dim block As String
        Dim myLine() As String
        Dim d As Long
        Dim e As Long
        Dim f As Long
        Dim c As Long = 1
        Dim LastLine As Integer
        Dim temp() As String
        Dim tempB() As String
        Dim start As Integer = 0
        Dim numVars As Integer
        Dim Index As Integer
        Dim varIndex() As Integer

        Try
            MyReader = New System.IO.StreamReader(FileName)
            Try
                block = MyReader.ReadToEnd()
                ' Splitting on carriage return alone leaves any line feed at the start of the next
                ' element.
                myLine = block.Split(Microsoft.VisualBasic.Chr(13))
            Finally
                If Not MyReader Is Nothing Then
                    CType(MyReader, System.IDisposable).Dispose()
                End If
            End Try

        Catch ex As Exception
            ' On a read error the message is shown, and parsing continues on a single empty line.
            ReDim myLine(0)
            myLine(0) = ""
            MsgBox(ex.Message, MsgBoxStyle.Critical, msgBoxTitle)
        End Try

        ' c counts the header rows. Samples are the lines after the header, read as myLine(f + c).
        LastLine = UBound(myLine) - c

        'Find the header line
        temp = Split(myLine(0), ",")

        'count number of variables
        Index = -1
        ' numVars is the header's highest field index, and Index ends as the highest index among
        ' non-blank names. For example, the header RPM,,TPS gives numVars 2 and Index 1.
        numVars = UBound(temp)
        For d = 0 To numVars
            If Trim(temp(d)) <> "" Then
                Index = Index + 1
            End If
        Next
        ReadDataFromFile = False

        ' Sized for every data line, although lines whose field count differs are skipped.
        ReDim rawData.data(Index, LastLine)
        ReDim rawData.name(Index)
        ReDim varIndex(Index)

        'Setup data arrays
        e = 0
        For d = 0 To UBound(temp)
            If Trim(temp(d)) <> "" Then
                rawData.name(e) = temp(d)
                ' varIndex maps each stored column to its field position in a line, skipping blank
                ' header fields. In the example above, RPM maps to 0 and TPS maps to 2.
                varIndex(e) = d
                e = e + 1
            End If
        Next

        rawData.points = -1


        For f = 0 To LastLine

            tempB = Split(myLine(f + c), ",")
            temp = Split(myLine(f + c), ",")

            ' Only lines with exactly as many commas as the header are kept. Samples fill
            ' consecutively, so skipped lines leave no gaps.
            If UBound(tempB) = numVars Then

                For e = 0 To Index
                    Try
                        ' A field that does not convert to Single is stored as 0 rather than
                        ' dropping the row.
                        rawData.data(e, rawData.points + 1) = CSng(tempB(varIndex(e)))
                    Catch ex As Exception
                        rawData.data(e, rawData.points + 1) = 0
                    End Try
                Next
                rawData.points = rawData.points + 1
                rawData.fileName = FileName
                rawData.fileNameNoPath = FileNameNoPath
                ReadDataFromFile = True
            End If
        Next

        Me.Cursor = Cursors.Default

        If ReadDataFromFile = False Then
            'No data was loaded
            MsgBox("File: " & FileName & " Contains no usable data!", MsgBoxStyle.Information, msgBoxTitle)
        End If
    End Function


    ''' <summary>
    ''' Cancelling keeps the current color. The button face is updated only when the color changed.
    ''' </summary>
    Private Sub colorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ColorSelect As New ColorDialog
        Dim tempColor As System.Drawing.Color
        ColorSelect.Color = myGradient.tracerColor
        If ColorSelect.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tempColor = ColorSelect.Color
        Else
            tempColor = myGradient.tracerColor
        End If
        ColorSelect.Dispose()

        If tempColor <> myGradient.tracerColor Then
            myGradient.tracerColor = tempColor
            colorButton.BackColor = tempColor
        End If

    End Sub

    ''' <summary>
    ''' Reads a log and finds the required columns by exact header name. If the engine's load type
    ''' has a matching column, it bins every sample into the lambda arrays and reloads the fuel
    ''' grid.
    ''' </summary>
    Private Sub readFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rpmIndex As Integer = -1
        Dim loadMapIndex As Integer = -1
        Dim loadTPSIndex As Integer = -1
        Dim lambdaIndex As Integer = -1
        Dim mafIndex As Integer = -1
        Dim stfIndex As Integer = -1
        Dim targetLamIndex As Integer = -1
        Dim mapFlag As Boolean = True
        Dim bData As Boolean
        Dim i As Integer
        Dim s As String
        Dim sFlag As Boolean
        Dim lambIndex As Integer

        bData = OpenFile()
        s = ""
        If bData Then
            sFlag = False
            For i = 0 To UBound(rawData.name)
                If sFlag = False Then
                    ' Builds a two-column listing of header names, shown only to super users
                    ' together with the found indexes.
                    s = s & i & " " & rawData.name(i) & vbTab & vbTab
                    sFlag = True
                Else
                    s = s & i & " " & rawData.name(i) & vbCrLf
                    sFlag = False
                End If

                ' Names must match exactly, including case and spacing. When two names map to one
                ' index, such as Target Lambda and Target AFR, the later column wins.
                Select Case rawData.name(i)
                    Case "RPM"
                        rpmIndex = i
                    Case "MAP (kPa)"
                        loadMapIndex = i
                        ' mapFlag records the MAP unit. False means kPa, which triggers the psi
                        ' conversion below.
                        mapFlag = False
                    Case "MAP (psi)"
                        loadMapIndex = i
                        mapFlag = True
                    Case "TPS (%)"
                        loadTPSIndex = i
                    Case "Measured Lambda #1"
                        lambdaIndex = i
                    Case "Measured AFR #1"
                        lambdaIndex = i
                    Case "MAF Load (gram/rev)"
                        mafIndex = i
                    Case "Lambda/AFR STF #1 (%)"
                        stfIndex = i
                    Case "Target Lambda"
                        targetLamIndex = i
                    Case "Target AFR"
                        targetLamIndex = i
                End Select
            Next
            s = s & vbCrLf
            s = s & "RPM " & rpmIndex & vbCrLf
            s = s & "TPS " & loadTPSIndex & vbCrLf
            s = s & "MAP " & loadMapIndex & vbCrLf
            s = s & "Lambda " & lambdaIndex & vbCrLf
            s = s & "MAF " & mafIndex & vbCrLf
            s = s & "STF " & stfIndex & vbCrLf

            ' The column listing is shown only when superUserFlag is set.
            If superUserFlag Then
                MsgBox(s)
            End If

            ' bData is reused from here on to mean that every column needed was found.
            bData = False


            ' A column index of -1 means not found.
            ' loadMapIndex also starts at -1, so the same test covers it.
            If rpmIndex >= 0 And lambdaIndex >= 0 And stfIndex >= 0 And targetLamIndex >= 0 Then
                ' Which load column is required depends on engineData.loadType. An unknown load
                ' type leaves bData False.
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        If loadTPSIndex >= 0 Then bData = True

                    Case LOAD_TYPE_MAP
                        If loadMapIndex >= 0 Then bData = True
                    Case LOAD_TYPE_MAF
                        If mafIndex >= 0 Then bData = True
                End Select
            End If


            Dim numPoints As Integer
            Dim rpmData() As Single
            Dim loadData() As Single
            Dim lambdaData() As Single
            Dim stfData() As Single
            Dim targetlamData() As Single

            If bData Then
                ' points is the highest sample index, so the arrays are sized to it and the loop
                ' includes it.
                numPoints = CInt(rawData.points)

                ReDim rpmData(numPoints)
                ReDim loadData(numPoints)
                ReDim lambdaData(numPoints)
                ReDim stfData(numPoints)
                ReDim targetlamData(numPoints)
                'Fill arrays
                For i = 0 To numPoints
                    rpmData(i) = rawData.data(rpmIndex, i)
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            ' Each load value is scaled by the factor for its type before being
                            ' compared with arrayData.loadArray.
                            loadData(i) = rawData.data(loadTPSIndex, i) * 10
                        Case LOAD_TYPE_MAP
                            loadData(i) = rawData.data(loadMapIndex, i) * 100
                            If mapFlag = False Then
                                'kPa to psi
                                loadData(i) = loadData(i) * 0.14503824327658524
                            End If
                        Case LOAD_TYPE_MAF
                            loadData(i) = rawData.data(mafIndex, i) * 100
                    End Select
                    lambdaData(i) = rawData.data(lambdaIndex, i)
                    stfData(i) = rawData.data(stfIndex, i)
                    targetlamData(i) = rawData.data(targetLamIndex, i)
                Next


                ' Totals, counts and factors are cleared over the bounds of lambdaArray, so all
                ' three arrays must be at least that size.
                For lambIndex = 0 To UBound(lambdaArray, 1)
                    For i = 0 To UBound(lambdaArray, 2)
                        lambdaArrayTotal(lambIndex, i) = 0
                        lambdaArrayCounts(lambIndex, i) = 0
                        lambdaArrayFactor(lambIndex, i) = 0
                    Next
                Next


                For i = 0 To numPoints
                    Dim index1 As Integer = 0
                    Dim index2 As Integer = 0
                    'rpm
                    Dim k As Integer
                    ' Finds the last rpm breakpoint below the sample: index1 is that breakpoint
                    ' and index2 the next. With an ascending axis 1000, 2000, 3000, rpm 2500 gives
                    ' 1 and 2; rpm 500 leaves both at 0; and 3500 gives 2 and 3, with 3 clamped to
                    ' 2.
                    For k = 0 To UBound(arrayData.rpmArray)
                        If rpmData(i) > arrayData.rpmArray(k) Then
                            index1 = k
                            index2 = k + 1
                        End If
                    Next
                    If index2 > UBound(arrayData.rpmArray) Then
                        index2 = UBound(arrayData.rpmArray)
                    End If

                    'load
                    Dim ii As Integer
                    Dim j1 As Integer = 0
                    Dim j2 As Integer = 0
                    For ii = 0 To UBound(arrayData.loadArray)
                        If loadData(i) > arrayData.loadArray(ii) Then
                            j1 = ii
                            j2 = ii + 1
                        End If
                    Next
                    If j2 > UBound(arrayData.loadArray) Then
                        j2 = UBound(arrayData.loadArray)
                    End If

                    ' Mirrors the load indexes. With four breakpoints, j1 of 1 becomes 2 and j1 of
                    ' 3 becomes 0.
                    j1 = UBound(arrayData.loadArray) - j1
                    j2 = UBound(arrayData.loadArray) - j2

                    'index1, index2 define indexies into rpm axis
                    'j1,j2 define indexies into load axis

                    computeSum(index1, j1, lambdaData(i), targetlamData(i), stfData(i))
                    ' Each sample counts toward all four cells around it with equal weight. At a
                    ' clamped edge, several calls hit the same cell, so that cell counts the
                    ' sample two or four times.
                    computeSum(index2, j1, lambdaData(i), targetlamData(i), stfData(i))
                    computeSum(index1, j2, lambdaData(i), targetlamData(i), stfData(i))
                    computeSum(index2, j2, lambdaData(i), targetlamData(i), stfData(i))

                Next


                For lambIndex = 0 To UBound(lambdaArray, 1)
                    For i = 0 To UBound(lambdaArray, 2)
                        ' Cells with no samples are marked -1 in both arrays; the others get the
                        ' mean lambda and the mean factor. For example, totals of 1.9 over 2
                        ' samples give 0.95.
                        If lambdaArrayCounts(lambIndex, i) = 0 Then
                            lambdaArray(lambIndex, i) = -1
                            lambdaArrayFactor(lambIndex, i) = -1
                        Else
                            lambdaArray(lambIndex, i) = lambdaArrayTotal(lambIndex, i) / lambdaArrayCounts(lambIndex, i)
                            lambdaArrayFactor(lambIndex, i) = lambdaArrayFactor(lambIndex, i) / lambdaArrayCounts(lambIndex, i)
                        End If
                    Next
                Next

                ' Reloads the fuel grid so that it shows the new lambda arrays.
                frmMain.frmFuelGrid.LoadData()
            Else
                'The false should be because lambda data is missing
                frmMain.myMsgBox("The csv file must contain rpm, load, lambda, target lambda and lambda stf ", myMsgBoxType.Ok)
            End If
        Else
            frmMain.myMsgBox("Invalid File", myMsgBoxType.Ok)
        End If
    End Sub 'eom

    ''' <summary>
    ''' Adds one sample to a cell. The factor adds the relative lambda error to the STF offset:
    ''' lambda 1.0, target 0.8 and STF 105 give 1 + 0.25 + 0.05 = 1.3. A target of 0 makes the
    ''' factor infinite or NaN under Single arithmetic.
    ''' </summary>
    Private Sub computeSum(ByVal rpmIndex As Integer, ByVal loadIndex As Integer, ByVal lam As Single, ByVal lamDes As Single, ByVal stf As Single)
        Dim tempFactor As Single
        lambdaArrayTotal(rpmIndex, loadIndex) = lambdaArrayTotal(rpmIndex, loadIndex) + lam
        lambdaArrayCounts(rpmIndex, loadIndex) = lambdaArrayCounts(rpmIndex, loadIndex) + 1
        tempFactor = 1 + (lam - lamDes) / lamDes + (stf - 100.0) / 100.0
        lambdaArrayFactor(rpmIndex, loadIndex) = lambdaArrayFactor(rpmIndex, loadIndex) + tempFactor
    End Sub

End Class
