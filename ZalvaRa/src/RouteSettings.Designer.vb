<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RouteSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtFuel = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFixed = New System.Windows.Forms.TextBox()
        Me.cmbResultOut = New System.Windows.Forms.ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numStreets = New System.Windows.Forms.NumericUpDown()
        Me.numArterialRoads = New System.Windows.Forms.NumericUpDown()
        Me.numOtherHighway = New System.Windows.Forms.NumericUpDown()
        Me.numLimitedAccess = New System.Windows.Forms.NumericUpDown()
        Me.numInterstateHighway = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblFull = New System.Windows.Forms.Label()
        Me.lblEmpty = New System.Windows.Forms.Label()
        Me.sldFuelWarn = New System.Windows.Forms.HScrollBar()
        Me.sldFuel = New System.Windows.Forms.HScrollBar()
        Me.lblFuelWarn = New System.Windows.Forms.Label()
        Me.lblFuel = New System.Windows.Forms.Label()
        Me.cmbFuelType = New System.Windows.Forms.ComboBox()
        Me.txtTankCapacity = New System.Windows.Forms.TextBox()
        Me.lblTank = New System.Windows.Forms.Label()
        Me.chkRefuel = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtHighway = New System.Windows.Forms.TextBox()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbFuel = New System.Windows.Forms.ComboBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbCost = New System.Windows.Forms.ComboBox()
        Me.optFixed = New System.Windows.Forms.RadioButton()
        Me.optFuel = New System.Windows.Forms.RadioButton()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.SliderTR = New System.Windows.Forms.HScrollBar()
        Me.SliderAR = New System.Windows.Forms.HScrollBar()
        Me.SliderOH = New System.Windows.Forms.HScrollBar()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.SliderILA = New System.Windows.Forms.HScrollBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.numStopTime = New System.Windows.Forms.NumericUpDown()
        Me.dtStopAfter = New System.Windows.Forms.DateTimePicker()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.dtStopWait = New System.Windows.Forms.DateTimePicker()
        Me.chkWait = New System.Windows.Forms.CheckBox()
        Me.chkStop = New System.Windows.Forms.CheckBox()
        Me.grpDrivingDay = New System.Windows.Forms.GroupBox()
        Me.cmbFlex = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.DTEnd = New System.Windows.Forms.DateTimePicker()
        Me.DTStart = New System.Windows.Forms.DateTimePicker()
        Me.chkRouteOptimize = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkWayPointList = New System.Windows.Forms.CheckBox()
        Me.chkSummaryMap = New System.Windows.Forms.CheckBox()
        Me.txtRestart = New System.Windows.Forms.TextBox()
        Me.cmbMapPoint = New System.Windows.Forms.ComboBox()
        Me.lblMapPoint = New System.Windows.Forms.Label()
        Me.chkMPRestart = New System.Windows.Forms.CheckBox()
        Me.chkActivateMP = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.numStreets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numArterialRoads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numOtherHighway, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLimitedAccess, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numInterstateHighway, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.numStopTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDrivingDay.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(518, 12)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(119, 35)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(518, 56)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(119, 35)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtFuel
        '
        Me.txtFuel.Location = New System.Drawing.Point(85, 84)
        Me.txtFuel.Name = "txtFuel"
        Me.txtFuel.Size = New System.Drawing.Size(99, 20)
        Me.txtFuel.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(518, 298)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 31)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Direction and WayPoint Output"
        '
        'txtFixed
        '
        Me.txtFixed.Location = New System.Drawing.Point(85, 193)
        Me.txtFixed.Name = "txtFixed"
        Me.txtFixed.Size = New System.Drawing.Size(99, 20)
        Me.txtFixed.TabIndex = 7
        '
        'cmbResultOut
        '
        Me.cmbResultOut.FormattingEnabled = True
        Me.cmbResultOut.Location = New System.Drawing.Point(518, 332)
        Me.cmbResultOut.Name = "cmbResultOut"
        Me.cmbResultOut.Size = New System.Drawing.Size(119, 21)
        Me.cmbResultOut.TabIndex = 9
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.ItemSize = New System.Drawing.Size(92, 18)
        Me.TabControl1.Location = New System.Drawing.Point(26, 57)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(467, 302)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 11
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.numStreets)
        Me.TabPage1.Controls.Add(Me.numArterialRoads)
        Me.TabPage1.Controls.Add(Me.numOtherHighway)
        Me.TabPage1.Controls.Add(Me.numLimitedAccess)
        Me.TabPage1.Controls.Add(Me.numInterstateHighway)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(459, 276)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Driving Speeds"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(284, 85)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(72, 30)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Reset"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(281, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(160, 31)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "Enter your driving speeds in miles per hour"
        '
        'numStreets
        '
        Me.numStreets.Location = New System.Drawing.Point(188, 169)
        Me.numStreets.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numStreets.Name = "numStreets"
        Me.numStreets.Size = New System.Drawing.Size(70, 20)
        Me.numStreets.TabIndex = 10
        Me.numStreets.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'numArterialRoads
        '
        Me.numArterialRoads.Location = New System.Drawing.Point(188, 132)
        Me.numArterialRoads.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numArterialRoads.Name = "numArterialRoads"
        Me.numArterialRoads.Size = New System.Drawing.Size(70, 20)
        Me.numArterialRoads.TabIndex = 9
        Me.numArterialRoads.Value = New Decimal(New Integer() {35, 0, 0, 0})
        '
        'numOtherHighway
        '
        Me.numOtherHighway.Location = New System.Drawing.Point(188, 94)
        Me.numOtherHighway.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numOtherHighway.Name = "numOtherHighway"
        Me.numOtherHighway.Size = New System.Drawing.Size(70, 20)
        Me.numOtherHighway.TabIndex = 8
        Me.numOtherHighway.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'numLimitedAccess
        '
        Me.numLimitedAccess.Location = New System.Drawing.Point(188, 59)
        Me.numLimitedAccess.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numLimitedAccess.Name = "numLimitedAccess"
        Me.numLimitedAccess.Size = New System.Drawing.Size(70, 20)
        Me.numLimitedAccess.TabIndex = 7
        Me.numLimitedAccess.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'numInterstateHighway
        '
        Me.numInterstateHighway.Location = New System.Drawing.Point(188, 25)
        Me.numInterstateHighway.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numInterstateHighway.Name = "numInterstateHighway"
        Me.numInterstateHighway.Size = New System.Drawing.Size(70, 20)
        Me.numInterstateHighway.TabIndex = 6
        Me.numInterstateHighway.Value = New Decimal(New Integer() {65, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(39, 175)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 13)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Streets"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(39, 138)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Arterial Roads"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(39, 102)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Other Highways"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(39, 65)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(127, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Limited-Access Highways"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(39, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Interstate Highways"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblFull)
        Me.TabPage2.Controls.Add(Me.lblEmpty)
        Me.TabPage2.Controls.Add(Me.sldFuelWarn)
        Me.TabPage2.Controls.Add(Me.sldFuel)
        Me.TabPage2.Controls.Add(Me.lblFuelWarn)
        Me.TabPage2.Controls.Add(Me.lblFuel)
        Me.TabPage2.Controls.Add(Me.cmbFuelType)
        Me.TabPage2.Controls.Add(Me.txtTankCapacity)
        Me.TabPage2.Controls.Add(Me.lblTank)
        Me.TabPage2.Controls.Add(Me.chkRefuel)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.txtHighway)
        Me.TabPage2.Controls.Add(Me.txtCity)
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.cmbFuel)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(459, 276)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Fuel"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblFull
        '
        Me.lblFull.AutoSize = True
        Me.lblFull.Enabled = False
        Me.lblFull.Location = New System.Drawing.Point(429, 205)
        Me.lblFull.Name = "lblFull"
        Me.lblFull.Size = New System.Drawing.Size(23, 13)
        Me.lblFull.TabIndex = 25
        Me.lblFull.Text = "Full"
        '
        'lblEmpty
        '
        Me.lblEmpty.AutoSize = True
        Me.lblEmpty.Enabled = False
        Me.lblEmpty.Location = New System.Drawing.Point(149, 206)
        Me.lblEmpty.Name = "lblEmpty"
        Me.lblEmpty.Size = New System.Drawing.Size(36, 13)
        Me.lblEmpty.TabIndex = 24
        Me.lblEmpty.Text = "Empty"
        '
        'sldFuelWarn
        '
        Me.sldFuelWarn.Enabled = False
        Me.sldFuelWarn.LargeChange = 5
        Me.sldFuelWarn.Location = New System.Drawing.Point(182, 225)
        Me.sldFuelWarn.Name = "sldFuelWarn"
        Me.sldFuelWarn.Size = New System.Drawing.Size(250, 15)
        Me.sldFuelWarn.TabIndex = 23
        Me.sldFuelWarn.Value = 30
        '
        'sldFuel
        '
        Me.sldFuel.Enabled = False
        Me.sldFuel.LargeChange = 5
        Me.sldFuel.Location = New System.Drawing.Point(182, 186)
        Me.sldFuel.Name = "sldFuel"
        Me.sldFuel.Size = New System.Drawing.Size(250, 15)
        Me.sldFuel.TabIndex = 22
        Me.sldFuel.Value = 100
        '
        'lblFuelWarn
        '
        Me.lblFuelWarn.AutoSize = True
        Me.lblFuelWarn.Enabled = False
        Me.lblFuelWarn.Location = New System.Drawing.Point(12, 225)
        Me.lblFuelWarn.Name = "lblFuelWarn"
        Me.lblFuelWarn.Size = New System.Drawing.Size(130, 13)
        Me.lblFuelWarn.TabIndex = 21
        Me.lblFuelWarn.Text = "Warn when tank reaches:"
        '
        'lblFuel
        '
        Me.lblFuel.AutoSize = True
        Me.lblFuel.Enabled = False
        Me.lblFuel.Location = New System.Drawing.Point(12, 185)
        Me.lblFuel.Name = "lblFuel"
        Me.lblFuel.Size = New System.Drawing.Size(125, 13)
        Me.lblFuel.TabIndex = 20
        Me.lblFuel.Text = "Route starts with tank at:"
        '
        'cmbFuelType
        '
        Me.cmbFuelType.Enabled = False
        Me.cmbFuelType.FormattingEnabled = True
        Me.cmbFuelType.Location = New System.Drawing.Point(231, 140)
        Me.cmbFuelType.Name = "cmbFuelType"
        Me.cmbFuelType.Size = New System.Drawing.Size(201, 21)
        Me.cmbFuelType.TabIndex = 19
        '
        'txtTankCapacity
        '
        Me.txtTankCapacity.Enabled = False
        Me.txtTankCapacity.Location = New System.Drawing.Point(74, 141)
        Me.txtTankCapacity.Name = "txtTankCapacity"
        Me.txtTankCapacity.Size = New System.Drawing.Size(103, 20)
        Me.txtTankCapacity.TabIndex = 18
        '
        'lblTank
        '
        Me.lblTank.Enabled = False
        Me.lblTank.Location = New System.Drawing.Point(12, 141)
        Me.lblTank.Name = "lblTank"
        Me.lblTank.Size = New System.Drawing.Size(56, 29)
        Me.lblTank.TabIndex = 17
        Me.lblTank.Text = "Tank Capacity"
        '
        'chkRefuel
        '
        Me.chkRefuel.AutoSize = True
        Me.chkRefuel.Location = New System.Drawing.Point(15, 98)
        Me.chkRefuel.Name = "chkRefuel"
        Me.chkRefuel.Size = New System.Drawing.Size(223, 17)
        Me.chkRefuel.TabIndex = 16
        Me.chkRefuel.Text = "Include refuel warning in driving directions"
        Me.chkRefuel.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(228, 63)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(103, 13)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "miles per U.S. gallon"
        '
        'txtHighway
        '
        Me.txtHighway.Location = New System.Drawing.Point(74, 60)
        Me.txtHighway.Name = "txtHighway"
        Me.txtHighway.Size = New System.Drawing.Size(103, 20)
        Me.txtHighway.TabIndex = 14
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(74, 23)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(103, 20)
        Me.txtCity.TabIndex = 13
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 67)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(48, 13)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Highway"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(24, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "City"
        '
        'cmbFuel
        '
        Me.cmbFuel.FormattingEnabled = True
        Me.cmbFuel.Location = New System.Drawing.Point(231, 23)
        Me.cmbFuel.Name = "cmbFuel"
        Me.cmbFuel.Size = New System.Drawing.Size(201, 21)
        Me.cmbFuel.TabIndex = 10
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.cmbCost)
        Me.TabPage3.Controls.Add(Me.optFixed)
        Me.TabPage3.Controls.Add(Me.optFuel)
        Me.TabPage3.Controls.Add(Me.txtFixed)
        Me.TabPage3.Controls.Add(Me.txtFuel)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(459, 276)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Driving Cost"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(232, 195)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "$ per Mile"
        '
        'cmbCost
        '
        Me.cmbCost.FormattingEnabled = True
        Me.cmbCost.Location = New System.Drawing.Point(235, 83)
        Me.cmbCost.Name = "cmbCost"
        Me.cmbCost.Size = New System.Drawing.Size(190, 21)
        Me.cmbCost.TabIndex = 13
        '
        'optFixed
        '
        Me.optFixed.AutoSize = True
        Me.optFixed.Location = New System.Drawing.Point(25, 157)
        Me.optFixed.Name = "optFixed"
        Me.optFixed.Size = New System.Drawing.Size(231, 17)
        Me.optFixed.TabIndex = 12
        Me.optFixed.TabStop = True
        Me.optFixed.Text = "Calculate Driving Cost Based on Fixed Rate"
        Me.optFixed.UseVisualStyleBackColor = True
        '
        'optFuel
        '
        Me.optFuel.AutoSize = True
        Me.optFuel.Location = New System.Drawing.Point(25, 46)
        Me.optFuel.Name = "optFuel"
        Me.optFuel.Size = New System.Drawing.Size(227, 17)
        Me.optFuel.TabIndex = 11
        Me.optFuel.TabStop = True
        Me.optFuel.Text = "Calculate Driving Cost Based on Fuel Price"
        Me.optFuel.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label27)
        Me.TabPage4.Controls.Add(Me.Label26)
        Me.TabPage4.Controls.Add(Me.Button2)
        Me.TabPage4.Controls.Add(Me.Label22)
        Me.TabPage4.Controls.Add(Me.Label21)
        Me.TabPage4.Controls.Add(Me.Label20)
        Me.TabPage4.Controls.Add(Me.Label19)
        Me.TabPage4.Controls.Add(Me.SliderTR)
        Me.TabPage4.Controls.Add(Me.SliderAR)
        Me.TabPage4.Controls.Add(Me.SliderOH)
        Me.TabPage4.Controls.Add(Me.Label18)
        Me.TabPage4.Controls.Add(Me.SliderILA)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(459, 276)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Road Types"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(262, 45)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(27, 13)
        Me.Label27.TabIndex = 34
        Me.Label27.Text = "Like"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(13, 45)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(38, 13)
        Me.Label26.TabIndex = 33
        Me.Label26.Text = "Dislike"
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(372, 20)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(72, 30)
        Me.Button2.TabIndex = 32
        Me.Button2.Text = "Reset"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(301, 182)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(58, 13)
        Me.Label22.TabIndex = 31
        Me.Label22.Text = "Toll Roads"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(301, 142)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(73, 13)
        Me.Label21.TabIndex = 30
        Me.Label21.Text = "Arterial Roads"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(301, 69)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(144, 13)
        Me.Label20.TabIndex = 29
        Me.Label20.Text = "Interstate and Limted Access"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(301, 103)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(82, 13)
        Me.Label19.TabIndex = 28
        Me.Label19.Text = "Other Highways"
        '
        'SliderTR
        '
        Me.SliderTR.LargeChange = 5
        Me.SliderTR.Location = New System.Drawing.Point(25, 180)
        Me.SliderTR.Name = "SliderTR"
        Me.SliderTR.Size = New System.Drawing.Size(250, 15)
        Me.SliderTR.TabIndex = 27
        Me.SliderTR.Value = 50
        '
        'SliderAR
        '
        Me.SliderAR.LargeChange = 5
        Me.SliderAR.Location = New System.Drawing.Point(25, 142)
        Me.SliderAR.Name = "SliderAR"
        Me.SliderAR.Size = New System.Drawing.Size(250, 15)
        Me.SliderAR.TabIndex = 26
        Me.SliderAR.Value = 50
        '
        'SliderOH
        '
        Me.SliderOH.LargeChange = 5
        Me.SliderOH.Location = New System.Drawing.Point(25, 103)
        Me.SliderOH.Name = "SliderOH"
        Me.SliderOH.Size = New System.Drawing.Size(250, 15)
        Me.SliderOH.TabIndex = 25
        Me.SliderOH.Value = 50
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ForeColor = System.Drawing.Color.Red
        Me.Label18.Location = New System.Drawing.Point(32, 233)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(344, 13)
        Me.Label18.TabIndex = 24
        Me.Label18.Text = "Settings only affect preferred routes and may increase calculation times."
        '
        'SliderILA
        '
        Me.SliderILA.LargeChange = 5
        Me.SliderILA.Location = New System.Drawing.Point(25, 67)
        Me.SliderILA.Name = "SliderILA"
        Me.SliderILA.Size = New System.Drawing.Size(250, 15)
        Me.SliderILA.TabIndex = 23
        Me.SliderILA.Value = 50
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(344, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Please enter your road type preferences by adjusting the sliders below.  "
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.GroupBox3)
        Me.TabPage5.Controls.Add(Me.grpDrivingDay)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(459, 276)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Schedule"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label29)
        Me.GroupBox3.Controls.Add(Me.numStopTime)
        Me.GroupBox3.Controls.Add(Me.dtStopAfter)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.dtStopWait)
        Me.GroupBox3.Controls.Add(Me.chkWait)
        Me.GroupBox3.Controls.Add(Me.chkStop)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(38, 167)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(382, 89)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Stops"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(166, 26)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(101, 13)
        Me.Label29.TabIndex = 8
        Me.Label29.Text = "minutes after driving"
        '
        'numStopTime
        '
        Me.numStopTime.Enabled = False
        Me.numStopTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numStopTime.Location = New System.Drawing.Point(92, 21)
        Me.numStopTime.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numStopTime.Name = "numStopTime"
        Me.numStopTime.Size = New System.Drawing.Size(70, 20)
        Me.numStopTime.TabIndex = 7
        Me.numStopTime.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'dtStopAfter
        '
        Me.dtStopAfter.CustomFormat = "H'h 'm'm"
        Me.dtStopAfter.Enabled = False
        Me.dtStopAfter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtStopAfter.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtStopAfter.Location = New System.Drawing.Point(275, 22)
        Me.dtStopAfter.Name = "dtStopAfter"
        Me.dtStopAfter.ShowUpDown = True
        Me.dtStopAfter.Size = New System.Drawing.Size(93, 20)
        Me.dtStopAfter.TabIndex = 6
        Me.dtStopAfter.Value = New Date(2014, 3, 20, 4, 0, 0, 0)
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(193, 60)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(66, 13)
        Me.Label28.TabIndex = 5
        Me.Label28.Text = "at each stop"
        '
        'dtStopWait
        '
        Me.dtStopWait.CustomFormat = "H'h 'm'm"
        Me.dtStopWait.Enabled = False
        Me.dtStopWait.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtStopWait.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtStopWait.Location = New System.Drawing.Point(92, 54)
        Me.dtStopWait.Name = "dtStopWait"
        Me.dtStopWait.ShowUpDown = True
        Me.dtStopWait.Size = New System.Drawing.Size(93, 20)
        Me.dtStopWait.TabIndex = 4
        Me.dtStopWait.Value = New Date(2014, 3, 20, 0, 15, 0, 0)
        '
        'chkWait
        '
        Me.chkWait.AutoSize = True
        Me.chkWait.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWait.Location = New System.Drawing.Point(20, 57)
        Me.chkWait.Name = "chkWait"
        Me.chkWait.Size = New System.Drawing.Size(63, 17)
        Me.chkWait.TabIndex = 3
        Me.chkWait.Text = "Wait for"
        Me.chkWait.UseVisualStyleBackColor = True
        '
        'chkStop
        '
        Me.chkStop.AutoSize = True
        Me.chkStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStop.Location = New System.Drawing.Point(20, 22)
        Me.chkStop.Name = "chkStop"
        Me.chkStop.Size = New System.Drawing.Size(63, 17)
        Me.chkStop.TabIndex = 2
        Me.chkStop.Text = "Stop for"
        Me.chkStop.UseVisualStyleBackColor = True
        '
        'grpDrivingDay
        '
        Me.grpDrivingDay.Controls.Add(Me.cmbFlex)
        Me.grpDrivingDay.Controls.Add(Me.Label25)
        Me.grpDrivingDay.Controls.Add(Me.Label24)
        Me.grpDrivingDay.Controls.Add(Me.Label23)
        Me.grpDrivingDay.Controls.Add(Me.DTEnd)
        Me.grpDrivingDay.Controls.Add(Me.DTStart)
        Me.grpDrivingDay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDrivingDay.Location = New System.Drawing.Point(38, 26)
        Me.grpDrivingDay.Name = "grpDrivingDay"
        Me.grpDrivingDay.Size = New System.Drawing.Size(382, 135)
        Me.grpDrivingDay.TabIndex = 0
        Me.grpDrivingDay.TabStop = False
        Me.grpDrivingDay.Text = "Average Driving Day"
        '
        'cmbFlex
        '
        Me.cmbFlex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFlex.FormattingEnabled = True
        Me.cmbFlex.Location = New System.Drawing.Point(196, 89)
        Me.cmbFlex.Name = "cmbFlex"
        Me.cmbFlex.Size = New System.Drawing.Size(149, 21)
        Me.cmbFlex.TabIndex = 10
        Me.cmbFlex.Text = "1/4 hour"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(76, 95)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(51, 13)
        Me.Label25.TabIndex = 4
        Me.Label25.Text = "Flexibility:"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(75, 64)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(78, 13)
        Me.Label24.TabIndex = 3
        Me.Label24.Text = "End Driving At:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(75, 34)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(81, 13)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Start Driving At:"
        '
        'DTEnd
        '
        Me.DTEnd.CustomFormat = "h':'mm' 'tt"
        Me.DTEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTEnd.Location = New System.Drawing.Point(196, 58)
        Me.DTEnd.Name = "DTEnd"
        Me.DTEnd.ShowUpDown = True
        Me.DTEnd.Size = New System.Drawing.Size(80, 20)
        Me.DTEnd.TabIndex = 1
        Me.DTEnd.Value = New Date(2014, 3, 18, 17, 0, 0, 0)
        '
        'DTStart
        '
        Me.DTStart.CustomFormat = "h':'mm' 'tt"
        Me.DTStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTStart.Location = New System.Drawing.Point(196, 29)
        Me.DTStart.Name = "DTStart"
        Me.DTStart.ShowUpDown = True
        Me.DTStart.Size = New System.Drawing.Size(80, 20)
        Me.DTStart.TabIndex = 0
        Me.DTStart.Value = New Date(2014, 3, 18, 9, 0, 0, 0)
        '
        'chkRouteOptimize
        '
        Me.chkRouteOptimize.Location = New System.Drawing.Point(538, 149)
        Me.chkRouteOptimize.Name = "chkRouteOptimize"
        Me.chkRouteOptimize.Size = New System.Drawing.Size(114, 37)
        Me.chkRouteOptimize.TabIndex = 0
        Me.chkRouteOptimize.Text = "Optimize Routes (4 or More Stops)"
        Me.chkRouteOptimize.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkWayPointList)
        Me.GroupBox1.Controls.Add(Me.chkSummaryMap)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(523, 195)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(113, 97)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Trip Summary"
        '
        'chkWayPointList
        '
        Me.chkWayPointList.AutoSize = True
        Me.chkWayPointList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWayPointList.Location = New System.Drawing.Point(15, 62)
        Me.chkWayPointList.Name = "chkWayPointList"
        Me.chkWayPointList.Size = New System.Drawing.Size(91, 17)
        Me.chkWayPointList.TabIndex = 1
        Me.chkWayPointList.Text = "WayPoint List"
        Me.chkWayPointList.UseVisualStyleBackColor = True
        '
        'chkSummaryMap
        '
        Me.chkSummaryMap.AutoSize = True
        Me.chkSummaryMap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSummaryMap.Location = New System.Drawing.Point(15, 28)
        Me.chkSummaryMap.Name = "chkSummaryMap"
        Me.chkSummaryMap.Size = New System.Drawing.Size(85, 17)
        Me.chkSummaryMap.TabIndex = 0
        Me.chkSummaryMap.Text = "Include Map"
        Me.chkSummaryMap.UseVisualStyleBackColor = True
        '
        'txtRestart
        '
        Me.txtRestart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRestart.Location = New System.Drawing.Point(442, 11)
        Me.txtRestart.Name = "txtRestart"
        Me.txtRestart.Size = New System.Drawing.Size(57, 20)
        Me.txtRestart.TabIndex = 16
        Me.txtRestart.Text = "5000"
        '
        'cmbMapPoint
        '
        Me.cmbMapPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMapPoint.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMapPoint.FormattingEnabled = True
        Me.cmbMapPoint.Items.AddRange(New Object() {"Default", "MapPoint North America", "MapPoint Europe"})
        Me.cmbMapPoint.Location = New System.Drawing.Point(108, 12)
        Me.cmbMapPoint.Name = "cmbMapPoint"
        Me.cmbMapPoint.Size = New System.Drawing.Size(184, 21)
        Me.cmbMapPoint.TabIndex = 15
        '
        'lblMapPoint
        '
        Me.lblMapPoint.Location = New System.Drawing.Point(9, 15)
        Me.lblMapPoint.Name = "lblMapPoint"
        Me.lblMapPoint.Size = New System.Drawing.Size(106, 13)
        Me.lblMapPoint.TabIndex = 14
        Me.lblMapPoint.Text = "MapPoint Version"
        '
        'chkMPRestart
        '
        Me.chkMPRestart.Location = New System.Drawing.Point(307, 14)
        Me.chkMPRestart.Name = "chkMPRestart"
        Me.chkMPRestart.Size = New System.Drawing.Size(155, 17)
        Me.chkMPRestart.TabIndex = 13
        Me.chkMPRestart.Text = "Restart MapPoint After"
        Me.chkMPRestart.UseVisualStyleBackColor = False
        '
        'chkActivateMP
        '
        Me.chkActivateMP.Location = New System.Drawing.Point(538, 108)
        Me.chkActivateMP.Name = "chkActivateMP"
        Me.chkActivateMP.Size = New System.Drawing.Size(114, 37)
        Me.chkActivateMP.TabIndex = 17
        Me.chkActivateMP.Text = "Activate Map Point Features"
        Me.chkActivateMP.UseVisualStyleBackColor = True
        '
        'RouteSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(651, 371)
        Me.Controls.Add(Me.chkActivateMP)
        Me.Controls.Add(Me.txtRestart)
        Me.Controls.Add(Me.cmbMapPoint)
        Me.Controls.Add(Me.lblMapPoint)
        Me.Controls.Add(Me.chkMPRestart)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.chkRouteOptimize)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmbResultOut)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RouteSettings"
        Me.Text = "Route Options"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.numStreets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numArterialRoads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numOtherHighway, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLimitedAccess, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numInterstateHighway, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.numStopTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDrivingDay.ResumeLayout(False)
        Me.grpDrivingDay.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtFuel As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFixed As System.Windows.Forms.TextBox
    Friend WithEvents cmbResultOut As System.Windows.Forms.ComboBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkRouteOptimize As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWayPointList As System.Windows.Forms.CheckBox
    Friend WithEvents chkSummaryMap As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numStreets As System.Windows.Forms.NumericUpDown
    Friend WithEvents numArterialRoads As System.Windows.Forms.NumericUpDown
    Friend WithEvents numOtherHighway As System.Windows.Forms.NumericUpDown
    Friend WithEvents numLimitedAccess As System.Windows.Forms.NumericUpDown
    Friend WithEvents numInterstateHighway As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFuelWarn As System.Windows.Forms.Label
    Friend WithEvents lblFuel As System.Windows.Forms.Label
    Friend WithEvents cmbFuelType As System.Windows.Forms.ComboBox
    Friend WithEvents txtTankCapacity As System.Windows.Forms.TextBox
    Friend WithEvents lblTank As System.Windows.Forms.Label
    Friend WithEvents chkRefuel As System.Windows.Forms.CheckBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtHighway As System.Windows.Forms.TextBox
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbFuel As System.Windows.Forms.ComboBox
    Friend WithEvents lblFull As System.Windows.Forms.Label
    Friend WithEvents lblEmpty As System.Windows.Forms.Label
    Friend WithEvents sldFuelWarn As System.Windows.Forms.HScrollBar
    Friend WithEvents sldFuel As System.Windows.Forms.HScrollBar
    Friend WithEvents cmbCost As System.Windows.Forms.ComboBox
    Friend WithEvents optFixed As System.Windows.Forms.RadioButton
    Friend WithEvents optFuel As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents SliderTR As System.Windows.Forms.HScrollBar
    Friend WithEvents SliderAR As System.Windows.Forms.HScrollBar
    Friend WithEvents SliderOH As System.Windows.Forms.HScrollBar
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents SliderILA As System.Windows.Forms.HScrollBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents grpDrivingDay As System.Windows.Forms.GroupBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents DTEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents numStopTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents dtStopAfter As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents dtStopWait As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkWait As System.Windows.Forms.CheckBox
    Friend WithEvents chkStop As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFlex As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtRestart As System.Windows.Forms.TextBox
    Friend WithEvents cmbMapPoint As System.Windows.Forms.ComboBox
    Friend WithEvents lblMapPoint As System.Windows.Forms.Label
    Friend WithEvents chkMPRestart As System.Windows.Forms.CheckBox
    Friend WithEvents chkActivateMP As System.Windows.Forms.CheckBox
End Class
