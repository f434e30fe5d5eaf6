''' <summary>
''' Lets the user pick which of four ECU variants to emulate offline, and on closing writes that
''' choice into shared settings held outside this class: myFeaturesIndex, singleProcessorFlag,
''' ignitionOnlyFlag and displayOfflineScreenFlag. Load builds a label and a stack of radio buttons
''' in code and pre-checks the button that matches the current myFeaturesIndex. Every close, whether
''' from Button1 or the window, goes through FormClosing, which runs pickFeatures to turn the
''' checked button back into an index and its derived flags. Resize and Load both call moveForm to
''' keep CheckBox1 and Button1 pinned to the bottom edge.
''' </summary>
Public Class frmOffline

    ''' <summary>
    ''' Indices into myRadioButton; ECU_CHECK_BOX_LAST is the array's upper bound, so the array
    ''' holds four buttons.
    ''' </summary>
    Private Const ECU_CHECK_BOX_BELLETO As Integer = 0
    Private Const ECU_CHECK_BOX_BELLETO_SMART_COILS As Integer = 1
    Private Const ECU_CHECK_BOX_BELLETO_SP As Integer = 2
    Private Const ECU_CHECK_BOX_BELLETO_IG As Integer = 3
    Private Const ECU_CHECK_BOX_LAST As Integer = 3

    Private myLabel As Label
    Private myRadioButton(ECU_CHECK_BOX_LAST) As RadioButton

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CheckBox1.Visible = False

    End Sub

    Private Sub frmOffline_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        displayOfflineScreenFlag = CheckBox1.Checked
        pickFeatures()
    End Sub

    Private Sub frmOffline_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Offline ECU Selection"
        Me.ClientSize = New Point(450, 250)


        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .Font = New Font("Arial", fontSize10, FontStyle.Regular)
            .Text = "Please select the ECU you wish to emmulate in the offline mode."
            .AutoSize = True
        End With

        For i As Integer = 0 To UBound(myRadioButton)
            myRadioButton(i) = New RadioButton
            Me.Controls.Add(myRadioButton(i))
            With myRadioButton(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize10, FontStyle.Regular)
                .Tag = True
            End With
        Next
        myRadioButton(ECU_CHECK_BOX_BELLETO).Text = "BELLETO-SPxxx ECU"
        myRadioButton(ECU_CHECK_BOX_BELLETO_SP).Text = "BELLETO-SPxxx ECU"
        myRadioButton(ECU_CHECK_BOX_BELLETO_IG).Text = "BELLETO-IG Ignition Only ECU"
        myRadioButton(ECU_CHECK_BOX_BELLETO_SMART_COILS).Text = "BELLETO-8405 Smart Coil ECU"

        myLabel.Location = New Point(10, 20)
        myRadioButton(ECU_CHECK_BOX_BELLETO).Location = New Point(10, myLabel.Bottom + 10)


        ' Stacks each button 10 pixels below the one before it, which relies on AutoSize having
        ' set each Bottom.
        For i As Integer = 1 To UBound(myRadioButton)
            myRadioButton(i).Location = New Point(10, myRadioButton(i - 1).Bottom + 10)
        Next

        CheckBox1.Checked = True

        ' If myFeaturesIndex matches none of these cases, no button starts checked and
        ' pickFeatures later falls back to MAX.
        Select Case myFeaturesIndex
            Case MY_FEATURES_INDEX_MAX
                myRadioButton(ECU_CHECK_BOX_BELLETO).Checked = True
            Case MY_FEATURES_INDEX_SMART_COILS
                myRadioButton(ECU_CHECK_BOX_BELLETO_SMART_COILS).Checked = True
            Case MY_FEATURES_INDEX_SP
                myRadioButton(ECU_CHECK_BOX_BELLETO_SP).Checked = True
            Case MY_FEATURES_INDEX_SP_COIL_ONLY
                myRadioButton(ECU_CHECK_BOX_BELLETO_IG).Checked = True
        End Select

        moveForm()
    End Sub

    Private Sub moveForm()
        CheckBox1.Location = New Point(10, Me.ClientSize.Height - CheckBox1.Height - 5)
        ' Centres the button horizontally, e.g. width 450 and button 75 gives 187.5, which
        ' converts to 188.
        Button1.Location = New Point((Me.ClientSize.Width - Button1.Width) / 2, Me.ClientSize.Height - Button1.Height - 5)
    End Sub

    Private Sub pickFeatures()

        ' Starts at MAX so the first button, or no selection, yields MAX; the three checks below
        ' override it, and only one can match because the buttons share a container.
        myFeaturesIndex = MY_FEATURES_INDEX_MAX
        singleProcessorFlag = False

        If myRadioButton(ECU_CHECK_BOX_BELLETO_SP).Checked Then
            myFeaturesIndex = MY_FEATURES_INDEX_SP
        End If

        If myRadioButton(ECU_CHECK_BOX_BELLETO_IG).Checked Then
            myFeaturesIndex = MY_FEATURES_INDEX_SP_COIL_ONLY
        End If

        If myRadioButton(ECU_CHECK_BOX_BELLETO_SMART_COILS).Checked Then
            myFeaturesIndex = MY_FEATURES_INDEX_SMART_COILS
        End If

        ' Both single-processor variants set singleProcessorFlag; only the ignition-only one also
        ' sets ignitionOnlyFlag.
        ignitionOnlyFlag = False
        Select Case myFeaturesIndex
            Case MY_FEATURES_INDEX_MAX
                singleProcessorFlag = False
            Case MY_FEATURES_INDEX_SMART_COILS
                singleProcessorFlag = False
            Case MY_FEATURES_INDEX_SP
                singleProcessorFlag = True
            Case MY_FEATURES_INDEX_SP_COIL_ONLY
                singleProcessorFlag = True
                ignitionOnlyFlag = True
        End Select

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmOffline_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        moveForm()
    End Sub
End Class
