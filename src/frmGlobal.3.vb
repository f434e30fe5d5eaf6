' Sets the application's shared settings back to defaults and converts values between user units
' and the ECU's integer units. The reset routines write module-level state that other code reads:
' branding and help file names, display channel lists, gradient and tracer settings, plot traces,
' the saved window layout and colours. resetTheDisplays and resetConfig both write the same three
' gradient records. resetConfig changes only their enable flags and leaves the ranges and formats
' alone. The conversions come in pairs: the send direction clamps the input and then scales it,
' and the receive direction divides. With Option Strict Off, storing a floating result in Byte,
' Short or UShort rounds to the nearest integer, with halves going to the even neighbour, and a
' value out of range throws.
Option Strict Off

Imports System.IO.Ports
Imports System.Runtime.InteropServices

Partial Module frmGlobal
  'set up the lable for the main window
  Public Sub setupLables()
    ' Picks the product name, message box title, background image and help file names from
    ' monitorModeFlag, and any mode other than 2, 3 or 4 takes the last branch. The label is the
    ' product name plus versionString. Only mode 2 takes its image and icon from embedded
    ' resources, so it needs no files on disk. Modes 3 and 4 load image files at run time, and the
    ' last branch does not set a background image.
    Select Case monitorModeFlag '9-2-15
      Case 2
        Dim monitorBuildFlag As Boolean = True
        If monitorBuildFlag = True Then
          mainWindowLabel = "SALab by Fenmedor  (Version: " & versionString & ")"
        Else
          mainWindowLabel = "SALab by Fenmedor  (Version: " & versionString & "." & frmEthernet.padZeros(0, 2) & ")"
        End If

        msgBoxTitle = "SALab"
        frmMain.BackgroundImage = My.Resources.fenmedor_logo
        frmMain.Icon = My.Resources.fenmedor_C2
        HELP_FILE_NAME_PDF = "SALabManual.pdf"
        HELP_FILE_WIRE_DIAGRAM = "SALabWireDiagram.pdf"
        HELP_FILE_NAME_CHM = "SALabMonitorHelp.chm"

      Case 3
        Dim monitorBuildFlag As Boolean = True
        If monitorBuildFlag = True Then
          mainWindowLabel = "NWUAVmonitor by PRIVOTRO  (Version: " & versionString & ")"
        Else
          mainWindowLabel = "NWUAVmonitor by PRIVOTRO  (Version: " & versionString & "." & frmEthernet.padZeros(0, 2) & ")"
        End If

        msgBoxTitle = "NWUAVmonitor"
        ' The image path is relative to the current working directory, and a missing file throws.
        ' Help file names are set in every mode but 4, which keeps whatever values were there
        ' before.
        frmMain.BackgroundImage = Image.FromFile("PRIVOTRO_background.jpg")
        HELP_FILE_NAME_PDF = "PRIVOTROManual.pdf"
        HELP_FILE_WIRE_DIAGRAM = "PRIVOTROWireDiagram.pdf"
        HELP_FILE_NAME_CHM = "PRIVOTROMonitorHelp.chm"

      Case 4
        msgBoxTitle = "pe3Monitor"
        Dim monitorBuildFlag As Boolean = True
        If monitorBuildFlag = True Then
          mainWindowLabel = "pe3Monitor by Example Engineering Co  (Version: " & versionString & ")"
        Else
          mainWindowLabel = "pe3Monitor by Example Engineering Co  (Version: " & versionString & "." & frmEthernet.padZeros(0, 2) & ")"
        End If
        frmMain.BackgroundImage = Image.FromFile("TELNOVO-E-Logo-500x200.bmp")

      Case Else
        msgBoxTitle = "welmeLin"
        Dim monitorBuildFlag As Boolean = True
        If monitorBuildFlag = True Then
          mainWindowLabel = "welmeLin by Example Engineering Co  (Version: " & versionString & ")"
        Else
          mainWindowLabel = "welmeLin by Example Engineering Co  (Version: " & versionString & "." & frmEthernet.padZeros(0, 2) & ")"
        End If
        HELP_FILE_NAME_PDF = "welmeLinManual.pdf"
        HELP_FILE_WIRE_DIAGRAM = "welmeLinWireDiagram.pdf"
        HELP_FILE_NAME_CHM = "welmeLinMonitorHelp.chm"
    End Select

  End Sub

  'set all the display windows to initial values
  Public Sub resetTheDisplays()

    ' Each display index has a font, a digital flag, a size and a column of channel numbers in
    ' myDisplayNames(slot, display). Index 0 is the main window, 1 the small digital box and 2 the
    ' histogram. The explicit slots are set first, and the loops after each list write slot k = k
    ' for every slot past the list.
    Dim i As Integer
    Dim j As Integer
    Dim k As Integer

    'set Main Window Displays
    myDisplayFont(0) = 1
    myDisplayIncludeDigital(0) = True
    ' In ignition-only mode the main display lists eight channels at size 9. Otherwise it lists
    ' ten channels at size 10, unless mode 4 lays it out itself.
    If ignitionOnlyFlag = True Then 'SP mode
      'set the ignition only displays for main display window
      myDisplaySize(0) = 9
      myDisplayNames(0, 0) = 1
      myDisplayNames(1, 0) = 6
      myDisplayNames(2, 0) = 14
      myDisplayNames(3, 0) = 16
      myDisplayNames(4, 0) = 5
      myDisplayNames(5, 0) = 8
      myDisplayNames(6, 0) = 15
      myDisplayNames(7, 0) = 13

    Else

      'set the generic display
      If monitorModeFlag = 4 Then
        ' Mode 4 takes its main display layout from setupTelnovoDisplay instead of the list below.
        setupTelnovoDisplay()
      Else


        myDisplaySize(0) = 10
        myDisplayNames(0, 0) = 1
        myDisplayNames(1, 0) = 3
        myDisplayNames(2, 0) = 6
        myDisplayNames(3, 0) = 14

        myDisplayNames(4, 0) = 16
        myDisplayNames(5, 0) = 5
        myDisplayNames(6, 0) = 4
        myDisplayNames(7, 0) = 8
        myDisplayNames(8, 0) = 15
        myDisplayNames(9, 0) = 13
      End If

    End If

    ' Fills main display slots from 10 up to the array's upper bound with their own positions, so
    ' slot 12 holds channel 12.
    For k = 10 To UBound(myDisplayNames, 1)
      myDisplayNames(k, 0) = k
    Next

    'set small digital displays (2nd from the top in box)
    myDisplayFont(1) = 3
    myDisplayIncludeDigital(1) = False
    myDisplaySize(1) = 12
    myDisplayNames(0, 1) = 1
    myDisplayNames(1, 1) = 6
    myDisplayNames(2, 1) = 17

    ' Display 1 names three channels and then fills slots from 3 upward with their own numbers,
    ' even though its size is 12.
    For k = 3 To UBound(myDisplayNames, 1)
      myDisplayNames(k, 1) = k
    Next

    'set histogram bar graph display (3rd from the top in box)
    myDisplayFont(2) = 1
    myDisplayIncludeDigital(2) = False
    myDisplaySize(2) = 7
    myDisplayNames(0, 2) = 1
    myDisplayNames(1, 2) = 6
    myDisplayNames(2, 2) = 3
    myDisplayNames(3, 2) = 5

    ' Display 2 fills slots from 4 upward the same way, after its four named channels.
    For k = 4 To UBound(myDisplayNames, 1)
      myDisplayNames(k, 2) = k
    Next

    'set the default gradient display settings
    fuelGradient.format = "F2"
    fuelGradient.gradientType = GRADIENT_TYPE_MAGNITUDE
    fuelGradient.gradientEnable = False
    fuelGradient.tracerEnable = False
    fuelGradient.tracerType = TRACER_TYPE_REAL_TIME
    fuelGradient.minValue = 2
    fuelGradient.maxValue = 8
    fuelGradient.minLambdaValue = 13.7
    fuelGradient.maxLambdaValue = 15.7
    fuelGradient.numAverages = 5

    ignitionGradient.format = "F1"
    ignitionGradient.gradientType = GRADIENT_TYPE_MAGNITUDE
    ignitionGradient.gradientEnable = False
    ignitionGradient.tracerEnable = False
    ignitionGradient.tracerType = TRACER_TYPE_REAL_TIME
    ignitionGradient.minValue = 0
    ignitionGradient.maxValue = 10
    ignitionGradient.minLambdaValue = 13.7
    ignitionGradient.maxLambdaValue = 15.7
    ignitionGradient.numAverages = 5

    desiredLambdaGradient.format = "F2"
    desiredLambdaGradient.gradientType = GRADIENT_TYPE_MAGNITUDE
    desiredLambdaGradient.gradientEnable = False
    desiredLambdaGradient.tracerEnable = False
    desiredLambdaGradient.tracerType = TRACER_TYPE_REAL_TIME
    desiredLambdaGradient.minValue = 1
    desiredLambdaGradient.maxValue = 1.3
    desiredLambdaGradient.minLambdaValue = 13.7
    desiredLambdaGradient.maxLambdaValue = 15.7
    desiredLambdaGradient.numAverages = 5

  End Sub

  'set all the java defaults to initial values
  Public Sub resetConfig()

    'reset the fuel factor names so the fuel factor panels reset the next time they open
    frmFuelFactorsIndex = 0
    ' Setting both panel indexes to 0 makes the fuel and ignition factor panels rebuild the next
    ' time they open. Tracers are switched off both in the global flags and inside each gradient
    ' record, because the two are held separately.
    frmIgnitionFactorsIndex = 0

    'turn of all the tracers
    FuelTracerEnable = False
    IgnitionTracerEnable = False
    DesiredLambdaTracerEnable = False

    'set the gradient displays
    fuelGradient.tracerEnable = False
    fuelGradient.gradientEnable = False
    ignitionGradient.tracerEnable = False
    ignitionGradient.gradientEnable = False
    desiredLambdaGradient.tracerEnable = False
    desiredLambdaGradient.gradientEnable = False

    ' After these assignments the splash screen flag is True, the offline screen flag is False and
    ' myFeaturesIndex is 0.
    displaySplashScreenFlag = True
    displayOfflineScreenFlag = True

    displayOfflineScreenFlag = False
    myFeaturesIndex = MY_FEATURES_INDEX_SP
    myFeaturesIndex = 0 'default to the first item for the my features box on the control/hotkey panel

  End Sub

  ''' <summary>
  ''' Sets four real-time plot traces, each with a channel number and the upper and lower limit for
  ''' that trace. For example, trace 0 shows channel 1 between 0 and 3000, and trace 2 shows channel
  ''' 7 between -1 and 6.
  ''' </summary>
  Public Sub ResetRealTimePlot()

    ' Default values for real time x-y plot
    realTimePlotChannel(0) = 1
    realTimePlotMax(0) = 3000
    realTimePlotMin(0) = 0
    realTimePlotChannel(1) = 2
    realTimePlotMax(1) = 100
    realTimePlotMin(1) = 0
    realTimePlotChannel(2) = 7
    realTimePlotMax(2) = 6
    realTimePlotMin(2) = -1
    realTimePlotChannel(3) = 0
    realTimePlotMax(3) = 5
    realTimePlotMin(3) = 0

  End Sub
  ''' <summary>
  ''' Builds the default saveWindow table from the primary screen's size, gives every entry a
  ''' closed, normal state, and then marks the startup set as open. Only the first few entries
  ''' depend on the screen. The rest use fixed pixel values.
  ''' </summary>
  Public Sub ResetWindowPositions()

    Const TOP_STEP_SIZE As Integer = 145

    Dim windowHeight As Integer
    Dim windowWidth As Integer
    Dim halfHeight As Integer
    Dim top As Integer
    Dim left As Integer
    Dim i As Integer
    Dim j As Integer

    'Set the window size and position for the main form
    top = Screen.PrimaryScreen.Bounds.Top + 20
    left = Screen.PrimaryScreen.Bounds.Left + 20
    windowWidth = Screen.PrimaryScreen.WorkingArea.Width - 40
    windowHeight = Screen.PrimaryScreen.WorkingArea.Height - 40

    ' The division gives a Double, which is rounded into the Integer. For a height of 1000 the
    ' result is 325. For a height of 1001, 651 / 2 = 325.5 rounds to the even value 326.
    halfHeight = (windowHeight - 350) / 2

    ' Create the standard windows
    saveWindow(0).top = top
    saveWindow(0).left = left
    saveWindow(0).width = windowWidth
    saveWindow(0).height = windowHeight


    ' Windows 3, 72, 1 and 2 fill the left part of the main window and stop 500 pixels short of
    ' its width, leaving a right-hand column. With a width of 1880 they are 1380 wide.
    saveWindow(3).top = 0
    saveWindow(3).left = 0
    saveWindow(3).width = windowWidth - 500
    saveWindow(3).height = 105

    saveWindow(72).top = 0
    saveWindow(72).left = 0
    saveWindow(72).width = windowWidth - 500
    saveWindow(72).height = 140

    ' Window 1 starts at 145, the same as TOP_STEP_SIZE. Window 2 starts at TOP_STEP_SIZE +
    ' halfHeight + 5, so with halfHeight 325 window 1 spans 145 to 470 and window 2 starts at 475,
    ' a 5-pixel gap.
    saveWindow(1).top = 145
    saveWindow(1).left = 0
    saveWindow(1).width = windowWidth - 500
    saveWindow(1).height = halfHeight

    saveWindow(2).top = TOP_STEP_SIZE + halfHeight + 5
    saveWindow(2).left = 0
    saveWindow(2).width = windowWidth - 500
    saveWindow(2).height = halfHeight

    saveWindow(5).top = 110
    ' Windows 5, 16 and 17 sit in the right-hand column, placed relative to windowWidth. With a
    ' width of 1880, window 5 starts at 1430 and windows 16 and 17 start at 1390. Window 17 starts
    ' 10 pixels below the bottom of window 16 (250 + 250).
    saveWindow(5).left = windowWidth - 450
    saveWindow(5).width = 300
    saveWindow(5).height = 300

    saveWindow(16).top = 250
    saveWindow(16).left = windowWidth - 490
    saveWindow(16).width = 440
    saveWindow(16).height = 250
    saveWindow(17).top = 510
    saveWindow(17).left = windowWidth - 490
    saveWindow(17).width = 440
    saveWindow(17).height = 250

    saveWindow(10).top = 360
    saveWindow(10).left = 0
    saveWindow(10).width = 438
    saveWindow(10).height = 411

    saveWindow(10).top = 20
    saveWindow(10).left = 20
    saveWindow(10).width = 300
    saveWindow(10).height = 200

    saveWindow(57).top = 0
    saveWindow(57).left = 0
    saveWindow(57).width = 400
    saveWindow(57).height = 400

    saveWindow(50).top = 100
    saveWindow(50).left = 10
    saveWindow(50).width = 800
    saveWindow(50).height = 150

    saveWindow(56).top = 200
    saveWindow(56).left = 0
    saveWindow(56).width = 800
    saveWindow(56).height = 150

    saveWindow(4).top = 10
    saveWindow(4).left = 10
    saveWindow(4).width = 708
    saveWindow(4).height = 266

    saveWindow(6).top = 0
    saveWindow(6).left = 0
    saveWindow(6).width = 400
    saveWindow(6).height = 400

    saveWindow(7).top = 10
    saveWindow(7).left = 10
    saveWindow(7).width = 400
    saveWindow(7).height = 400

    saveWindow(8).top = 10
    saveWindow(8).left = 10
    saveWindow(8).width = 800
    saveWindow(8).height = 367

    saveWindow(9).top = 10
    saveWindow(9).left = 10
    saveWindow(9).width = 800
    saveWindow(9).height = 365

    saveWindow(11).top = 10
    saveWindow(11).left = 10
    saveWindow(11).width = 435
    saveWindow(11).height = 411

    saveWindow(68).top = 10
    saveWindow(68).left = 10
    saveWindow(68).width = 435
    saveWindow(68).height = 411

    saveWindow(52).top = 10
    saveWindow(52).left = 10
    saveWindow(52).width = 656
    saveWindow(52).height = 205

    saveWindow(13).top = 10
    saveWindow(13).left = 10
    saveWindow(13).width = 435
    saveWindow(13).height = 411

    saveWindow(14).top = 10
    saveWindow(14).left = 10
    saveWindow(14).width = 435
    saveWindow(14).height = 411

    saveWindow(69).top = 10
    saveWindow(69).left = 10
    saveWindow(69).width = 435
    saveWindow(69).height = 411


    saveWindow(20).top = 10
    saveWindow(20).left = 10
    saveWindow(20).width = 300
    saveWindow(20).height = 500

    saveWindow(21).top = 10
    saveWindow(21).left = 10
    saveWindow(21).width = 300
    saveWindow(21).height = 300

    saveWindow(22).top = 10
    saveWindow(22).left = 10
    saveWindow(22).width = 640
    saveWindow(22).height = 550

    saveWindow(23).top = 10
    saveWindow(23).left = 10
    saveWindow(23).width = 640
    saveWindow(23).height = 450

    saveWindow(85).top = 10
    saveWindow(85).left = 10
    saveWindow(85).width = 640
    saveWindow(85).height = 450

    saveWindow(76).top = 10
    saveWindow(76).left = 10
    saveWindow(76).width = 640
    saveWindow(76).height = 450

    saveWindow(24).top = 10
    saveWindow(24).left = 10
    saveWindow(24).width = 260
    saveWindow(24).height = 200

    saveWindow(25).top = 10
    saveWindow(25).left = 10
    saveWindow(25).width = 260
    saveWindow(25).height = 200

    saveWindow(26).top = 10
    saveWindow(26).left = 10
    saveWindow(26).width = 800
    saveWindow(26).height = 600

    saveWindow(27).top = 10
    saveWindow(27).left = 10
    saveWindow(27).width = 600
    saveWindow(27).height = 600

    saveWindow(28).top = 0
    saveWindow(28).left = 0
    saveWindow(28).width = 400
    saveWindow(28).height = 400

    saveWindow(29).top = 0
    saveWindow(29).left = 0
    saveWindow(29).width = 400
    saveWindow(29).height = 400


    saveWindow(30).top = 10
    saveWindow(30).left = 10
    saveWindow(30).width = 1110
    saveWindow(30).height = 580

    saveWindow(31).top = 20
    saveWindow(31).left = 20
    saveWindow(31).width = 600
    saveWindow(31).height = 600

    saveWindow(51).top = 30
    saveWindow(51).left = 30
    saveWindow(51).width = 600
    saveWindow(51).height = 600

    saveWindow(32).top = 100
    saveWindow(32).left = 100
    saveWindow(32).width = 800
    saveWindow(32).height = 425

    saveWindow(33).top = 50
    saveWindow(33).left = 50
    saveWindow(33).width = 1000
    saveWindow(33).height = 85

    saveWindow(34).top = 10
    saveWindow(34).left = 10
    saveWindow(34).width = 600
    saveWindow(34).height = 600

    saveWindow(35).top = 100
    saveWindow(35).left = 100
    saveWindow(35).width = 900
    saveWindow(35).height = 400

    saveWindow(36).top = 100
    saveWindow(36).left = 100
    saveWindow(36).width = 600
    saveWindow(36).height = 600

    saveWindow(53).top = 10
    saveWindow(53).left = 10
    saveWindow(53).width = 600
    saveWindow(53).height = 600

    saveWindow(77).top = 10
    saveWindow(77).left = 10
    saveWindow(77).width = 600
    saveWindow(77).height = 600

    saveWindow(54).top = 10
    saveWindow(54).left = 10
    saveWindow(54).width = 200
    saveWindow(54).height = 400

    saveWindow(55).top = 10
    saveWindow(55).left = 10
    saveWindow(55).width = 200
    saveWindow(55).height = 400

    ' Each group of windows cascades by 10 pixels per index from a 100 by 100 start. Windows 37 to
    ' 44 get tops and lefts of 100, 110, up to 170.
    For i = 37 To 44
      saveWindow(i).top = 100 + (i - 37) * 10
      saveWindow(i).left = 100 + (i - 37) * 10
      saveWindow(i).width = 610
      saveWindow(i).height = 395
    Next

    For i = 91 To 94
      saveWindow(i).top = 100 + (i - 91) * 10
      saveWindow(i).left = 100 + (i - 91) * 10
      saveWindow(i).width = 610
      saveWindow(i).height = 395
    Next

    For i = 46 To 49
      saveWindow(i).top = 100 + (i - 46) * 10
      saveWindow(i).left = 100 + (i - 46) * 10
      saveWindow(i).width = 610
      saveWindow(i).height = 395
    Next


    For i = 83 To 84
      saveWindow(i).top = 100 + (i - 83) * 10
      saveWindow(i).left = 100 + (i - 83) * 10
      saveWindow(i).width = 610
      saveWindow(i).height = 395
    Next

    For i = 60 To 67
      saveWindow(i).top = 100 + (i - 60) * 10
      saveWindow(i).left = 100 + (i - 60) * 10
      saveWindow(i).width = 900
      saveWindow(i).height = 400
    Next

    saveWindow(45).top = 100
    saveWindow(45).left = 10
    saveWindow(45).width = 400
    saveWindow(45).height = 100

    saveWindow(18).top = 10
    saveWindow(18).left = 10
    saveWindow(18).width = 815
    saveWindow(18).height = 725

    saveWindow(70).top = 10
    saveWindow(70).left = 10
    saveWindow(70).width = 330
    saveWindow(70).height = 390

    saveWindow(78).top = 10
    saveWindow(78).left = 10
    saveWindow(78).width = 600
    saveWindow(78).height = 540

    saveWindow(71).top = 20
    saveWindow(71).left = 20
    saveWindow(71).width = 600
    saveWindow(71).height = 600

    saveWindow(58).top = 100
    saveWindow(58).left = 100
    saveWindow(58).width = 300
    saveWindow(58).height = 300

    saveWindow(59).top = 100
    saveWindow(59).left = 100
    saveWindow(59).width = 800
    saveWindow(59).height = 350

    saveWindow(12).top = 100
    saveWindow(12).left = 100
    saveWindow(12).width = 800
    saveWindow(12).height = 350

    saveWindow(73).top = 110
    saveWindow(73).left = 110
    saveWindow(73).width = 600
    saveWindow(73).height = 350

    saveWindow(74).top = 120
    saveWindow(74).left = 120
    saveWindow(74).width = 600
    saveWindow(74).height = 350

    saveWindow(75).top = 20
    saveWindow(75).left = 20
    saveWindow(75).width = 600
    saveWindow(75).height = 300

    saveWindow(15).top = 100
    saveWindow(15).left = 100
    saveWindow(15).width = 800
    saveWindow(15).height = 400


    ' These entries get only a position, and a height for some of them. Their width keeps whatever
    ' value the table already held.
    saveWindow(80).top = 100
    saveWindow(80).left = 100
    saveWindow(81).top = 100
    saveWindow(81).left = 100
    saveWindow(82).top = 100
    saveWindow(82).left = 100
    saveWindow(86).top = 130
    saveWindow(86).left = 130
    saveWindow(79).top = 120
    saveWindow(79).left = 120
    saveWindow(87).top = 130
    saveWindow(87).left = 130
    saveWindow(87).height = 200
    saveWindow(87).left = 200
    saveWindow(88).top = 100
    saveWindow(88).left = 100
    saveWindow(88).height = 300
    saveWindow(88).left = 300
    saveWindow(89).top = 100
    saveWindow(89).left = 100
    saveWindow(89).height = 300
    saveWindow(89).left = 300
    saveWindow(90).top = 100
    saveWindow(90).left = 100
    saveWindow(90).height = 300
    saveWindow(90).left = 300
    saveWindow(95).top = 100
    saveWindow(95).left = 100
    saveWindow(95).height = 300
    saveWindow(95).left = 300

    ' Every entry from 0 to 95 is closed and set to Normal. The open flags below must come after
    ' this loop, or the loop would clear them.
    For i = 0 To 95
      j = i
      saveWindow(j).open = False
      saveWindow(j).windowState = FormWindowState.Normal
    Next

    ' Only windows 72, 1, 16, 17, 2 and 5 start open. Window 3 gets a size but stays closed.
    saveWindow(72).open = True
    saveWindow(1).open = True
    saveWindow(16).open = True
    saveWindow(17).open = True
    saveWindow(2).open = True
    saveWindow(5).open = True

    ' Each 3D view (fuel, ignition, lambda correction, desired lambda and graph) starts with an
    ' axis zoom of 0.7 and a frame zoom of 0.6.
    zoomAxisFuel = 0.7
    zoomFrameFuel = 0.6
    zoomAxisIgnition = 0.7
    zoomFrameIgnition = 0.6
    zoomAxisLambdaCorrection = 0.7
    zoomFrameLambdaCorrection = 0.6
    zoomAxisLambdaDesired = 0.7
    zoomFrameLambdaDesired = 0.6
    zoomAxisGraph = 0.7
    zoomFrameGraph = 0.6
    ' Degrees are turned into radians using 3.14159. For example, 235 degrees becomes about 4.1015
    ' and -20 degrees becomes about -0.3491.
    xRotationAngleFuel = 235 * 3.14159 / 180
    yRotationAngleFuel = 0 * 3.14159 / 180
    zRotationAngleFuel = -20 * 3.14159 / 180
    xRotationAngleIgnition = 235 * 3.14159 / 180
    yRotationAngleIgnition = 0 * 3.14159 / 180
    zRotationAngleIgnition = -20 * 3.14159 / 180
    xRotationAngleLambdaCorrection = 235 * 3.14159 / 180
    yRotationAngleLambdaCorrection = 0 * 3.14159 / 180
    zRotationAngleLambdaCorrection = -20 * 3.14159 / 180
    xRotationAngleLambdaDesired = 235 * 3.14159 / 180
    yRotationAngleLambdaDesired = 0 * 3.14159 / 180
    zRotationAngleLambdaDesired = -20 * 3.14159 / 180
    xRotationAngleGraph = 235 * 3.14159 / 180
    yRotationAngleGraph = 0 * 3.14159 / 180
    zRotationAngleGraph = -20 * 3.14159 / 180


  End Sub

  ''' <summary>
  ''' The same four marker colours are used on the fuel, ignition and desired-lambda maps, so a
  ''' marker index looks alike on every map. Only the fuel and ignition forms get a background
  ''' colour, and SystemColors.Control follows the Windows theme.
  ''' </summary>
  Public Sub ResetSystemColors()
    ' 3/28/14

    ' set the default marker colors for the various maps and tables
    FuelArrayMarkerColor(0) = Color.Aquamarine
    IgnitionArrayMarkerColor(0) = Color.Aquamarine
    DesiredLambdaArrayMarkerColor(0) = Color.Aquamarine

    FuelArrayMarkerColor(1) = Color.Yellow
    IgnitionArrayMarkerColor(1) = Color.Yellow
    DesiredLambdaArrayMarkerColor(1) = Color.Yellow

    FuelArrayMarkerColor(2) = Color.Fuchsia
    IgnitionArrayMarkerColor(2) = Color.Fuchsia
    DesiredLambdaArrayMarkerColor(2) = Color.Fuchsia

    FuelArrayMarkerColor(3) = Color.Lime
    IgnitionArrayMarkerColor(3) = Color.Lime
    DesiredLambdaArrayMarkerColor(3) = Color.Lime

    'set the default tracer colors
    FuelTracerColor = Color.Violet
    IgnitionTracerColor = Color.Violet
    DesiredLambdaTracerColor = Color.Violet

    'set the default background color
    FuelFormsBackGroundColor = SystemColors.Control
    IgnitionFormsBackGroundColor = SystemColors.Control
  End Sub

  'convert from ecu's internal counter to frequency (ie receive direction)
  Public Function EcuUnitsToFrequency(ByVal ecuUnits As Short) As Single
    ' One ECU unit is 0.2 Hz, and negative counts give 0. The largest Short, 32767, gives 6553.4.
    If ecuUnits < 0 Then
      EcuUnitsToFrequency = 0
    Else
      EcuUnitsToFrequency = ecuUnits / 5
    End If
  End Function

  'convert from frequency into the ecu's internal units (ie send direction)
  Public Function frequencyToEcuUnits(ByVal freq As Single) As Short

    ' The frequency is clamped to 0 to 6000 before scaling, so the result stays within 0 to 30000
    ' and fits a Short. For example, 1500 becomes 7500, and EcuUnitsToFrequency turns 7500 back
    ' into 1500.
    If freq > 6000 Then
      freq = 6000
    End If

    If freq < 0 Then
      freq = 0
    End If
    frequencyToEcuUnits = freq * 5

  End Function

  'convert from ecu internal counter to volts (ie receive direction)
  Public Function EcuUnitsToVolts(ByVal EcuUnits As Short) As Single
    ' One ECU unit is a millivolt, so 4000 becomes 4.0. Negative counts give negative volts here,
    ' unlike the frequency conversion.
    EcuUnitsToVolts = EcuUnits / 1000
  End Function

  'convert from volts to the EcuUnits (ie send direction)
  Public Function VoltsToEcuUnits(ByVal volts As Single, Optional ByVal maxValue As Single = 5) As UShort
    ' Negative volts give 0, and anything above maxValue (5 by default) gives maxValue × 1000. So
    ' 2.5 becomes 2500 and 7 becomes 5000.
    If volts < 0 Then
      VoltsToEcuUnits = 0
    Else
      If volts > maxValue Then
        VoltsToEcuUnits = maxValue * 1000
      Else
        VoltsToEcuUnits = volts * 1000
      End If
    End If
  End Function

  'convert user values (9.765V) into ECU values (4000)
  Public Function UserAnalogToEcuUnits(ByVal x As Single, ByVal range As Byte) As Short
    ' Multiplies by the scale factor for the range code and clamps the product to -16384 to 16383
    ' before it is rounded into a Short. For example, range 7 has factor 32, so 50 becomes 1600,
    ' while 600 × 32 = 19200 is limited to 16383.
    Dim Factor As Single
    Dim y As Single

    Factor = userAnalogFactor(range)
    y = x * Factor
    If y > 16383 Then
      y = 16383
    End If
    If y < -16384 Then
      y = -16384
    End If
    Return y
  End Function

  'convert ECU internal units (4000) to user value (9.765)
  Public Function EcuUnitsToUserAnalog(ByVal x As Short, ByVal range As Byte) As Single
    ' Undoes UserAnalogToEcuUnits with the same factor. For example, range 7 turns 1600 back into
    ' 50, but a clamped 16383 comes back as about 511.97.
    Dim Factor As Single

    Factor = userAnalogFactor(range)
    Return x / Factor

  End Function

  ' used for the analog input and the boost inputs
  'The factor used converts ADC counts over to 16 bit integers that can be
  'ascribed a voltage input.  Voltages range form 0 to 5V.  5V is max voltage for the 12 bit adc.
  'The Factor turns this voltage range (0 - 5V) into a value between 0-4095 as well as 0 - 0x4000
  'AnalogInput and AnalogVolts are the 12 and 16 bit values to be used as table lookups.
  'Analog values are 0-4095, and voltage values are 0-0x4000 relating to 0 to 5V signal
  'the math shifts the values and then multiplies it by the factor to normalize the value
  'Analog taken every 12.5 ms.
  Public Function userAnalogFactor(ByVal range As Byte) As Short

    ' Codes n and n + 11 give the same factor, and codes above 21 give 1. The first five pairs use
    ' named constants. For codes 5 to 10 the factor halves at each step from 128 down to 4.
    Select Case range
      Case 0, 11
        userAnalogFactor = ANALOG_CUT_4_BIT

      Case 1, 12
        userAnalogFactor = ANALOG_CUT_3_BIT

      Case 2, 13
        userAnalogFactor = ANALOG_CUT_2_BIT

      Case 3, 14
        userAnalogFactor = ANALOG_CUT_1_BIT

      Case 4, 15
        userAnalogFactor = REV_LIMIT_BOOST_BIT

      Case 5, 16
        userAnalogFactor = 128

      Case 6, 17
        userAnalogFactor = 64

      Case 7, 18
        userAnalogFactor = 32

      Case 8, 19
        userAnalogFactor = 16

      Case 9, 20
        userAnalogFactor = 8

      Case 10, 21
        userAnalogFactor = 4

      Case Else
        userAnalogFactor = 1
    End Select
  End Function

  ''' <summary>
  ''' Uses the same code pairs as userAnalogFactor. For codes 5 to 10 the range times the factor is
  ''' always 16384 (128 × 128, up to 4096 × 4), one more than the clamp in UserAnalogToEcuUnits, so
  ''' a value at the full range gives 16383.
  ''' </summary>
  Public Function userAnalogRange(ByVal range As Byte) As Single

    Select Case range
      Case 0, 11
        userAnalogRange = 4

      Case 1, 12
        userAnalogRange = 8

      Case 2, 13
        userAnalogRange = 16

      Case 3, 14
        userAnalogRange = 32

      Case 4, 15
        userAnalogRange = 64

      Case 5, 16
        userAnalogRange = 128

      Case 6, 17
        userAnalogRange = 256

      Case 7, 18
        userAnalogRange = 512

      Case 8, 19
        userAnalogRange = 1024

      Case 9, 20
        userAnalogRange = 2048

      Case 10, 21
        userAnalogRange = 4096

      Case Else
        userAnalogRange = 1
    End Select
  End Function

  ''' <summary>
  ''' Stores the angle in half-degree steps with an offset of 40, after clamping it to -20 to 100.
  ''' This maps the angle to 0 to 240 in a Byte. For example, 10.5 becomes 61, and 10.25 gives 60.5,
  ''' which rounds to the even 60.
  ''' </summary>
  Public Function IgnitionAngleToEcuUnits(ByVal angle As Single) As Byte

    Dim x As Single

    x = angle
    If x < -20 Then
      x = -20
    End If
    If x > 100 Then
      x = 100
    End If

    IgnitionAngleToEcuUnits = x * 2 + 40

  End Function

  Public Function EcuUnitsToIgnitionAngle(ByVal angle As Byte) As Single

    ' The subtraction is done in floating point, so bytes below 40 give negative angles (0 becomes
    ' -20). Bytes above 240 give angles beyond the clamp of the send direction, such as 255
    ' becoming 107.5.
    EcuUnitsToIgnitionAngle = (angle - 40.0) / 2

  End Function

  'If bit 0 is set of the openTimeRange then 3 milliseconds is used instead of 4
  Public Function FuelTimeToEcuUnits(ByVal openTime As Single) As Byte
    ' The full scale is (openTimeRangeType + 1) × 4, split into 256 steps. The time is clamped
    ' between one step and the full scale, so the result runs from 0 to 255. With type 0 the full
    ' scale is 4 and 2 becomes 2 / 4 × 256 - 1 = 127.
    Dim time As Single
    Dim maxTime As Single
    Dim minTime As Single

    time = openTime
    maxTime = (engineData.openTimeRangeType + 1) * 4
    minTime = maxTime / 256
    If time > maxTime Then
      time = maxTime
    End If
    If time < minTime Then
      time = minTime
    End If
    FuelTimeToEcuUnits = time / maxTime * 256 - 1

  End Function

  Public Function EcuUnitsToFuelTime(ByVal openTime As Byte) As Single
    Dim maxTime As Single

    'max time is always an integer model this
    maxTime = (engineData.openTimeRangeType + 1) * 4
    ' Adds the 1 back, so byte n means (n + 1) / 256 of the full scale and 0 is the smallest step,
    ' never zero. With type 0, 127 becomes 2.0. This depends on openTimeRangeType being the same
    ' as when the byte was encoded.
    EcuUnitsToFuelTime = (openTime + 1) / 256 * maxTime

  End Function

  Public Function EcuUnitsToGramsPerRev(ByVal x As Short) As Single
    ' One ECU unit is 0.01 grams per revolution, so 123 becomes 1.23.
    EcuUnitsToGramsPerRev = x / 100
  End Function

  Public Function GramsPerRevToEcuUnits(ByVal x As Single) As Short
    Dim value As Single

    ' The value is clamped to 0 to 100, so the result is 0 to 10000. For example, 1.234 becomes
    ' 123.4 and is rounded to 123.
    value = x
    If value > 100 Then
      value = 100
    End If
    If value < 0 Then
      value = 0
    End If
    GramsPerRevToEcuUnits = value * 100
  End Function

  Public Function EcuUnitsToGramsPerSec(ByVal x As Short) As Single
    ' One ECU unit is 0.02 grams per second, so 615 becomes 12.3.
    EcuUnitsToGramsPerSec = x / 50
  End Function

  Public Function GramsPerSecToEcuUnits(ByVal x As Single) As Short
    ' This is an unsigned value. The bit pattern of the short is the same
    Dim result As UShort
    Dim value As Single

    ' Clamping to 0 to 650 keeps the result between 0 and 32500. That fits a UShort and still fits
    ' the Short return without changing sign. For example, 12.3 becomes 615.
    value = x
    If value < 0 Then
      value = 0
    End If
    If value > 650 Then
      value = 650
    End If

    result = value * 50

    Return result
  End Function

  Public Function AngleToEcuUnits(ByVal angle As Single) As Short

    ' The angle is clamped to plus or minus 3000 and stored in tenths, giving plus or minus 30000
    ' in a Short. For example, 45.5 becomes 455, and EcuUnitsToAngle divides by 10 to get 45.5
    ' back.
    If angle > 3000 Then
      angle = 3000
    End If
    If angle < -3000 Then
      angle = -3000
    End If

    AngleToEcuUnits = angle * 10

  End Function

  Public Function EcuUnitsToAngle(ByVal angle As Short) As Single
    EcuUnitsToAngle = angle / 10
  End Function

  Public Function EcuUnitsToTime(ByVal time As UShort) As Single
    ' One ECU unit is 0.01, so 150 becomes 1.5.
    EcuUnitsToTime = time / 100
  End Function

  Public Function TimeToEcuUnits(ByVal time As Single) As UShort
    ' The time is clamped to 0 to 600 and stored in hundredths, giving up to 60000. That needs the
    ' UShort, because it is too large for a Short. For example, 1.5 becomes 150.
    If time > 600 Then
      time = 600
    End If
    If time < 0 Then
      time = 0
    End If
    TimeToEcuUnits = time * 100
  End Function

  Public Function EcuUnitsToCurrent(ByVal current As UShort) As Single
    ' One ECU unit is a tenth, so 125 becomes 12.5.
    EcuUnitsToCurrent = current / 10
  End Function

  Public Function CurrentToEcuUnits(ByVal current As Single) As UShort
    ' The current is clamped to 0 to 6000 and stored in tenths, giving up to 60000 in the UShort.
    ' For example, 12.5 becomes 125.
    If current > 6000 Then
      current = 6000
    End If
    If current < 0 Then
      current = 0
    End If
    CurrentToEcuUnits = current * 10
  End Function

End Module
