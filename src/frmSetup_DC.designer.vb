Partial Class frmSetup
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.CheckBox11 = New System.Windows.Forms.CheckBox()
        Me.CheckBox12 = New System.Windows.Forms.CheckBox()
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.CheckBox14 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RevLimitTab = New System.Windows.Forms.TabPage()
        Me.BoostRevLimitFrame = New welmeLin.MyFrameBox()
        Me.bRevLimitDeadBandText = New welmeLin.MyTextBox()
        Me.bRevLimitDeadBandLabel = New System.Windows.Forms.Label()
        Me.RadioButton10 = New System.Windows.Forms.RadioButton()
        Me.RadioButton11 = New System.Windows.Forms.RadioButton()
        Me.RadioButton12 = New System.Windows.Forms.RadioButton()
        Me.RadioButton13 = New System.Windows.Forms.RadioButton()
        Me.RadioButton14 = New System.Windows.Forms.RadioButton()
        Me.bRevLimitLabel = New System.Windows.Forms.Label()
        Me.bRevLimitMapText = New welmeLin.MyTextBox()
        Me.SecondaryRevLimitFrame = New welmeLin.MyFrameBox()
        Me.SrevLimitDeadbandText = New welmeLin.MyTextBox()
        Me.SrevLimitDeadbandLabel = New System.Windows.Forms.Label()
        Me.RadioButton9 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        Me.RadioButton7 = New System.Windows.Forms.RadioButton()
        Me.RadioButton8 = New System.Windows.Forms.RadioButton()
        Me.SecondaryRevLimitLabel = New System.Windows.Forms.Label()
        Me.SecondaryRevLimitRpmText = New welmeLin.MyTextBox()
        Me.PrimaryRevLimitFrame = New welmeLin.MyFrameBox()
        Me.PrevLimitDeadbandText = New welmeLin.MyTextBox()
        Me.PrevlimitDeadBandlabel = New System.Windows.Forms.Label()
        Me.RadioButton0 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.PrimaryRevLimitLabel = New System.Windows.Forms.Label()
        Me.PrimaryRevLimitRpmText = New welmeLin.MyTextBox()
        Me.IgnitionTab = New System.Windows.Forms.TabPage()
        Me.ignitionEnableBox = New welmeLin.MyFrameBox()
        Me.IgnRangeFrame = New welmeLin.MyFrameBox()
        Me.IgnRangeMin = New System.Windows.Forms.Label()
        Me.IgnRangeMax = New System.Windows.Forms.Label()
        Me.IgnRangeTextMin = New welmeLin.MyTextBox()
        Me.IgnRangeTextMax = New welmeLin.MyTextBox()
        Me.ChargeTimeFrame = New welmeLin.MyFrameBox()
        Me.ChargeTimeButton = New System.Windows.Forms.Button()
        Me.chargeTimeLabel5 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel4 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel3 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel2 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel1 = New System.Windows.Forms.Label()
        Me.chargeTimeText5 = New welmeLin.MyTextBox()
        Me.chargeTimeText4 = New welmeLin.MyTextBox()
        Me.chargeTimeText3 = New welmeLin.MyTextBox()
        Me.chargeTimeText2 = New welmeLin.MyTextBox()
        Me.chargeTimeText1 = New welmeLin.MyTextBox()
        Me.IgnitionTypeFrame = New welmeLin.MyFrameBox()
        Me.smartCoilCheck = New System.Windows.Forms.CheckBox()
        Me.IgnitionTypeCombo = New welmeLin.MyComboBox()
        Me.FuelTab = New System.Windows.Forms.TabPage()
        Me.primeFrame = New welmeLin.MyFrameBox()
        Me.primeTextBox = New welmeLin.MyTextBox()
        Me.everyOtherFrame = New welmeLin.MyFrameBox()
        Me.EveryOtherRevEnable = New System.Windows.Forms.CheckBox()
        Me.EveryOtherRevLabel = New System.Windows.Forms.Label()
        Me.EveryOtherRevText = New welmeLin.MyTextBox()
        Me.fuelEnableBox = New welmeLin.MyFrameBox()
        Me.stagedFrame = New welmeLin.MyFrameBox()
        Me.stagedRpmLabel = New System.Windows.Forms.Label()
        Me.stagedLoadLabel = New System.Windows.Forms.Label()
        Me.stagedRpmCombo = New welmeLin.MyComboBox()
        Me.stagedLoadCombo = New welmeLin.MyComboBox()
        Me.stagedEnable = New System.Windows.Forms.CheckBox()
        Me.FloodFrame = New welmeLin.MyFrameBox()
        Me.FloodCheckBox = New System.Windows.Forms.CheckBox()
        Me.PeakAndHoldFrame = New welmeLin.MyFrameBox()
        Me.PeakAndHoldAdaptiveEnable = New System.Windows.Forms.CheckBox()
        Me.PeakAndHoldEnable = New System.Windows.Forms.CheckBox()
        Me.HoldLabel = New System.Windows.Forms.Label()
        Me.PeakLabel = New System.Windows.Forms.Label()
        Me.HoldCurrentText = New welmeLin.MyTextBox()
        Me.PeakCurrentText = New welmeLin.MyTextBox()
        Me.FuelAngleFrame = New welmeLin.MyFrameBox()
        Me.FuelAngleText = New welmeLin.MyTextBox()
        Me.FuelAngleCombo = New welmeLin.MyComboBox()
        Me.MinOpenTimeFrame = New welmeLin.MyFrameBox()
        Me.MinOpenTimeText = New welmeLin.MyTextBox()
        Me.OpenTimeFrame = New welmeLin.MyFrameBox()
        Me.OpenTimeCombo = New welmeLin.MyComboBox()
        Me.InjectionTypeFrame = New welmeLin.MyFrameBox()
        Me.InjectionTypeCombo = New welmeLin.MyComboBox()
        Me.EngineTab = New System.Windows.Forms.TabPage()
        Me.modelFrame = New welmeLin.MyFrameBox()
        Me.modelButton = New System.Windows.Forms.Button()
        Me.modelCombo = New welmeLin.MyComboBox()
        Me.TypeFrame = New welmeLin.MyFrameBox()
        Me.TypeCombo = New welmeLin.MyComboBox()
        Me.tachFrame = New welmeLin.MyFrameBox()
        Me.tachDutyCheckBox = New System.Windows.Forms.CheckBox()
        Me.tachCombo = New welmeLin.MyComboBox()
        Me.CrankFrame = New welmeLin.MyFrameBox()
        Me.CrankRpmText = New welmeLin.MyTextBox()
        Me.SyncFrame = New welmeLin.MyFrameBox()
        Me.random2SyncCheckBox = New System.Windows.Forms.CheckBox()
        Me.run2SyncCheckBox = New System.Windows.Forms.CheckBox()
        Me.syncToothText = New welmeLin.MyTextBox()
        Me.syncToothLabel = New System.Windows.Forms.Label()
        Me.SyncPeakCheck = New System.Windows.Forms.CheckBox()
        Me.SyncPolarityCheck = New System.Windows.Forms.CheckBox()
        Me.SyncSensorCombo = New welmeLin.MyComboBox()
        Me.SyncPulseCombo = New welmeLin.MyComboBox()
        Me.TriggerFrame = New welmeLin.MyFrameBox()
        Me.sensitivityLabel = New System.Windows.Forms.Label()
        Me.sensitivityCombo = New welmeLin.MyComboBox()
        Me.triggerLabel = New System.Windows.Forms.Label()
        Me.TriggerFilterCombo = New welmeLin.MyComboBox()
        Me.TriggerPeakCheck = New System.Windows.Forms.CheckBox()
        Me.TriggerPolarityCheck = New System.Windows.Forms.CheckBox()
        Me.TriggerSensorCombo = New welmeLin.MyComboBox()
        Me.TriggerTypeCombo = New welmeLin.MyComboBox()
        Me.LoadControlFrame = New welmeLin.MyFrameBox()
        Me.LoadControlCombo = New welmeLin.MyComboBox()
        Me.CylinderFrame = New welmeLin.MyFrameBox()
        Me.CylinderCombo = New welmeLin.MyComboBox()
        Me.SetupTabControl = New System.Windows.Forms.TabControl()
        Me.EnableTab = New System.Windows.Forms.TabPage()
        Me.tdcTab = New System.Windows.Forms.TabPage()
        Me.tdcFrame = New welmeLin.MyFrameBox()
        Me.CheckBox21 = New System.Windows.Forms.CheckBox()
        Me.CheckBox20 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.MyComboBox1 = New welmeLin.MyComboBox()
        Me.MyComboBox2 = New welmeLin.MyComboBox()
        Me.RevLimitTab.SuspendLayout()
        Me.BoostRevLimitFrame.SuspendLayout()
        Me.SecondaryRevLimitFrame.SuspendLayout()
        Me.PrimaryRevLimitFrame.SuspendLayout()
        Me.IgnitionTab.SuspendLayout()
        Me.IgnRangeFrame.SuspendLayout()
        Me.ChargeTimeFrame.SuspendLayout()
        Me.IgnitionTypeFrame.SuspendLayout()
        Me.FuelTab.SuspendLayout()
        Me.primeFrame.SuspendLayout()
        Me.everyOtherFrame.SuspendLayout()
        Me.stagedFrame.SuspendLayout()
        Me.FloodFrame.SuspendLayout()
        Me.PeakAndHoldFrame.SuspendLayout()
        Me.FuelAngleFrame.SuspendLayout()
        Me.MinOpenTimeFrame.SuspendLayout()
        Me.OpenTimeFrame.SuspendLayout()
        Me.InjectionTypeFrame.SuspendLayout()
        Me.EngineTab.SuspendLayout()
        Me.modelFrame.SuspendLayout()
        Me.TypeFrame.SuspendLayout()
        Me.tachFrame.SuspendLayout()
        Me.CrankFrame.SuspendLayout()
        Me.SyncFrame.SuspendLayout()
        Me.TriggerFrame.SuspendLayout()
        Me.LoadControlFrame.SuspendLayout()
        Me.CylinderFrame.SuspendLayout()
        Me.SetupTabControl.SuspendLayout()
        Me.tdcTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.Location = New System.Drawing.Point(6, 157)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox8.TabIndex = 6
        Me.CheckBox8.Text = "CheckBox7"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.Location = New System.Drawing.Point(6, 134)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox9.TabIndex = 5
        Me.CheckBox9.Text = "CheckBox6"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'CheckBox10
        '
        Me.CheckBox10.AutoSize = True
        Me.CheckBox10.Location = New System.Drawing.Point(6, 111)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox10.TabIndex = 4
        Me.CheckBox10.Text = "CheckBox5"
        Me.CheckBox10.UseVisualStyleBackColor = True
        '
        'CheckBox11
        '
        Me.CheckBox11.AutoSize = True
        Me.CheckBox11.Location = New System.Drawing.Point(6, 88)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox11.TabIndex = 3
        Me.CheckBox11.Text = "CheckBox4"
        Me.CheckBox11.UseVisualStyleBackColor = True
        '
        'CheckBox12
        '
        Me.CheckBox12.AutoSize = True
        Me.CheckBox12.Location = New System.Drawing.Point(6, 65)
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox12.TabIndex = 2
        Me.CheckBox12.Text = "CheckBox3"
        Me.CheckBox12.UseVisualStyleBackColor = True
        '
        'CheckBox13
        '
        Me.CheckBox13.AutoSize = True
        Me.CheckBox13.Location = New System.Drawing.Point(6, 42)
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox13.TabIndex = 1
        Me.CheckBox13.Text = "CheckBox2"
        Me.CheckBox13.UseVisualStyleBackColor = True
        '
        'CheckBox14
        '
        Me.CheckBox14.AutoSize = True
        Me.CheckBox14.Location = New System.Drawing.Point(6, 19)
        Me.CheckBox14.Name = "CheckBox14"
        Me.CheckBox14.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox14.TabIndex = 0
        Me.CheckBox14.Text = "CheckBox1"
        Me.CheckBox14.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 151)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Label1"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(103, 110)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 7
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(103, 81)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(100, 20)
        Me.TextBox2.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(40, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Label1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Label1"
        '
        'RevLimitTab
        '
        Me.RevLimitTab.Controls.Add(Me.BoostRevLimitFrame)
        Me.RevLimitTab.Controls.Add(Me.SecondaryRevLimitFrame)
        Me.RevLimitTab.Controls.Add(Me.PrimaryRevLimitFrame)
        Me.RevLimitTab.Location = New System.Drawing.Point(4, 22)
        Me.RevLimitTab.Name = "RevLimitTab"
        Me.RevLimitTab.Padding = New System.Windows.Forms.Padding(3)
        Me.RevLimitTab.Size = New System.Drawing.Size(813, 420)
        Me.RevLimitTab.TabIndex = 4
        Me.RevLimitTab.Text = "Rev Limit"
        Me.RevLimitTab.UseVisualStyleBackColor = True
        '
        'BoostRevLimitFrame
        '
        Me.BoostRevLimitFrame.BorderColor = System.Drawing.Color.Black
        Me.BoostRevLimitFrame.Controls.Add(Me.bRevLimitDeadBandText)
        Me.BoostRevLimitFrame.Controls.Add(Me.bRevLimitDeadBandLabel)
        Me.BoostRevLimitFrame.Controls.Add(Me.RadioButton10)
        Me.BoostRevLimitFrame.Controls.Add(Me.RadioButton11)
        Me.BoostRevLimitFrame.Controls.Add(Me.RadioButton12)
        Me.BoostRevLimitFrame.Controls.Add(Me.RadioButton13)
        Me.BoostRevLimitFrame.Controls.Add(Me.RadioButton14)
        Me.BoostRevLimitFrame.Controls.Add(Me.bRevLimitLabel)
        Me.BoostRevLimitFrame.Controls.Add(Me.bRevLimitMapText)
        Me.BoostRevLimitFrame.Location = New System.Drawing.Point(536, 43)
        Me.BoostRevLimitFrame.Name = "BoostRevLimitFrame"
        Me.BoostRevLimitFrame.Size = New System.Drawing.Size(200, 218)
        Me.BoostRevLimitFrame.TabIndex = 4
        Me.BoostRevLimitFrame.TabStop = False
        Me.BoostRevLimitFrame.Text = "Primary "
        '
        'bRevLimitDeadBandText
        '
        Me.bRevLimitDeadBandText.Location = New System.Drawing.Point(75, 47)
        Me.bRevLimitDeadBandText.myFormat = "F1"
        Me.bRevLimitDeadBandText.myMaxValue = 100.0!
        Me.bRevLimitDeadBandText.myMinValue = 0.0!
        Me.bRevLimitDeadBandText.myValue = 0.0!
        Me.bRevLimitDeadBandText.Name = "bRevLimitDeadBandText"
        Me.bRevLimitDeadBandText.Size = New System.Drawing.Size(60, 20)
        Me.bRevLimitDeadBandText.TabIndex = 9
        '
        'bRevLimitDeadBandLabel
        '
        Me.bRevLimitDeadBandLabel.AutoSize = True
        Me.bRevLimitDeadBandLabel.Location = New System.Drawing.Point(6, 47)
        Me.bRevLimitDeadBandLabel.Name = "bRevLimitDeadBandLabel"
        Me.bRevLimitDeadBandLabel.Size = New System.Drawing.Size(57, 13)
        Me.bRevLimitDeadBandLabel.TabIndex = 8
        Me.bRevLimitDeadBandLabel.Text = "Deadband"
        '
        'RadioButton10
        '
        Me.RadioButton10.AutoSize = True
        Me.RadioButton10.Location = New System.Drawing.Point(22, 176)
        Me.RadioButton10.Name = "RadioButton10"
        Me.RadioButton10.Size = New System.Drawing.Size(96, 17)
        Me.RadioButton10.TabIndex = 6
        Me.RadioButton10.TabStop = True
        Me.RadioButton10.Text = "RadioButton10"
        Me.RadioButton10.UseVisualStyleBackColor = True
        '
        'RadioButton11
        '
        Me.RadioButton11.AutoSize = True
        Me.RadioButton11.Location = New System.Drawing.Point(22, 83)
        Me.RadioButton11.Name = "RadioButton11"
        Me.RadioButton11.Size = New System.Drawing.Size(96, 17)
        Me.RadioButton11.TabIndex = 2
        Me.RadioButton11.TabStop = True
        Me.RadioButton11.Text = "RadioButton11"
        Me.RadioButton11.UseVisualStyleBackColor = True
        '
        'RadioButton12
        '
        Me.RadioButton12.AutoSize = True
        Me.RadioButton12.Location = New System.Drawing.Point(22, 106)
        Me.RadioButton12.Name = "RadioButton12"
        Me.RadioButton12.Size = New System.Drawing.Size(96, 17)
        Me.RadioButton12.TabIndex = 3
        Me.RadioButton12.TabStop = True
        Me.RadioButton12.Text = "RadioButton12"
        Me.RadioButton12.UseVisualStyleBackColor = True
        '
        'RadioButton13
        '
        Me.RadioButton13.AutoSize = True
        Me.RadioButton13.Location = New System.Drawing.Point(22, 129)
        Me.RadioButton13.Name = "RadioButton13"
        Me.RadioButton13.Size = New System.Drawing.Size(96, 17)
        Me.RadioButton13.TabIndex = 4
        Me.RadioButton13.TabStop = True
        Me.RadioButton13.Text = "RadioButton13"
        Me.RadioButton13.UseVisualStyleBackColor = True
        '
        'RadioButton14
        '
        Me.RadioButton14.AutoSize = True
        Me.RadioButton14.Location = New System.Drawing.Point(22, 152)
        Me.RadioButton14.Name = "RadioButton14"
        Me.RadioButton14.Size = New System.Drawing.Size(96, 17)
        Me.RadioButton14.TabIndex = 5
        Me.RadioButton14.TabStop = True
        Me.RadioButton14.Text = "RadioButton14"
        Me.RadioButton14.UseVisualStyleBackColor = True
        '
        'bRevLimitLabel
        '
        Me.bRevLimitLabel.AutoSize = True
        Me.bRevLimitLabel.Location = New System.Drawing.Point(6, 23)
        Me.bRevLimitLabel.Name = "bRevLimitLabel"
        Me.bRevLimitLabel.Size = New System.Drawing.Size(31, 13)
        Me.bRevLimitLabel.TabIndex = 1
        Me.bRevLimitLabel.Text = "RPM"
        '
        'bRevLimitMapText
        '
        Me.bRevLimitMapText.Location = New System.Drawing.Point(76, 23)
        Me.bRevLimitMapText.myFormat = "F1"
        Me.bRevLimitMapText.myMaxValue = 100.0!
        Me.bRevLimitMapText.myMinValue = 0.0!
        Me.bRevLimitMapText.myValue = 0.0!
        Me.bRevLimitMapText.Name = "bRevLimitMapText"
        Me.bRevLimitMapText.Size = New System.Drawing.Size(60, 20)
        Me.bRevLimitMapText.TabIndex = 0
        '
        'SecondaryRevLimitFrame
        '
        Me.SecondaryRevLimitFrame.BorderColor = System.Drawing.Color.Black
        Me.SecondaryRevLimitFrame.Controls.Add(Me.SrevLimitDeadbandText)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.SrevLimitDeadbandLabel)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.RadioButton9)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.RadioButton5)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.RadioButton6)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.RadioButton7)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.RadioButton8)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.SecondaryRevLimitLabel)
        Me.SecondaryRevLimitFrame.Controls.Add(Me.SecondaryRevLimitRpmText)
        Me.SecondaryRevLimitFrame.Location = New System.Drawing.Point(308, 43)
        Me.SecondaryRevLimitFrame.Name = "SecondaryRevLimitFrame"
        Me.SecondaryRevLimitFrame.Size = New System.Drawing.Size(200, 218)
        Me.SecondaryRevLimitFrame.TabIndex = 3
        Me.SecondaryRevLimitFrame.TabStop = False
        Me.SecondaryRevLimitFrame.Text = "Primary "
        '
        'SrevLimitDeadbandText
        '
        Me.SrevLimitDeadbandText.Location = New System.Drawing.Point(76, 47)
        Me.SrevLimitDeadbandText.myFormat = "F1"
        Me.SrevLimitDeadbandText.myMaxValue = 100.0!
        Me.SrevLimitDeadbandText.myMinValue = 0.0!
        Me.SrevLimitDeadbandText.myValue = 0.0!
        Me.SrevLimitDeadbandText.Name = "SrevLimitDeadbandText"
        Me.SrevLimitDeadbandText.Size = New System.Drawing.Size(60, 20)
        Me.SrevLimitDeadbandText.TabIndex = 9
        '
        'SrevLimitDeadbandLabel
        '
        Me.SrevLimitDeadbandLabel.AutoSize = True
        Me.SrevLimitDeadbandLabel.Location = New System.Drawing.Point(6, 47)
        Me.SrevLimitDeadbandLabel.Name = "SrevLimitDeadbandLabel"
        Me.SrevLimitDeadbandLabel.Size = New System.Drawing.Size(57, 13)
        Me.SrevLimitDeadbandLabel.TabIndex = 8
        Me.SrevLimitDeadbandLabel.Text = "Deadband"
        '
        'RadioButton9
        '
        Me.RadioButton9.AutoSize = True
        Me.RadioButton9.Location = New System.Drawing.Point(22, 176)
        Me.RadioButton9.Name = "RadioButton9"
        Me.RadioButton9.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton9.TabIndex = 6
        Me.RadioButton9.TabStop = True
        Me.RadioButton9.Text = "RadioButton9"
        Me.RadioButton9.UseVisualStyleBackColor = True
        '
        'RadioButton5
        '
        Me.RadioButton5.AutoSize = True
        Me.RadioButton5.Location = New System.Drawing.Point(22, 83)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton5.TabIndex = 2
        Me.RadioButton5.TabStop = True
        Me.RadioButton5.Text = "RadioButton5"
        Me.RadioButton5.UseVisualStyleBackColor = True
        '
        'RadioButton6
        '
        Me.RadioButton6.AutoSize = True
        Me.RadioButton6.Location = New System.Drawing.Point(22, 106)
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton6.TabIndex = 3
        Me.RadioButton6.TabStop = True
        Me.RadioButton6.Text = "RadioButton6"
        Me.RadioButton6.UseVisualStyleBackColor = True
        '
        'RadioButton7
        '
        Me.RadioButton7.AutoSize = True
        Me.RadioButton7.Location = New System.Drawing.Point(22, 129)
        Me.RadioButton7.Name = "RadioButton7"
        Me.RadioButton7.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton7.TabIndex = 4
        Me.RadioButton7.TabStop = True
        Me.RadioButton7.Text = "RadioButton7"
        Me.RadioButton7.UseVisualStyleBackColor = True
        '
        'RadioButton8
        '
        Me.RadioButton8.AutoSize = True
        Me.RadioButton8.Location = New System.Drawing.Point(22, 152)
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton8.TabIndex = 5
        Me.RadioButton8.TabStop = True
        Me.RadioButton8.Text = "RadioButton8"
        Me.RadioButton8.UseVisualStyleBackColor = True
        '
        'SecondaryRevLimitLabel
        '
        Me.SecondaryRevLimitLabel.AutoSize = True
        Me.SecondaryRevLimitLabel.Location = New System.Drawing.Point(6, 23)
        Me.SecondaryRevLimitLabel.Name = "SecondaryRevLimitLabel"
        Me.SecondaryRevLimitLabel.Size = New System.Drawing.Size(31, 13)
        Me.SecondaryRevLimitLabel.TabIndex = 1
        Me.SecondaryRevLimitLabel.Text = "RPM"
        '
        'SecondaryRevLimitRpmText
        '
        Me.SecondaryRevLimitRpmText.Location = New System.Drawing.Point(76, 23)
        Me.SecondaryRevLimitRpmText.myFormat = "F1"
        Me.SecondaryRevLimitRpmText.myMaxValue = 100.0!
        Me.SecondaryRevLimitRpmText.myMinValue = 0.0!
        Me.SecondaryRevLimitRpmText.myValue = 0.0!
        Me.SecondaryRevLimitRpmText.Name = "SecondaryRevLimitRpmText"
        Me.SecondaryRevLimitRpmText.Size = New System.Drawing.Size(60, 20)
        Me.SecondaryRevLimitRpmText.TabIndex = 0
        '
        'PrimaryRevLimitFrame
        '
        Me.PrimaryRevLimitFrame.BorderColor = System.Drawing.Color.Black
        Me.PrimaryRevLimitFrame.Controls.Add(Me.PrevLimitDeadbandText)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.PrevlimitDeadBandlabel)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.RadioButton0)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.RadioButton4)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.RadioButton3)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.RadioButton2)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.RadioButton1)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.PrimaryRevLimitLabel)
        Me.PrimaryRevLimitFrame.Controls.Add(Me.PrimaryRevLimitRpmText)
        Me.PrimaryRevLimitFrame.Location = New System.Drawing.Point(70, 43)
        Me.PrimaryRevLimitFrame.Name = "PrimaryRevLimitFrame"
        Me.PrimaryRevLimitFrame.Size = New System.Drawing.Size(200, 218)
        Me.PrimaryRevLimitFrame.TabIndex = 2
        Me.PrimaryRevLimitFrame.TabStop = False
        Me.PrimaryRevLimitFrame.Text = "Primary "
        '
        'PrevLimitDeadbandText
        '
        Me.PrevLimitDeadbandText.Location = New System.Drawing.Point(90, 44)
        Me.PrevLimitDeadbandText.myFormat = "F1"
        Me.PrevLimitDeadbandText.myMaxValue = 100.0!
        Me.PrevLimitDeadbandText.myMinValue = 0.0!
        Me.PrevLimitDeadbandText.myValue = 0.0!
        Me.PrevLimitDeadbandText.Name = "PrevLimitDeadbandText"
        Me.PrevLimitDeadbandText.Size = New System.Drawing.Size(60, 20)
        Me.PrevLimitDeadbandText.TabIndex = 8
        '
        'PrevlimitDeadBandlabel
        '
        Me.PrevlimitDeadBandlabel.AutoSize = True
        Me.PrevlimitDeadBandlabel.Location = New System.Drawing.Point(10, 38)
        Me.PrevlimitDeadBandlabel.Name = "PrevlimitDeadBandlabel"
        Me.PrevlimitDeadBandlabel.Size = New System.Drawing.Size(57, 13)
        Me.PrevlimitDeadBandlabel.TabIndex = 7
        Me.PrevlimitDeadBandlabel.Text = "Deadband"
        '
        'RadioButton0
        '
        Me.RadioButton0.AutoSize = True
        Me.RadioButton0.Location = New System.Drawing.Point(22, 60)
        Me.RadioButton0.Name = "RadioButton0"
        Me.RadioButton0.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton0.TabIndex = 6
        Me.RadioButton0.TabStop = True
        Me.RadioButton0.Text = "RadioButton0"
        Me.RadioButton0.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(22, 152)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton4.TabIndex = 5
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "RadioButton4"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(22, 129)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton3.TabIndex = 4
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "RadioButton3"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(22, 106)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton2.TabIndex = 3
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "RadioButton2"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(22, 83)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton1.TabIndex = 2
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "RadioButton1"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'PrimaryRevLimitLabel
        '
        Me.PrimaryRevLimitLabel.AutoSize = True
        Me.PrimaryRevLimitLabel.Location = New System.Drawing.Point(19, 23)
        Me.PrimaryRevLimitLabel.Name = "PrimaryRevLimitLabel"
        Me.PrimaryRevLimitLabel.Size = New System.Drawing.Size(31, 13)
        Me.PrimaryRevLimitLabel.TabIndex = 1
        Me.PrimaryRevLimitLabel.Text = "RPM"
        '
        'PrimaryRevLimitRpmText
        '
        Me.PrimaryRevLimitRpmText.Location = New System.Drawing.Point(66, 19)
        Me.PrimaryRevLimitRpmText.myFormat = "F1"
        Me.PrimaryRevLimitRpmText.myMaxValue = 100.0!
        Me.PrimaryRevLimitRpmText.myMinValue = 0.0!
        Me.PrimaryRevLimitRpmText.myValue = 0.0!
        Me.PrimaryRevLimitRpmText.Name = "PrimaryRevLimitRpmText"
        Me.PrimaryRevLimitRpmText.Size = New System.Drawing.Size(60, 20)
        Me.PrimaryRevLimitRpmText.TabIndex = 0
        '
        'IgnitionTab
        '
        Me.IgnitionTab.Controls.Add(Me.ignitionEnableBox)
        Me.IgnitionTab.Controls.Add(Me.IgnRangeFrame)
        Me.IgnitionTab.Controls.Add(Me.ChargeTimeFrame)
        Me.IgnitionTab.Controls.Add(Me.IgnitionTypeFrame)
        Me.IgnitionTab.Location = New System.Drawing.Point(4, 22)
        Me.IgnitionTab.Name = "IgnitionTab"
        Me.IgnitionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.IgnitionTab.Size = New System.Drawing.Size(813, 420)
        Me.IgnitionTab.TabIndex = 2
        Me.IgnitionTab.Text = "Ignition"
        Me.IgnitionTab.UseVisualStyleBackColor = True
        '
        'ignitionEnableBox
        '
        Me.ignitionEnableBox.BorderColor = System.Drawing.Color.Black
        Me.ignitionEnableBox.Location = New System.Drawing.Point(20, 26)
        Me.ignitionEnableBox.Name = "ignitionEnableBox"
        Me.ignitionEnableBox.Size = New System.Drawing.Size(200, 100)
        Me.ignitionEnableBox.TabIndex = 4
        Me.ignitionEnableBox.TabStop = False
        Me.ignitionEnableBox.Text = "Ignition "
        '
        'IgnRangeFrame
        '
        Me.IgnRangeFrame.BorderColor = System.Drawing.Color.Black
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeMin)
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeMax)
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeTextMin)
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeTextMax)
        Me.IgnRangeFrame.Location = New System.Drawing.Point(255, 127)
        Me.IgnRangeFrame.Name = "IgnRangeFrame"
        Me.IgnRangeFrame.Size = New System.Drawing.Size(200, 138)
        Me.IgnRangeFrame.TabIndex = 3
        Me.IgnRangeFrame.TabStop = False
        Me.IgnRangeFrame.Text = "Ignition Range (DBTDC)  "
        '
        'IgnRangeMin
        '
        Me.IgnRangeMin.AutoSize = True
        Me.IgnRangeMin.Location = New System.Drawing.Point(33, 88)
        Me.IgnRangeMin.Name = "IgnRangeMin"
        Me.IgnRangeMin.Size = New System.Drawing.Size(24, 13)
        Me.IgnRangeMin.TabIndex = 9
        Me.IgnRangeMin.Text = "Min"
        '
        'IgnRangeMax
        '
        Me.IgnRangeMax.AutoSize = True
        Me.IgnRangeMax.Location = New System.Drawing.Point(33, 35)
        Me.IgnRangeMax.Name = "IgnRangeMax"
        Me.IgnRangeMax.Size = New System.Drawing.Size(27, 13)
        Me.IgnRangeMax.TabIndex = 8
        Me.IgnRangeMax.Text = "Max"
        '
        'IgnRangeTextMin
        '
        Me.IgnRangeTextMin.Location = New System.Drawing.Point(78, 80)
        Me.IgnRangeTextMin.myFormat = "F1"
        Me.IgnRangeTextMin.myMaxValue = 100.0!
        Me.IgnRangeTextMin.myMinValue = 0.0!
        Me.IgnRangeTextMin.myValue = 0.0!
        Me.IgnRangeTextMin.Name = "IgnRangeTextMin"
        Me.IgnRangeTextMin.Size = New System.Drawing.Size(100, 20)
        Me.IgnRangeTextMin.TabIndex = 1
        '
        'IgnRangeTextMax
        '
        Me.IgnRangeTextMax.Location = New System.Drawing.Point(78, 37)
        Me.IgnRangeTextMax.myFormat = "F1"
        Me.IgnRangeTextMax.myMaxValue = 100.0!
        Me.IgnRangeTextMax.myMinValue = 0.0!
        Me.IgnRangeTextMax.myValue = 0.0!
        Me.IgnRangeTextMax.Name = "IgnRangeTextMax"
        Me.IgnRangeTextMax.Size = New System.Drawing.Size(100, 20)
        Me.IgnRangeTextMax.TabIndex = 0
        '
        'ChargeTimeFrame
        '
        Me.ChargeTimeFrame.BorderColor = System.Drawing.Color.Black
        Me.ChargeTimeFrame.Controls.Add(Me.ChargeTimeButton)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel5)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel4)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel3)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel2)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel1)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText5)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText4)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText3)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText2)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText1)
        Me.ChargeTimeFrame.Location = New System.Drawing.Point(592, 47)
        Me.ChargeTimeFrame.Name = "ChargeTimeFrame"
        Me.ChargeTimeFrame.Size = New System.Drawing.Size(200, 275)
        Me.ChargeTimeFrame.TabIndex = 2
        Me.ChargeTimeFrame.TabStop = False
        Me.ChargeTimeFrame.Text = "Charge Time (ms)  "
        '
        'ChargeTimeButton
        '
        Me.ChargeTimeButton.Location = New System.Drawing.Point(55, 235)
        Me.ChargeTimeButton.Name = "ChargeTimeButton"
        Me.ChargeTimeButton.Size = New System.Drawing.Size(75, 23)
        Me.ChargeTimeButton.TabIndex = 10
        Me.ChargeTimeButton.Text = "Configure"
        Me.ChargeTimeButton.UseVisualStyleBackColor = True
        '
        'chargeTimeLabel5
        '
        Me.chargeTimeLabel5.AutoSize = True
        Me.chargeTimeLabel5.Location = New System.Drawing.Point(26, 180)
        Me.chargeTimeLabel5.Name = "chargeTimeLabel5"
        Me.chargeTimeLabel5.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel5.TabIndex = 9
        Me.chargeTimeLabel5.Text = "Label8"
        '
        'chargeTimeLabel4
        '
        Me.chargeTimeLabel4.AutoSize = True
        Me.chargeTimeLabel4.Location = New System.Drawing.Point(26, 149)
        Me.chargeTimeLabel4.Name = "chargeTimeLabel4"
        Me.chargeTimeLabel4.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel4.TabIndex = 8
        Me.chargeTimeLabel4.Text = "Label7"
        '
        'chargeTimeLabel3
        '
        Me.chargeTimeLabel3.AutoSize = True
        Me.chargeTimeLabel3.Location = New System.Drawing.Point(33, 121)
        Me.chargeTimeLabel3.Name = "chargeTimeLabel3"
        Me.chargeTimeLabel3.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel3.TabIndex = 7
        Me.chargeTimeLabel3.Text = "Label6"
        '
        'chargeTimeLabel2
        '
        Me.chargeTimeLabel2.AutoSize = True
        Me.chargeTimeLabel2.Location = New System.Drawing.Point(33, 80)
        Me.chargeTimeLabel2.Name = "chargeTimeLabel2"
        Me.chargeTimeLabel2.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel2.TabIndex = 6
        Me.chargeTimeLabel2.Text = "Label5"
        '
        'chargeTimeLabel1
        '
        Me.chargeTimeLabel1.AutoSize = True
        Me.chargeTimeLabel1.Location = New System.Drawing.Point(26, 44)
        Me.chargeTimeLabel1.Name = "chargeTimeLabel1"
        Me.chargeTimeLabel1.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel1.TabIndex = 5
        Me.chargeTimeLabel1.Text = "Label4"
        '
        'chargeTimeText5
        '
        Me.chargeTimeText5.Location = New System.Drawing.Point(78, 198)
        Me.chargeTimeText5.myFormat = "F1"
        Me.chargeTimeText5.myMaxValue = 100.0!
        Me.chargeTimeText5.myMinValue = 0.0!
        Me.chargeTimeText5.myValue = 0.0!
        Me.chargeTimeText5.Name = "chargeTimeText5"
        Me.chargeTimeText5.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText5.TabIndex = 4
        '
        'chargeTimeText4
        '
        Me.chargeTimeText4.Location = New System.Drawing.Point(78, 161)
        Me.chargeTimeText4.myFormat = "F1"
        Me.chargeTimeText4.myMaxValue = 100.0!
        Me.chargeTimeText4.myMinValue = 0.0!
        Me.chargeTimeText4.myValue = 0.0!
        Me.chargeTimeText4.Name = "chargeTimeText4"
        Me.chargeTimeText4.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText4.TabIndex = 3
        '
        'chargeTimeText3
        '
        Me.chargeTimeText3.Location = New System.Drawing.Point(78, 121)
        Me.chargeTimeText3.myFormat = "F1"
        Me.chargeTimeText3.myMaxValue = 100.0!
        Me.chargeTimeText3.myMinValue = 0.0!
        Me.chargeTimeText3.myValue = 0.0!
        Me.chargeTimeText3.Name = "chargeTimeText3"
        Me.chargeTimeText3.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText3.TabIndex = 2
        '
        'chargeTimeText2
        '
        Me.chargeTimeText2.Location = New System.Drawing.Point(78, 80)
        Me.chargeTimeText2.myFormat = "F1"
        Me.chargeTimeText2.myMaxValue = 100.0!
        Me.chargeTimeText2.myMinValue = 0.0!
        Me.chargeTimeText2.myValue = 0.0!
        Me.chargeTimeText2.Name = "chargeTimeText2"
        Me.chargeTimeText2.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText2.TabIndex = 1
        '
        'chargeTimeText1
        '
        Me.chargeTimeText1.Location = New System.Drawing.Point(78, 37)
        Me.chargeTimeText1.myFormat = "F1"
        Me.chargeTimeText1.myMaxValue = 100.0!
        Me.chargeTimeText1.myMinValue = 0.0!
        Me.chargeTimeText1.myValue = 0.0!
        Me.chargeTimeText1.Name = "chargeTimeText1"
        Me.chargeTimeText1.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText1.TabIndex = 0
        '
        'IgnitionTypeFrame
        '
        Me.IgnitionTypeFrame.BorderColor = System.Drawing.Color.Black
        Me.IgnitionTypeFrame.Controls.Add(Me.smartCoilCheck)
        Me.IgnitionTypeFrame.Controls.Add(Me.IgnitionTypeCombo)
        Me.IgnitionTypeFrame.Location = New System.Drawing.Point(226, 6)
        Me.IgnitionTypeFrame.Name = "IgnitionTypeFrame"
        Me.IgnitionTypeFrame.Size = New System.Drawing.Size(200, 100)
        Me.IgnitionTypeFrame.TabIndex = 1
        Me.IgnitionTypeFrame.TabStop = False
        Me.IgnitionTypeFrame.Text = "Ignition Type "
        '
        'smartCoilCheck
        '
        Me.smartCoilCheck.AutoSize = True
        Me.smartCoilCheck.Location = New System.Drawing.Point(42, 20)
        Me.smartCoilCheck.Name = "smartCoilCheck"
        Me.smartCoilCheck.Size = New System.Drawing.Size(109, 17)
        Me.smartCoilCheck.TabIndex = 1
        Me.smartCoilCheck.Text = "Enable Smart Coil"
        Me.smartCoilCheck.UseVisualStyleBackColor = True
        '
        'IgnitionTypeCombo
        '
        Me.IgnitionTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.IgnitionTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.IgnitionTypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.IgnitionTypeCombo.FormattingEnabled = True
        Me.IgnitionTypeCombo.Location = New System.Drawing.Point(42, 44)
        Me.IgnitionTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.IgnitionTypeCombo.Name = "IgnitionTypeCombo"
        Me.IgnitionTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.IgnitionTypeCombo.TabIndex = 0
        '
        'FuelTab
        '
        Me.FuelTab.Controls.Add(Me.primeFrame)
        Me.FuelTab.Controls.Add(Me.everyOtherFrame)
        Me.FuelTab.Controls.Add(Me.fuelEnableBox)
        Me.FuelTab.Controls.Add(Me.stagedFrame)
        Me.FuelTab.Controls.Add(Me.FloodFrame)
        Me.FuelTab.Controls.Add(Me.PeakAndHoldFrame)
        Me.FuelTab.Controls.Add(Me.FuelAngleFrame)
        Me.FuelTab.Controls.Add(Me.MinOpenTimeFrame)
        Me.FuelTab.Controls.Add(Me.OpenTimeFrame)
        Me.FuelTab.Controls.Add(Me.InjectionTypeFrame)
        Me.FuelTab.Location = New System.Drawing.Point(4, 22)
        Me.FuelTab.Name = "FuelTab"
        Me.FuelTab.Padding = New System.Windows.Forms.Padding(3)
        Me.FuelTab.Size = New System.Drawing.Size(813, 420)
        Me.FuelTab.TabIndex = 1
        Me.FuelTab.Text = "Fuel"
        Me.FuelTab.UseVisualStyleBackColor = True
        '
        'primeFrame
        '
        Me.primeFrame.BorderColor = System.Drawing.Color.Black
        Me.primeFrame.Controls.Add(Me.primeTextBox)
        Me.primeFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.primeFrame.Location = New System.Drawing.Point(10, 32)
        Me.primeFrame.Name = "primeFrame"
        Me.primeFrame.Size = New System.Drawing.Size(195, 63)
        Me.primeFrame.TabIndex = 11
        Me.primeFrame.TabStop = False
        Me.primeFrame.Text = "Fuel Pump Prime Time  (sec)"
        '
        'primeTextBox
        '
        Me.primeTextBox.Location = New System.Drawing.Point(12, 20)
        Me.primeTextBox.myFormat = "F1"
        Me.primeTextBox.myMaxValue = 100.0!
        Me.primeTextBox.myMinValue = 0.0!
        Me.primeTextBox.myValue = 0.0!
        Me.primeTextBox.Name = "primeTextBox"
        Me.primeTextBox.Size = New System.Drawing.Size(100, 20)
        Me.primeTextBox.TabIndex = 0
        '
        'everyOtherFrame
        '
        Me.everyOtherFrame.BorderColor = System.Drawing.Color.Black
        Me.everyOtherFrame.Controls.Add(Me.EveryOtherRevEnable)
        Me.everyOtherFrame.Controls.Add(Me.EveryOtherRevLabel)
        Me.everyOtherFrame.Controls.Add(Me.EveryOtherRevText)
        Me.everyOtherFrame.Location = New System.Drawing.Point(480, 300)
        Me.everyOtherFrame.Name = "everyOtherFrame"
        Me.everyOtherFrame.Size = New System.Drawing.Size(200, 100)
        Me.everyOtherFrame.TabIndex = 10
        Me.everyOtherFrame.TabStop = False
        Me.everyOtherFrame.Text = "Every Other Rev "
        '
        'EveryOtherRevEnable
        '
        Me.EveryOtherRevEnable.AutoSize = True
        Me.EveryOtherRevEnable.Location = New System.Drawing.Point(125, 20)
        Me.EveryOtherRevEnable.Name = "EveryOtherRevEnable"
        Me.EveryOtherRevEnable.Size = New System.Drawing.Size(59, 17)
        Me.EveryOtherRevEnable.TabIndex = 5
        Me.EveryOtherRevEnable.Text = "Enable"
        Me.EveryOtherRevEnable.UseVisualStyleBackColor = True
        '
        'EveryOtherRevLabel
        '
        Me.EveryOtherRevLabel.AutoSize = True
        Me.EveryOtherRevLabel.Location = New System.Drawing.Point(37, 24)
        Me.EveryOtherRevLabel.Name = "EveryOtherRevLabel"
        Me.EveryOtherRevLabel.Size = New System.Drawing.Size(82, 13)
        Me.EveryOtherRevLabel.TabIndex = 4
        Me.EveryOtherRevLabel.Text = "Max Open Time"
        Me.EveryOtherRevLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'EveryOtherRevText
        '
        Me.EveryOtherRevText.Location = New System.Drawing.Point(50, 40)
        Me.EveryOtherRevText.myFormat = "F1"
        Me.EveryOtherRevText.myMaxValue = 100.0!
        Me.EveryOtherRevText.myMinValue = 0.0!
        Me.EveryOtherRevText.myValue = 0.0!
        Me.EveryOtherRevText.Name = "EveryOtherRevText"
        Me.EveryOtherRevText.Size = New System.Drawing.Size(100, 20)
        Me.EveryOtherRevText.TabIndex = 3
        '
        'fuelEnableBox
        '
        Me.fuelEnableBox.BorderColor = System.Drawing.Color.Black
        Me.fuelEnableBox.Location = New System.Drawing.Point(198, 269)
        Me.fuelEnableBox.Name = "fuelEnableBox"
        Me.fuelEnableBox.Size = New System.Drawing.Size(200, 100)
        Me.fuelEnableBox.TabIndex = 9
        Me.fuelEnableBox.TabStop = False
        Me.fuelEnableBox.Text = "Fuel Enable "
        '
        'stagedFrame
        '
        Me.stagedFrame.BorderColor = System.Drawing.Color.Black
        Me.stagedFrame.Controls.Add(Me.stagedRpmLabel)
        Me.stagedFrame.Controls.Add(Me.stagedLoadLabel)
        Me.stagedFrame.Controls.Add(Me.stagedRpmCombo)
        Me.stagedFrame.Controls.Add(Me.stagedLoadCombo)
        Me.stagedFrame.Controls.Add(Me.stagedEnable)
        Me.stagedFrame.Location = New System.Drawing.Point(641, 12)
        Me.stagedFrame.Name = "stagedFrame"
        Me.stagedFrame.Size = New System.Drawing.Size(122, 232)
        Me.stagedFrame.TabIndex = 8
        Me.stagedFrame.TabStop = False
        Me.stagedFrame.Text = "Staged Injection "
        '
        'stagedRpmLabel
        '
        Me.stagedRpmLabel.AutoSize = True
        Me.stagedRpmLabel.Location = New System.Drawing.Point(24, 178)
        Me.stagedRpmLabel.Name = "stagedRpmLabel"
        Me.stagedRpmLabel.Size = New System.Drawing.Size(83, 13)
        Me.stagedRpmLabel.TabIndex = 4
        Me.stagedRpmLabel.Text = "RPM Transition "
        '
        'stagedLoadLabel
        '
        Me.stagedLoadLabel.AutoSize = True
        Me.stagedLoadLabel.Location = New System.Drawing.Point(27, 152)
        Me.stagedLoadLabel.Name = "stagedLoadLabel"
        Me.stagedLoadLabel.Size = New System.Drawing.Size(80, 13)
        Me.stagedLoadLabel.TabIndex = 3
        Me.stagedLoadLabel.Text = "Load Transition"
        '
        'stagedRpmCombo
        '
        Me.stagedRpmCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.stagedRpmCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.stagedRpmCombo.FormattingEnabled = True
        Me.stagedRpmCombo.Location = New System.Drawing.Point(27, 106)
        Me.stagedRpmCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.stagedRpmCombo.Name = "stagedRpmCombo"
        Me.stagedRpmCombo.Size = New System.Drawing.Size(69, 21)
        Me.stagedRpmCombo.TabIndex = 2
        '
        'stagedLoadCombo
        '
        Me.stagedLoadCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.stagedLoadCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.stagedLoadCombo.FormattingEnabled = True
        Me.stagedLoadCombo.Location = New System.Drawing.Point(22, 59)
        Me.stagedLoadCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.stagedLoadCombo.Name = "stagedLoadCombo"
        Me.stagedLoadCombo.Size = New System.Drawing.Size(69, 21)
        Me.stagedLoadCombo.TabIndex = 1
        '
        'stagedEnable
        '
        Me.stagedEnable.AutoSize = True
        Me.stagedEnable.Location = New System.Drawing.Point(22, 23)
        Me.stagedEnable.Name = "stagedEnable"
        Me.stagedEnable.Size = New System.Drawing.Size(59, 17)
        Me.stagedEnable.TabIndex = 0
        Me.stagedEnable.Text = "Enable"
        Me.stagedEnable.UseVisualStyleBackColor = True
        '
        'FloodFrame
        '
        Me.FloodFrame.BorderColor = System.Drawing.Color.Black
        Me.FloodFrame.Controls.Add(Me.FloodCheckBox)
        Me.FloodFrame.Location = New System.Drawing.Point(30, 250)
        Me.FloodFrame.Name = "FloodFrame"
        Me.FloodFrame.Size = New System.Drawing.Size(121, 58)
        Me.FloodFrame.TabIndex = 7
        Me.FloodFrame.TabStop = False
        Me.FloodFrame.Text = "Flood Clear "
        '
        'FloodCheckBox
        '
        Me.FloodCheckBox.AutoSize = True
        Me.FloodCheckBox.Location = New System.Drawing.Point(23, 19)
        Me.FloodCheckBox.Name = "FloodCheckBox"
        Me.FloodCheckBox.Size = New System.Drawing.Size(59, 17)
        Me.FloodCheckBox.TabIndex = 0
        Me.FloodCheckBox.Text = "Enable"
        Me.FloodCheckBox.UseVisualStyleBackColor = True
        '
        'PeakAndHoldFrame
        '
        Me.PeakAndHoldFrame.BorderColor = System.Drawing.Color.Black
        Me.PeakAndHoldFrame.Controls.Add(Me.PeakAndHoldAdaptiveEnable)
        Me.PeakAndHoldFrame.Controls.Add(Me.PeakAndHoldEnable)
        Me.PeakAndHoldFrame.Controls.Add(Me.HoldLabel)
        Me.PeakAndHoldFrame.Controls.Add(Me.PeakLabel)
        Me.PeakAndHoldFrame.Controls.Add(Me.HoldCurrentText)
        Me.PeakAndHoldFrame.Controls.Add(Me.PeakCurrentText)
        Me.PeakAndHoldFrame.Location = New System.Drawing.Point(469, 12)
        Me.PeakAndHoldFrame.Name = "PeakAndHoldFrame"
        Me.PeakAndHoldFrame.Size = New System.Drawing.Size(150, 236)
        Me.PeakAndHoldFrame.TabIndex = 5
        Me.PeakAndHoldFrame.TabStop = False
        Me.PeakAndHoldFrame.Text = "Peak & Hold    "
        '
        'PeakAndHoldAdaptiveEnable
        '
        Me.PeakAndHoldAdaptiveEnable.AutoSize = True
        Me.PeakAndHoldAdaptiveEnable.Location = New System.Drawing.Point(36, 193)
        Me.PeakAndHoldAdaptiveEnable.Name = "PeakAndHoldAdaptiveEnable"
        Me.PeakAndHoldAdaptiveEnable.Size = New System.Drawing.Size(62, 17)
        Me.PeakAndHoldAdaptiveEnable.TabIndex = 4
        Me.PeakAndHoldAdaptiveEnable.Text = "Enable "
        Me.PeakAndHoldAdaptiveEnable.UseVisualStyleBackColor = True
        '
        'PeakAndHoldEnable
        '
        Me.PeakAndHoldEnable.AutoSize = True
        Me.PeakAndHoldEnable.Location = New System.Drawing.Point(24, 23)
        Me.PeakAndHoldEnable.Name = "PeakAndHoldEnable"
        Me.PeakAndHoldEnable.Size = New System.Drawing.Size(62, 17)
        Me.PeakAndHoldEnable.TabIndex = 3
        Me.PeakAndHoldEnable.Text = "Enable "
        Me.PeakAndHoldEnable.UseVisualStyleBackColor = True
        '
        'HoldLabel
        '
        Me.HoldLabel.AutoSize = True
        Me.HoldLabel.Location = New System.Drawing.Point(48, 119)
        Me.HoldLabel.Name = "HoldLabel"
        Me.HoldLabel.Size = New System.Drawing.Size(66, 13)
        Me.HoldLabel.TabIndex = 2
        Me.HoldLabel.Text = "Hold Current"
        '
        'PeakLabel
        '
        Me.PeakLabel.AutoSize = True
        Me.PeakLabel.Location = New System.Drawing.Point(48, 60)
        Me.PeakLabel.Name = "PeakLabel"
        Me.PeakLabel.Size = New System.Drawing.Size(69, 13)
        Me.PeakLabel.TabIndex = 1
        Me.PeakLabel.Text = "Peak Current"
        '
        'HoldCurrentText
        '
        Me.HoldCurrentText.Location = New System.Drawing.Point(24, 152)
        Me.HoldCurrentText.myFormat = "F1"
        Me.HoldCurrentText.myMaxValue = 100.0!
        Me.HoldCurrentText.myMinValue = 0.0!
        Me.HoldCurrentText.myValue = 0.0!
        Me.HoldCurrentText.Name = "HoldCurrentText"
        Me.HoldCurrentText.Size = New System.Drawing.Size(100, 20)
        Me.HoldCurrentText.TabIndex = 0
        '
        'PeakCurrentText
        '
        Me.PeakCurrentText.Location = New System.Drawing.Point(24, 89)
        Me.PeakCurrentText.myFormat = "F1"
        Me.PeakCurrentText.myMaxValue = 100.0!
        Me.PeakCurrentText.myMinValue = 0.0!
        Me.PeakCurrentText.myValue = 0.0!
        Me.PeakCurrentText.Name = "PeakCurrentText"
        Me.PeakCurrentText.Size = New System.Drawing.Size(100, 20)
        Me.PeakCurrentText.TabIndex = 0
        '
        'FuelAngleFrame
        '
        Me.FuelAngleFrame.BorderColor = System.Drawing.Color.Black
        Me.FuelAngleFrame.Controls.Add(Me.FuelAngleText)
        Me.FuelAngleFrame.Controls.Add(Me.FuelAngleCombo)
        Me.FuelAngleFrame.Location = New System.Drawing.Point(274, 171)
        Me.FuelAngleFrame.Name = "FuelAngleFrame"
        Me.FuelAngleFrame.Size = New System.Drawing.Size(141, 92)
        Me.FuelAngleFrame.TabIndex = 4
        Me.FuelAngleFrame.TabStop = False
        Me.FuelAngleFrame.Text = "Fuel Angle "
        '
        'FuelAngleText
        '
        Me.FuelAngleText.Location = New System.Drawing.Point(25, 51)
        Me.FuelAngleText.myFormat = "F1"
        Me.FuelAngleText.myMaxValue = 100.0!
        Me.FuelAngleText.myMinValue = 0.0!
        Me.FuelAngleText.myValue = 0.0!
        Me.FuelAngleText.Name = "FuelAngleText"
        Me.FuelAngleText.Size = New System.Drawing.Size(100, 20)
        Me.FuelAngleText.TabIndex = 1
        '
        'FuelAngleCombo
        '
        Me.FuelAngleCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FuelAngleCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FuelAngleCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.FuelAngleCombo.FormattingEnabled = True
        Me.FuelAngleCombo.Location = New System.Drawing.Point(10, 24)
        Me.FuelAngleCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.FuelAngleCombo.Name = "FuelAngleCombo"
        Me.FuelAngleCombo.Size = New System.Drawing.Size(121, 21)
        Me.FuelAngleCombo.TabIndex = 0
        '
        'MinOpenTimeFrame
        '
        Me.MinOpenTimeFrame.BorderColor = System.Drawing.Color.Black
        Me.MinOpenTimeFrame.Controls.Add(Me.MinOpenTimeText)
        Me.MinOpenTimeFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MinOpenTimeFrame.Location = New System.Drawing.Point(313, 12)
        Me.MinOpenTimeFrame.Name = "MinOpenTimeFrame"
        Me.MinOpenTimeFrame.Size = New System.Drawing.Size(141, 63)
        Me.MinOpenTimeFrame.TabIndex = 2
        Me.MinOpenTimeFrame.TabStop = False
        Me.MinOpenTimeFrame.Text = "Min Open Time  (ms)  "
        '
        'MinOpenTimeText
        '
        Me.MinOpenTimeText.Location = New System.Drawing.Point(12, 20)
        Me.MinOpenTimeText.myFormat = "F1"
        Me.MinOpenTimeText.myMaxValue = 100.0!
        Me.MinOpenTimeText.myMinValue = 0.0!
        Me.MinOpenTimeText.myValue = 0.0!
        Me.MinOpenTimeText.Name = "MinOpenTimeText"
        Me.MinOpenTimeText.Size = New System.Drawing.Size(100, 20)
        Me.MinOpenTimeText.TabIndex = 0
        '
        'OpenTimeFrame
        '
        Me.OpenTimeFrame.BorderColor = System.Drawing.Color.Black
        Me.OpenTimeFrame.Controls.Add(Me.OpenTimeCombo)
        Me.OpenTimeFrame.Location = New System.Drawing.Point(274, 101)
        Me.OpenTimeFrame.Name = "OpenTimeFrame"
        Me.OpenTimeFrame.Size = New System.Drawing.Size(141, 63)
        Me.OpenTimeFrame.TabIndex = 2
        Me.OpenTimeFrame.TabStop = False
        Me.OpenTimeFrame.Text = "Open Time Range "
        '
        'OpenTimeCombo
        '
        Me.OpenTimeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OpenTimeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OpenTimeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.OpenTimeCombo.FormattingEnabled = True
        Me.OpenTimeCombo.Location = New System.Drawing.Point(10, 20)
        Me.OpenTimeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.OpenTimeCombo.Name = "OpenTimeCombo"
        Me.OpenTimeCombo.Size = New System.Drawing.Size(121, 21)
        Me.OpenTimeCombo.TabIndex = 0
        '
        'InjectionTypeFrame
        '
        Me.InjectionTypeFrame.BorderColor = System.Drawing.Color.Black
        Me.InjectionTypeFrame.Controls.Add(Me.InjectionTypeCombo)
        Me.InjectionTypeFrame.Location = New System.Drawing.Point(30, 324)
        Me.InjectionTypeFrame.Name = "InjectionTypeFrame"
        Me.InjectionTypeFrame.Size = New System.Drawing.Size(141, 63)
        Me.InjectionTypeFrame.TabIndex = 1
        Me.InjectionTypeFrame.TabStop = False
        Me.InjectionTypeFrame.Text = "Injection Type "
        '
        'InjectionTypeCombo
        '
        Me.InjectionTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.InjectionTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InjectionTypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.InjectionTypeCombo.FormattingEnabled = True
        Me.InjectionTypeCombo.Location = New System.Drawing.Point(10, 19)
        Me.InjectionTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.InjectionTypeCombo.Name = "InjectionTypeCombo"
        Me.InjectionTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.InjectionTypeCombo.TabIndex = 0
        '
        'EngineTab
        '
        Me.EngineTab.Controls.Add(Me.modelFrame)
        Me.EngineTab.Controls.Add(Me.TypeFrame)
        Me.EngineTab.Controls.Add(Me.tachFrame)
        Me.EngineTab.Controls.Add(Me.CrankFrame)
        Me.EngineTab.Controls.Add(Me.SyncFrame)
        Me.EngineTab.Controls.Add(Me.TriggerFrame)
        Me.EngineTab.Controls.Add(Me.LoadControlFrame)
        Me.EngineTab.Controls.Add(Me.CylinderFrame)
        Me.EngineTab.Location = New System.Drawing.Point(4, 22)
        Me.EngineTab.Name = "EngineTab"
        Me.EngineTab.Padding = New System.Windows.Forms.Padding(3)
        Me.EngineTab.Size = New System.Drawing.Size(813, 420)
        Me.EngineTab.TabIndex = 0
        Me.EngineTab.Text = "Engine"
        Me.EngineTab.UseVisualStyleBackColor = True
        '
        'modelFrame
        '
        Me.modelFrame.BorderColor = System.Drawing.Color.Black
        Me.modelFrame.Controls.Add(Me.modelButton)
        Me.modelFrame.Controls.Add(Me.modelCombo)
        Me.modelFrame.Location = New System.Drawing.Point(42, 317)
        Me.modelFrame.Name = "modelFrame"
        Me.modelFrame.Size = New System.Drawing.Size(200, 100)
        Me.modelFrame.TabIndex = 11
        Me.modelFrame.TabStop = False
        Me.modelFrame.Text = "Model Configuration "
        '
        'modelButton
        '
        Me.modelButton.AutoSize = True
        Me.modelButton.Location = New System.Drawing.Point(56, 64)
        Me.modelButton.Name = "modelButton"
        Me.modelButton.Size = New System.Drawing.Size(79, 23)
        Me.modelButton.TabIndex = 1
        Me.modelButton.Text = "Configuration"
        Me.modelButton.UseVisualStyleBackColor = True
        '
        'modelCombo
        '
        Me.modelCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.modelCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.modelCombo.FormattingEnabled = True
        Me.modelCombo.Location = New System.Drawing.Point(29, 37)
        Me.modelCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.modelCombo.Name = "modelCombo"
        Me.modelCombo.Size = New System.Drawing.Size(121, 21)
        Me.modelCombo.TabIndex = 0
        '
        'TypeFrame
        '
        Me.TypeFrame.BorderColor = System.Drawing.Color.Black
        Me.TypeFrame.Controls.Add(Me.TypeCombo)
        Me.TypeFrame.Location = New System.Drawing.Point(667, 57)
        Me.TypeFrame.Name = "TypeFrame"
        Me.TypeFrame.Size = New System.Drawing.Size(150, 97)
        Me.TypeFrame.TabIndex = 10
        Me.TypeFrame.TabStop = False
        Me.TypeFrame.Text = "Engine Configuration  "
        Me.TypeFrame.UseCompatibleTextRendering = True
        '
        'TypeCombo
        '
        Me.TypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TypeCombo.FormattingEnabled = True
        Me.TypeCombo.Location = New System.Drawing.Point(6, 40)
        Me.TypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TypeCombo.Name = "TypeCombo"
        Me.TypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.TypeCombo.TabIndex = 1
        '
        'tachFrame
        '
        Me.tachFrame.BorderColor = System.Drawing.Color.Black
        Me.tachFrame.Controls.Add(Me.tachDutyCheckBox)
        Me.tachFrame.Controls.Add(Me.tachCombo)
        Me.tachFrame.Location = New System.Drawing.Point(27, 23)
        Me.tachFrame.Name = "tachFrame"
        Me.tachFrame.Size = New System.Drawing.Size(172, 64)
        Me.tachFrame.TabIndex = 9
        Me.tachFrame.TabStop = False
        Me.tachFrame.Text = "Tach Pulses per Rev "
        '
        'tachDutyCheckBox
        '
        Me.tachDutyCheckBox.AutoSize = True
        Me.tachDutyCheckBox.Location = New System.Drawing.Point(29, 47)
        Me.tachDutyCheckBox.Name = "tachDutyCheckBox"
        Me.tachDutyCheckBox.Size = New System.Drawing.Size(100, 17)
        Me.tachDutyCheckBox.TabIndex = 3
        Me.tachDutyCheckBox.Text = "50% Duty Cycle"
        Me.tachDutyCheckBox.UseVisualStyleBackColor = True
        '
        'tachCombo
        '
        Me.tachCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.tachCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tachCombo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.tachCombo.FormattingEnabled = True
        Me.tachCombo.Location = New System.Drawing.Point(50, 19)
        Me.tachCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.tachCombo.Name = "tachCombo"
        Me.tachCombo.Size = New System.Drawing.Size(121, 24)
        Me.tachCombo.TabIndex = 1
        '
        'CrankFrame
        '
        Me.CrankFrame.BorderColor = System.Drawing.Color.Black
        Me.CrankFrame.Controls.Add(Me.CrankRpmText)
        Me.CrankFrame.Location = New System.Drawing.Point(27, 208)
        Me.CrankFrame.Name = "CrankFrame"
        Me.CrankFrame.Size = New System.Drawing.Size(200, 100)
        Me.CrankFrame.TabIndex = 8
        Me.CrankFrame.TabStop = False
        Me.CrankFrame.Text = "Cranking RPM  "
        '
        'CrankRpmText
        '
        Me.CrankRpmText.Location = New System.Drawing.Point(48, 42)
        Me.CrankRpmText.myFormat = "F1"
        Me.CrankRpmText.myMaxValue = 100.0!
        Me.CrankRpmText.myMinValue = 0.0!
        Me.CrankRpmText.myValue = 0.0!
        Me.CrankRpmText.Name = "CrankRpmText"
        Me.CrankRpmText.Size = New System.Drawing.Size(100, 20)
        Me.CrankRpmText.TabIndex = 1
        '
        'SyncFrame
        '
        Me.SyncFrame.BorderColor = System.Drawing.Color.Black
        Me.SyncFrame.Controls.Add(Me.random2SyncCheckBox)
        Me.SyncFrame.Controls.Add(Me.run2SyncCheckBox)
        Me.SyncFrame.Controls.Add(Me.syncToothText)
        Me.SyncFrame.Controls.Add(Me.syncToothLabel)
        Me.SyncFrame.Controls.Add(Me.SyncPeakCheck)
        Me.SyncFrame.Controls.Add(Me.SyncPolarityCheck)
        Me.SyncFrame.Controls.Add(Me.SyncSensorCombo)
        Me.SyncFrame.Controls.Add(Me.SyncPulseCombo)
        Me.SyncFrame.Location = New System.Drawing.Point(449, 43)
        Me.SyncFrame.Name = "SyncFrame"
        Me.SyncFrame.Size = New System.Drawing.Size(200, 347)
        Me.SyncFrame.TabIndex = 7
        Me.SyncFrame.TabStop = False
        Me.SyncFrame.Text = "Sync Input  "
        '
        'random2SyncCheckBox
        '
        Me.random2SyncCheckBox.AutoSize = True
        Me.random2SyncCheckBox.Location = New System.Drawing.Point(49, 217)
        Me.random2SyncCheckBox.Name = "random2SyncCheckBox"
        Me.random2SyncCheckBox.Size = New System.Drawing.Size(100, 17)
        Me.random2SyncCheckBox.TabIndex = 13
        Me.random2SyncCheckBox.Text = "Random-2-sync"
        Me.random2SyncCheckBox.UseVisualStyleBackColor = True
        '
        'run2SyncCheckBox
        '
        Me.run2SyncCheckBox.AutoSize = True
        Me.run2SyncCheckBox.Location = New System.Drawing.Point(49, 194)
        Me.run2SyncCheckBox.Name = "run2SyncCheckBox"
        Me.run2SyncCheckBox.Size = New System.Drawing.Size(80, 17)
        Me.run2SyncCheckBox.TabIndex = 12
        Me.run2SyncCheckBox.Text = "Run-2-sync"
        Me.run2SyncCheckBox.UseVisualStyleBackColor = True
        '
        'syncToothText
        '
        Me.syncToothText.Location = New System.Drawing.Point(94, 116)
        Me.syncToothText.myFormat = "F2"
        Me.syncToothText.myMaxValue = 100.0!
        Me.syncToothText.myMinValue = 0.0!
        Me.syncToothText.myValue = 0.0!
        Me.syncToothText.Name = "syncToothText"
        Me.syncToothText.Size = New System.Drawing.Size(100, 20)
        Me.syncToothText.TabIndex = 11
        '
        'syncToothLabel
        '
        Me.syncToothLabel.AutoSize = True
        Me.syncToothLabel.Location = New System.Drawing.Point(46, 119)
        Me.syncToothLabel.Name = "syncToothLabel"
        Me.syncToothLabel.Size = New System.Drawing.Size(39, 13)
        Me.syncToothLabel.TabIndex = 10
        Me.syncToothLabel.Text = "Label1"
        '
        'SyncPeakCheck
        '
        Me.SyncPeakCheck.AutoSize = True
        Me.SyncPeakCheck.Location = New System.Drawing.Point(49, 146)
        Me.SyncPeakCheck.Name = "SyncPeakCheck"
        Me.SyncPeakCheck.Size = New System.Drawing.Size(87, 17)
        Me.SyncPeakCheck.TabIndex = 6
        Me.SyncPeakCheck.Text = "CheckBox21"
        Me.SyncPeakCheck.UseVisualStyleBackColor = True
        '
        'SyncPolarityCheck
        '
        Me.SyncPolarityCheck.AutoSize = True
        Me.SyncPolarityCheck.Location = New System.Drawing.Point(49, 169)
        Me.SyncPolarityCheck.Name = "SyncPolarityCheck"
        Me.SyncPolarityCheck.Size = New System.Drawing.Size(87, 17)
        Me.SyncPolarityCheck.TabIndex = 5
        Me.SyncPolarityCheck.Text = "CheckBox21"
        Me.SyncPolarityCheck.UseVisualStyleBackColor = True
        '
        'SyncSensorCombo
        '
        Me.SyncSensorCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.SyncSensorCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SyncSensorCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.SyncSensorCombo.FormattingEnabled = True
        Me.SyncSensorCombo.Location = New System.Drawing.Point(49, 90)
        Me.SyncSensorCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.SyncSensorCombo.Name = "SyncSensorCombo"
        Me.SyncSensorCombo.Size = New System.Drawing.Size(121, 21)
        Me.SyncSensorCombo.TabIndex = 1
        '
        'SyncPulseCombo
        '
        Me.SyncPulseCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.SyncPulseCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SyncPulseCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.SyncPulseCombo.FormattingEnabled = True
        Me.SyncPulseCombo.Location = New System.Drawing.Point(48, 47)
        Me.SyncPulseCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.SyncPulseCombo.Name = "SyncPulseCombo"
        Me.SyncPulseCombo.Size = New System.Drawing.Size(121, 21)
        Me.SyncPulseCombo.TabIndex = 0
        '
        'TriggerFrame
        '
        Me.TriggerFrame.BorderColor = System.Drawing.Color.Black
        Me.TriggerFrame.Controls.Add(Me.sensitivityLabel)
        Me.TriggerFrame.Controls.Add(Me.sensitivityCombo)
        Me.TriggerFrame.Controls.Add(Me.triggerLabel)
        Me.TriggerFrame.Controls.Add(Me.TriggerFilterCombo)
        Me.TriggerFrame.Controls.Add(Me.TriggerPeakCheck)
        Me.TriggerFrame.Controls.Add(Me.TriggerPolarityCheck)
        Me.TriggerFrame.Controls.Add(Me.TriggerSensorCombo)
        Me.TriggerFrame.Controls.Add(Me.TriggerTypeCombo)
        Me.TriggerFrame.Location = New System.Drawing.Point(243, 107)
        Me.TriggerFrame.Name = "TriggerFrame"
        Me.TriggerFrame.Size = New System.Drawing.Size(200, 283)
        Me.TriggerFrame.TabIndex = 6
        Me.TriggerFrame.TabStop = False
        Me.TriggerFrame.Text = "Trigger Input  "
        '
        'sensitivityLabel
        '
        Me.sensitivityLabel.AutoSize = True
        Me.sensitivityLabel.Location = New System.Drawing.Point(152, 129)
        Me.sensitivityLabel.Name = "sensitivityLabel"
        Me.sensitivityLabel.Size = New System.Drawing.Size(39, 13)
        Me.sensitivityLabel.TabIndex = 10
        Me.sensitivityLabel.Text = "Label4"
        '
        'sensitivityCombo
        '
        Me.sensitivityCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.sensitivityCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.sensitivityCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.sensitivityCombo.FormattingEnabled = True
        Me.sensitivityCombo.Location = New System.Drawing.Point(25, 126)
        Me.sensitivityCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.sensitivityCombo.Name = "sensitivityCombo"
        Me.sensitivityCombo.Size = New System.Drawing.Size(121, 21)
        Me.sensitivityCombo.TabIndex = 8
        '
        'triggerLabel
        '
        Me.triggerLabel.AutoSize = True
        Me.triggerLabel.Location = New System.Drawing.Point(49, 247)
        Me.triggerLabel.Name = "triggerLabel"
        Me.triggerLabel.Size = New System.Drawing.Size(39, 13)
        Me.triggerLabel.TabIndex = 7
        Me.triggerLabel.Text = "Label4"
        '
        'TriggerFilterCombo
        '
        Me.TriggerFilterCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TriggerFilterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggerFilterCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TriggerFilterCombo.FormattingEnabled = True
        Me.TriggerFilterCombo.Location = New System.Drawing.Point(48, 219)
        Me.TriggerFilterCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TriggerFilterCombo.Name = "TriggerFilterCombo"
        Me.TriggerFilterCombo.Size = New System.Drawing.Size(121, 21)
        Me.TriggerFilterCombo.TabIndex = 6
        '
        'TriggerPeakCheck
        '
        Me.TriggerPeakCheck.AutoSize = True
        Me.TriggerPeakCheck.Location = New System.Drawing.Point(36, 176)
        Me.TriggerPeakCheck.Name = "TriggerPeakCheck"
        Me.TriggerPeakCheck.Size = New System.Drawing.Size(87, 17)
        Me.TriggerPeakCheck.TabIndex = 5
        Me.TriggerPeakCheck.Text = "CheckBox21"
        Me.TriggerPeakCheck.UseVisualStyleBackColor = True
        '
        'TriggerPolarityCheck
        '
        Me.TriggerPolarityCheck.AutoSize = True
        Me.TriggerPolarityCheck.Location = New System.Drawing.Point(36, 153)
        Me.TriggerPolarityCheck.Name = "TriggerPolarityCheck"
        Me.TriggerPolarityCheck.Size = New System.Drawing.Size(87, 17)
        Me.TriggerPolarityCheck.TabIndex = 4
        Me.TriggerPolarityCheck.Text = "CheckBox21"
        Me.TriggerPolarityCheck.UseVisualStyleBackColor = True
        '
        'TriggerSensorCombo
        '
        Me.TriggerSensorCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TriggerSensorCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggerSensorCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TriggerSensorCombo.FormattingEnabled = True
        Me.TriggerSensorCombo.Location = New System.Drawing.Point(49, 90)
        Me.TriggerSensorCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TriggerSensorCombo.Name = "TriggerSensorCombo"
        Me.TriggerSensorCombo.Size = New System.Drawing.Size(121, 21)
        Me.TriggerSensorCombo.TabIndex = 1
        '
        'TriggerTypeCombo
        '
        Me.TriggerTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TriggerTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggerTypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TriggerTypeCombo.FormattingEnabled = True
        Me.TriggerTypeCombo.Location = New System.Drawing.Point(48, 47)
        Me.TriggerTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TriggerTypeCombo.Name = "TriggerTypeCombo"
        Me.TriggerTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.TriggerTypeCombo.TabIndex = 0
        '
        'LoadControlFrame
        '
        Me.LoadControlFrame.BorderColor = System.Drawing.Color.Black
        Me.LoadControlFrame.Controls.Add(Me.LoadControlCombo)
        Me.LoadControlFrame.Location = New System.Drawing.Point(223, 23)
        Me.LoadControlFrame.Name = "LoadControlFrame"
        Me.LoadControlFrame.Size = New System.Drawing.Size(157, 64)
        Me.LoadControlFrame.TabIndex = 4
        Me.LoadControlFrame.TabStop = False
        Me.LoadControlFrame.Text = "Load Control "
        '
        'LoadControlCombo
        '
        Me.LoadControlCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LoadControlCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LoadControlCombo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.LoadControlCombo.FormattingEnabled = True
        Me.LoadControlCombo.Location = New System.Drawing.Point(20, 32)
        Me.LoadControlCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.LoadControlCombo.Name = "LoadControlCombo"
        Me.LoadControlCombo.Size = New System.Drawing.Size(121, 24)
        Me.LoadControlCombo.TabIndex = 0
        '
        'CylinderFrame
        '
        Me.CylinderFrame.BorderColor = System.Drawing.Color.Black
        Me.CylinderFrame.Controls.Add(Me.CylinderCombo)
        Me.CylinderFrame.Location = New System.Drawing.Point(29, 97)
        Me.CylinderFrame.Name = "CylinderFrame"
        Me.CylinderFrame.Size = New System.Drawing.Size(159, 89)
        Me.CylinderFrame.TabIndex = 3
        Me.CylinderFrame.TabStop = False
        Me.CylinderFrame.Text = "Cylinders "
        '
        'CylinderCombo
        '
        Me.CylinderCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CylinderCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CylinderCombo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.CylinderCombo.FormattingEnabled = True
        Me.CylinderCombo.Location = New System.Drawing.Point(27, 36)
        Me.CylinderCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.CylinderCombo.Name = "CylinderCombo"
        Me.CylinderCombo.Size = New System.Drawing.Size(121, 24)
        Me.CylinderCombo.TabIndex = 0
        '
        'SetupTabControl
        '
        Me.SetupTabControl.Controls.Add(Me.EngineTab)
        Me.SetupTabControl.Controls.Add(Me.FuelTab)
        Me.SetupTabControl.Controls.Add(Me.IgnitionTab)
        Me.SetupTabControl.Controls.Add(Me.EnableTab)
        Me.SetupTabControl.Controls.Add(Me.tdcTab)
        Me.SetupTabControl.Controls.Add(Me.RevLimitTab)
        Me.SetupTabControl.Location = New System.Drawing.Point(40, 12)
        Me.SetupTabControl.Name = "SetupTabControl"
        Me.SetupTabControl.SelectedIndex = 0
        Me.SetupTabControl.Size = New System.Drawing.Size(821, 446)
        Me.SetupTabControl.TabIndex = 0
        '
        'EnableTab
        '
        Me.EnableTab.Location = New System.Drawing.Point(4, 22)
        Me.EnableTab.Name = "EnableTab"
        Me.EnableTab.Padding = New System.Windows.Forms.Padding(3)
        Me.EnableTab.Size = New System.Drawing.Size(813, 420)
        Me.EnableTab.TabIndex = 6
        Me.EnableTab.Text = "Enables"
        Me.EnableTab.UseVisualStyleBackColor = True
        '
        'tdcTab
        '
        Me.tdcTab.Controls.Add(Me.tdcFrame)
        Me.tdcTab.Location = New System.Drawing.Point(4, 22)
        Me.tdcTab.Name = "tdcTab"
        Me.tdcTab.Padding = New System.Windows.Forms.Padding(3)
        Me.tdcTab.Size = New System.Drawing.Size(813, 420)
        Me.tdcTab.TabIndex = 5
        Me.tdcTab.Text = "Define TDC"
        Me.tdcTab.UseVisualStyleBackColor = True
        '
        'tdcFrame
        '
        Me.tdcFrame.BorderColor = System.Drawing.Color.Black
        Me.tdcFrame.Location = New System.Drawing.Point(38, 41)
        Me.tdcFrame.Name = "tdcFrame"
        Me.tdcFrame.Size = New System.Drawing.Size(573, 270)
        Me.tdcFrame.TabIndex = 0
        Me.tdcFrame.TabStop = False
        Me.tdcFrame.Text = "Define TDC"
        '
        'CheckBox21
        '
        Me.CheckBox21.AutoSize = True
        Me.CheckBox21.Location = New System.Drawing.Point(10, 202)
        Me.CheckBox21.Name = "CheckBox21"
        Me.CheckBox21.Size = New System.Drawing.Size(87, 17)
        Me.CheckBox21.TabIndex = 8
        Me.CheckBox21.Text = "CheckBox21"
        Me.CheckBox21.UseVisualStyleBackColor = True
        '
        'CheckBox20
        '
        Me.CheckBox20.AutoSize = True
        Me.CheckBox20.Location = New System.Drawing.Point(6, 180)
        Me.CheckBox20.Name = "CheckBox20"
        Me.CheckBox20.Size = New System.Drawing.Size(87, 17)
        Me.CheckBox20.TabIndex = 7
        Me.CheckBox20.Text = "CheckBox20"
        Me.CheckBox20.UseVisualStyleBackColor = True
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Location = New System.Drawing.Point(6, 157)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox7.TabIndex = 6
        Me.CheckBox7.Text = "CheckBox7"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Location = New System.Drawing.Point(6, 134)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox6.TabIndex = 5
        Me.CheckBox6.Text = "CheckBox6"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(6, 111)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox5.TabIndex = 4
        Me.CheckBox5.Text = "CheckBox5"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(6, 88)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox4.TabIndex = 3
        Me.CheckBox4.Text = "CheckBox4"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(6, 65)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox3.TabIndex = 2
        Me.CheckBox3.Text = "CheckBox3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(6, 42)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox2.TabIndex = 1
        Me.CheckBox2.Text = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(6, 19)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'MyComboBox1
        '
        Me.MyComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.MyComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MyComboBox1.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.MyComboBox1.FormattingEnabled = True
        Me.MyComboBox1.Location = New System.Drawing.Point(43, 37)
        Me.MyComboBox1.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.MyComboBox1.Name = "MyComboBox1"
        Me.MyComboBox1.Size = New System.Drawing.Size(121, 24)
        Me.MyComboBox1.TabIndex = 3
        '
        'MyComboBox2
        '
        Me.MyComboBox2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.MyComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MyComboBox2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.MyComboBox2.FormattingEnabled = True
        Me.MyComboBox2.Location = New System.Drawing.Point(42, 44)
        Me.MyComboBox2.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.MyComboBox2.Name = "MyComboBox2"
        Me.MyComboBox2.Size = New System.Drawing.Size(121, 21)
        Me.MyComboBox2.TabIndex = 0
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(983, 470)
        Me.Controls.Add(Me.SetupTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmSetup"
        Me.RevLimitTab.ResumeLayout(False)
        Me.BoostRevLimitFrame.ResumeLayout(False)
        Me.BoostRevLimitFrame.PerformLayout()
        Me.SecondaryRevLimitFrame.ResumeLayout(False)
        Me.SecondaryRevLimitFrame.PerformLayout()
        Me.PrimaryRevLimitFrame.ResumeLayout(False)
        Me.PrimaryRevLimitFrame.PerformLayout()
        Me.IgnitionTab.ResumeLayout(False)
        Me.IgnRangeFrame.ResumeLayout(False)
        Me.IgnRangeFrame.PerformLayout()
        Me.ChargeTimeFrame.ResumeLayout(False)
        Me.ChargeTimeFrame.PerformLayout()
        Me.IgnitionTypeFrame.ResumeLayout(False)
        Me.IgnitionTypeFrame.PerformLayout()
        Me.FuelTab.ResumeLayout(False)
        Me.primeFrame.ResumeLayout(False)
        Me.primeFrame.PerformLayout()
        Me.everyOtherFrame.ResumeLayout(False)
        Me.everyOtherFrame.PerformLayout()
        Me.stagedFrame.ResumeLayout(False)
        Me.stagedFrame.PerformLayout()
        Me.FloodFrame.ResumeLayout(False)
        Me.FloodFrame.PerformLayout()
        Me.PeakAndHoldFrame.ResumeLayout(False)
        Me.PeakAndHoldFrame.PerformLayout()
        Me.FuelAngleFrame.ResumeLayout(False)
        Me.FuelAngleFrame.PerformLayout()
        Me.MinOpenTimeFrame.ResumeLayout(False)
        Me.MinOpenTimeFrame.PerformLayout()
        Me.OpenTimeFrame.ResumeLayout(False)
        Me.InjectionTypeFrame.ResumeLayout(False)
        Me.EngineTab.ResumeLayout(False)
        Me.modelFrame.ResumeLayout(False)
        Me.modelFrame.PerformLayout()
        Me.TypeFrame.ResumeLayout(False)
        Me.tachFrame.ResumeLayout(False)
        Me.tachFrame.PerformLayout()
        Me.CrankFrame.ResumeLayout(False)
        Me.CrankFrame.PerformLayout()
        Me.SyncFrame.ResumeLayout(False)
        Me.SyncFrame.PerformLayout()
        Me.TriggerFrame.ResumeLayout(False)
        Me.TriggerFrame.PerformLayout()
        Me.LoadControlFrame.ResumeLayout(False)
        Me.CylinderFrame.ResumeLayout(False)
        Me.SetupTabControl.ResumeLayout(False)
        Me.tdcTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
