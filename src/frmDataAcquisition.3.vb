Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Math
Partial Public Class frmDataAcquisition
	Inherits System.Windows.Forms.Form
	
	'Code for data acquisition form

    'Used to automatically apply AFR ratio produced by BOB v.4 lambda to Actual Spark and Dwell tables
    Public Function fixLambda(ByVal data As Single) As Single
        ' Only display type 1 converts; any other value returns the lambda reading unchanged.
        If (frmGlobal.dataAcquisitionLambdaDisplayType = 1) Then
            ' Any flag value other than 1 uses the primary stoichiometric ratio.
            If frmGlobal.dataAcquisitionUseSecondaryTables = 1 Then
                fixLambda = data * frmGlobal.dataAcquisitionLambdaSecondaryStochRatio
            Else
                fixLambda = data * frmGlobal.dataAcquisitionLambdaPrimaryStochRatio
            End If
        Else
            fixLambda = data
        End If
    End Function
End Class
