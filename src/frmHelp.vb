' Points the main form's help provider at the compiled help file in the startup directory, records
' whether that file exists, and binds a numeric help value to each setup, diagnostic, table, graph
' and data form or tab. It then sets the tool-tip text for the arithmetic, marker and smoothing
' items on the main form's tool strip. One subroutine does all of this through the shared provider
' held by frmMain and the shared helpFileExists flag, so frmMain.myHelp must be set before it runs
' or the first property assignment fails.
Option Strict Off
Option Explicit On

Module frmHelp

    '=========================================================================
    'Purpose: Setups up help file stuff
    'Inputs:  none
    'Outputs: none
    '=========================================================================
    Sub SetupHelp()

        Dim f As MyHelpProvider
        Dim temp As String

        ' Works through a local reference, so the changes made through f land on the provider
        ' object held by frmMain.myHelp.
        f = frmMain.myHelp

        ' For example, a startup directory of C:\App gives C:\App\ followed by the help file name
        ' constant.
        temp = startUpDirectory & "\" & HELP_FILE_NAME_CHM

        f.HelpNamespace = temp

        ' The flag is only recorded here; the help values below are registered whether or not the
        ' file is present.
        helpFileExists = FileExists(temp)

        ' Each call ties one control or form to a numeric value, and one value can serve several
        ' targets, as the ignition tab and the ignition enable box both use 10119.
        f.SetHelpString(frmSetup.FuelTab, 10118)
        f.SetHelpString(frmSetup.IgnitionTab, 10119)
        f.SetHelpString(frmSetup.EngineTab, 10065)
        f.SetHelpString(frmSetup.ignitionEnableBox, 10119)
        f.SetHelpString(frmSetup.EnableTab, 10120)
        f.SetHelpString(frmSetup.tdcTab, 10121)
        f.SetHelpString(frmSetup.RevLimitTab, 10122)

        f.SetHelpString(frmSensor, 10066)
        f.SetHelpString(frmSetupUserData, 10067)
        f.SetHelpString(frmDigitalNames, 10068)
        f.SetHelpString(frmLight, 10070)
        f.SetHelpString(frmTables, 10069)
        f.SetHelpString(frmOutputDiagnostics, 10077)
        f.SetHelpString(frmInputDiagnostics, 10078)
        f.SetHelpString(frmTriggerDiagnostics, 10079)
        f.SetHelpString(frmPeakAndHold, 10080)
        f.SetHelpString(frmStatus, 10081)

        f.SetHelpString(frmMain.frmFuelGrid, 10091)

        f.SetHelpString(frmFuelAngle, 10092)

        f.SetHelpString(frmMain.frmIgnitionGrid, 10093)
        f.SetHelpString(frmMain.frmDesiredLambdaGrid, 10094)

        f.SetHelpString(frmLambda, 10096)
        f.SetHelpString(frmLambdaArray, 10095)


        ' Indexes 0 to 3 of frmCompArray are addressed directly, so the array must hold at least
        ' four entries or an index error is raised.
        f.SetHelpString(frmMain.frmCompArray(0), 10097)
        f.SetHelpString(frmMain.frmCompArray(1), 10098)
        f.SetHelpString(frmMain.frmCompArray(2), 10100)
        f.SetHelpString(frmMain.frmCompArray(3), 10101)

        f.SetHelpString(frmCylinderFuel, 10099)
        f.SetHelpString(frmCylinderIgnition, 10102)

        f.SetHelpString(frmCompMap, 10103)

        ' frmAccel and frmStart are given the same value.
        f.SetHelpString(frmAccel, 10105)
        f.SetHelpString(frmStart, 10105)

        f.SetHelpString(frmComp, 10104)

        f.SetHelpString(frmDigitalOutput, 10127)

        f.SetHelpString(frmIac, 10107)

        f.SetHelpString(frmDigitalInput, 10110)

        f.SetHelpString(frmAnalog1, 10109)

        ' All eight user array entries, indexes 0 to 7, share one value, so frmUserArray must hold
        ' at least eight elements.
        f.SetHelpString(frmMain.frmUserArray(0), 10108)
        f.SetHelpString(frmMain.frmUserArray(1), 10108)
        f.SetHelpString(frmMain.frmUserArray(2), 10108)
        f.SetHelpString(frmMain.frmUserArray(3), 10108)
        f.SetHelpString(frmMain.frmUserArray(4), 10108)
        f.SetHelpString(frmMain.frmUserArray(5), 10108)
        f.SetHelpString(frmMain.frmUserArray(6), 10108)
        f.SetHelpString(frmMain.frmUserArray(7), 10108)

        ' The eight PWM array entries likewise share one value and need at least eight elements in
        ' frmPwmArray.
        f.SetHelpString(frmMain.frmPwmArray(0), 10128)
        f.SetHelpString(frmMain.frmPwmArray(1), 10128)
        f.SetHelpString(frmMain.frmPwmArray(2), 10128)
        f.SetHelpString(frmMain.frmPwmArray(3), 10128)
        f.SetHelpString(frmMain.frmPwmArray(4), 10128)
        f.SetHelpString(frmMain.frmPwmArray(5), 10128)
        f.SetHelpString(frmMain.frmPwmArray(6), 10128)
        f.SetHelpString(frmMain.frmPwmArray(7), 10128)

        f.SetHelpString(frmNotes, 10113)
        f.SetHelpString(frmSecondaryTables, 10112)
        f.SetHelpString(frmPassword, 10115)
        f.SetHelpString(frmData, 10042)
        f.SetHelpString(frmDataUser, 10040)
        f.SetHelpString(frm2dGraph, 10047)
        f.SetHelpString(frmGlobal.frm3dGraph, 10048)
        f.SetHelpString(frmRealTimePlot, 10049)
        f.SetHelpString(frmMain.frmFuelFactors, 10050)
        f.SetHelpString(frmMain.frmIgnitionFactors, 10051)
        f.SetHelpString(frmSystemColors, 10052)
        f.SetHelpString(frmDataAcquisitionChannel, 10082)
        f.SetHelpString(frmDataAcquisition, 10083)
        f.SetHelpString(frmSystem, 10087)
        f.SetHelpString(frmLoad, 10088)
        f.SetHelpString(frmReset, 10089)
        f.SetHelpString(frmEthernetSetup, 10090)

        ' Clears only the local variable; the provider stays reachable through frmMain.myHelp with
        ' its settings kept.
        f = Nothing


        ' Tool tips are set directly on the tool strip items and do not go through the help
        ' provider.
        frmMain.ToolStripAddButton.ToolTipText = "Add"
        frmMain.ToolStripSubButton.ToolTipText = "Subtract"
        frmMain.ToolStripAddSubText.ToolTipText = "The Amount to add/subtract"
        frmMain.ToolStripDivideButton.ToolTipText = "Divide"
        frmMain.ToolStripMultButton.ToolTipText = "Multiply"
        frmMain.ToolStripMultDivideText.ToolTipText = "The Amount to multiply/divide"
        frmMain.ToolStripAfrText.ToolTipText = "The desired lambda/AFR for lambda/AFR Red Block Multiply"
        frmMain.MarkerButton1.ToolTipText = "Marker #1"
        frmMain.MarkerButton2.ToolTipText = "Marker #2"
        frmMain.MarkerButton3.ToolTipText = "Marker #3"
        frmMain.MarkerButton4.ToolTipText = "Marker #4"
        frmMain.ToolStripSmoothButton.ToolTipText = "Smooth "

    End Sub

End Module
