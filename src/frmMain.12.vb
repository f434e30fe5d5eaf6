Option Strict Off
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'user should see numbers starting at one, not zero!  therefore, arrays of objects are +1 num as index

    ''' <summary>
    ''' index counts from zero and selects the output pair index*2 and index*2+1. For example, index
    ''' 1 checks array slots 2 and 3, which the user sees as outputs #3 and #4.
    ''' </summary>
    Private Sub openHbridge(ByVal index As Byte, Optional ByVal checkFlag As Boolean = False)
        'index counts from zero, digital outputs count from 1
        'if we want to open an hbridge window, both digital outputs pair must be open collector or hbridge/pwm and hbridge/direction
        Dim tempIndex As Byte
        Dim tempBoolean As Boolean
        Dim tempString As String

        tempIndex = index * 2
        tempBoolean = False

        ' Order within the pair matters: the lower output must be the PWM one and the upper the
        ' direction one. The reverse pairing is refused.
        If frmGlobal.engineData.digitalOutputType(tempIndex) = frmGlobal.DIGITAL_OUTPUT_TYPE_OFF And _
            frmGlobal.engineData.digitalOutputType(tempIndex + 1) = frmGlobal.DIGITAL_OUTPUT_TYPE_OFF Then
            tempBoolean = True    'both pins are off - good to go
        ElseIf frmGlobal.engineData.digitalOutputType(tempIndex) = frmGlobal.DIGITAL_OUTPUT_TYPE_HBRIDGE_PWM And _
            frmGlobal.engineData.digitalOutputType(tempIndex + 1) = frmGlobal.DIGITAL_OUTPUT_TYPE_HBRIDGE_DIRECTION Then
            tempBoolean = True
        End If

        If tempBoolean Then
            frmHbridgeArray(index).SetupWindow()
            frmHbridgeArray(index).BringToFront()
        ElseIf checkFlag Then
            ' With checkFlag set, a pair already taken for another use just hides the window, with
            ' no message.
            frmHbridgeArray(index).Visible = False
        Else
            tempString = "Digital Output's #" & (tempIndex + 1) & " and #" & (tempIndex + 2) & " are currently defined for another use. Please select a different H-Bridge."
            myMsgBox(tempString, myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub openVvc()
        frmVvc.SetupWindow()
    End Sub

    Private Sub menuVvc_Click(sender As System.Object, e As System.EventArgs) Handles menuVvc.Click
        openVvc()
    End Sub

End Class

'used to associate help context ids (which are doubles in devstudio) with help string ids
'which must be strings
Public Class MyHelpProvider
    Inherits System.Windows.Forms.HelpProvider
    ''' <summary>
    ''' Hands the help id to frmMain.displayHelp and returns empty text, so help is shown by the
    ''' main form rather than by the provider.
    ''' </summary>
    Public Overrides Function GetHelpString(ByVal ctl As System.Windows.Forms.Control) As String
        Dim stringId As String
        stringId = MyBase.GetHelpString(ctl).ToString
        frmMain.displayHelp(stringId)
        Return ""
    End Function

End Class
