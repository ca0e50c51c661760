' Implements a settings dialog for route, fuel and cost options. The constructor fills the combo
' lists, copies the stored values from the shared UDF object into the controls, and records the
' MapPoint choice as it was on open. When OK is pressed, GetData checks the six text fields. It
' then writes every control back into UDF, quits any running instance if the MapPoint choice
' changed, saves one registry flag, notifies the add-in and closes. While the user types, each
' numeric text box is filtered on every change and normalised when it loses focus.
Imports JALRAREN.Data.Entities.ZipStream
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Values move between controls and UDF in two directions: the constructor maps UDF to controls,
''' and GetData maps them back, so any new setting needs a matching line in both places.
''' </summary>
Public Class RouteSettings

    ''' <summary>
    ''' Backing field for SelectedDataFeed; nothing in this class reads or assigns it except the
    ''' property itself.
    ''' </summary>
    Private _dataFeed As DataFeed
    ''' <summary>
    ''' Backing field for Cancelled; btnCancel_Click does not set it.
    ''' </summary>
    Private _cancelled As Boolean
    Public Property SelectedDataFeed() As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As DataFeed)
            _dataFeed = value
        End Set
    End Property
    Public Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property
    Private _FeedName As String

    Public Property FeedName() As String
        Get
            Return _FeedName
        End Get
        Set(ByVal value As String)
            _FeedName = value
        End Set
    End Property
    ''' <summary>
    ''' The dialog stays open whenever GetData exits early on a failed check, because only the end
    ''' of GetData closes it.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    ''' <summary>
    ''' Nothing is written to UDF on this path.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ActiveForm.Close()
    End Sub

    ''' <summary>
    ''' All checks run before the first write to UDF, so a rejected field leaves every stored value
    ''' untouched. Each failure shows a message, moves focus to the field and exits.
    ''' </summary>
    Private Sub GetData()
        Try

            ' Empty, non-numeric and negative restart numbers are rejected; "0" passes because the
            ' test is < 0. The check also runs when the field is disabled for some data feeds.
            If txtRestart.Text = "" Then
                MsgBox("You must enter a restart number in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtRestart.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtRestart.Text) Then
                MsgBox("You must enter a restart number in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtRestart.Focus()
                Exit Sub
            ElseIf txtRestart.Text < 0 Then
                MsgBox("You must enter a restart number > 0 in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtRestart.Focus()
                Exit Sub
            End If

            ' City MPG must be strictly positive, so "0" is rejected here by the <= 0 test.
            If txtCity.Text = "" Then
                MsgBox("You must enter the City MPG in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtCity.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtCity.Text) Then
                MsgBox("You must enter a numeric City MPG in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtCity.Focus()
                Exit Sub
            ElseIf txtCity.Text <= 0 Then
                MsgBox("You must enter a numeric City MPG > 0 in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtCity.Focus()
                Exit Sub
            End If

            If txtHighway.Text = "" Then
                MsgBox("You must enter the Highway MPG in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtHighway.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtHighway.Text) Then
                MsgBox("You must enter a numeric Highway MPG in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtHighway.Focus()
                Exit Sub
            ElseIf txtHighway.Text <= 0 Then
                MsgBox("You must enter a numeric Highway MPG > 0 in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtHighway.Focus()
                Exit Sub
            End If

            ' Tank capacity is checked even when chkRefuel is unchecked and the box is disabled.
            If txtTankCapacity.Text = "" Then
                MsgBox("You must enter the tank capacity in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtTankCapacity.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtTankCapacity.Text) Then
                MsgBox("You must enter a numeric tank capacity in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtTankCapacity.Focus()
                Exit Sub
            ElseIf txtTankCapacity.Text <= 0 Then
                MsgBox("You must enter a numeric tank capacity > 0 in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtTankCapacity.Focus()
                Exit Sub
            End If

            ' For the fixed rate and fuel cost, only negatives fail the < 0 test, so "0" or "0.00"
            ' is accepted.
            If txtFixed.Text = "" Then
                MsgBox("You must enter the Fixed Cost Rate in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtFixed.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtFixed.Text) Then
                MsgBox("You must enter a numeric Fixed Cost Rate in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtFixed.Focus()
                Exit Sub
            ElseIf txtFixed.Text < 0 Then
                MsgBox("You must enter a numeric Fixed Cost Rate > 0 in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtFixed.Focus()
                Exit Sub
            End If

            If txtFuel.Text = "" Then
                MsgBox("You must enter the Fuel Cost in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtFuel.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtFuel.Text) Then
                MsgBox("You must enter a numeric Fuel Cost in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtFuel.Focus()
                Exit Sub
            ElseIf txtFuel.Text < 0 Then
                MsgBox("You must enter a numeric Fuel Cost  > 0 in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtFuel.Focus()
                Exit Sub
            End If

            ' Unit choices are stored 1-based: the first item is stored as 1, and no selection
            ' (-1) as 0.
            UDF.CityUnits = cmbFuel.SelectedIndex + 1
            ' Uses the same 1-based scheme as CityUnits: "per Liter" is stored as 1.
            UDF.CostUnits = cmbCost.SelectedIndex + 1
            ' The text has already passed IsNumeric, so only numeric strings reach these
            ' properties.
            UDF.CityMPG = txtCity.Text
            UDF.HighwayMPG = txtHighway.Text
            UDF.CostFixedRate = txtFixed.Text
            UDF.CostFuel = txtFuel.Text
            UDF.InterstateHighway = numInterstateHighway.Value
            UDF.LimitedAccess = numLimitedAccess.Value
            UDF.OtherHighway = numOtherHighway.Value
            UDF.ArterialRoads = numArterialRoads.Value
            UDF.Streets = numStreets.Value
            ' The sliders hold whole percentages, and UDF holds fractions: a slider at 50 stores
            ' 0.5, and the constructor multiplies by 100 to restore it.
            UDF.RoadILA = SliderILA.Value / 100
            UDF.RoadOH = SliderOH.Value / 100
            UDF.RoadAR = SliderAR.Value / 100
            UDF.RoadTR = SliderTR.Value / 100
            UDF.FuelStart = sldFuel.Value / 100
            UDF.TankWarn = sldFuelWarn.Value / 100
            UDF.TankCapacity = txtTankCapacity.Text
            ' FuelType is 1-based like the other unit lists: "U.S. gallons" is stored as 2.
            UDF.FuelType = cmbFuelType.SelectedIndex + 1
            ' CostType is 0 for the fuel-cost option and 1 otherwise; the constructor maps 0 back
            ' to optFuel and any other value to optFixed.
            If optFuel.Checked Then
                UDF.CostType = 0
            Else
                UDF.CostType = 1
            End If
            ' Check boxes are stored as 1 or 0, and the constructor checks a box only when the
            ' stored value is exactly 1.
            If chkRouteOptimize.Checked Then
                UDF.RouteOptimize = 1
            Else
                UDF.RouteOptimize = 0
            End If
            If chkSummaryMap.Checked Then
                UDF.SummaryMap = 1
            Else
                UDF.SummaryMap = 0
            End If
            If chkWayPointList.Checked Then
                UDF.WayPointList = 1
            Else
                UDF.WayPointList = 0
            End If
            ' DirArray is not shifted: 0 means "Array Formula" and 1 means "Single String".
            UDF.DirArray = cmbResultOut.SelectedIndex
            UDF.MPSet = 1
            ' TimeValue keeps only the time of day from the picker. The constructor rebuilds a
            ' full date by putting today's date in front of the stored time.
            UDF.StartTime = TimeValue(DTStart.Value)
            UDF.EndTime = TimeValue(DTEnd.Value)
            ' Flexibility is stored as the visible text, such as "5 mins", not as an index, and is
            ' restored by assigning cmbFlex.Text.
            UDF.Flexibility = cmbFlex.Text
            If chkStop.Checked Then
                UDF.StopFor = 1
            Else
                UDF.StopFor = 0
            End If
            UDF.StopTime = numStopTime.Value
            UDF.StopAfter = TimeValue(dtStopAfter.Value)
            UDF.StopWait = TimeValue(dtStopWait.Value)
            If chkWait.Checked Then
                UDF.WaitFor = 1
            Else
                UDF.WaitFor = 0
            End If
            If chkRefuel.Checked Then
                UDF.FuelWarn = 1
            Else
                UDF.FuelWarn = 0
            End If
            ' Unlike the unit lists, this is the raw 0-based index; it is compared with
            ' loadedMapPoint just below.
            UDF.MapPoint = cmbMapPoint.SelectedIndex
            UDF.RestartNum = txtRestart.Text
            If chkMPRestart.Checked Then
                UDF.MPRestart = 1
            Else
                UDF.MPRestart = 0
            End If


            ' The MapPoint version picked now is compared with loadedMapPoint, the version loaded
            ' when the dialog opened. If they differ, the running instance is shut down and both
            ' references are cleared. Any later use then has to start a new instance with the new
            ' version.
            If UDF.objappMP Is Nothing = False Then
                If (loadedMapPoint) = (UDF.MapPoint) Then
                Else
                    UDF.objappMP.ActiveMap.Saved = True
                    UDF.objappMP.Quit()
                    UDF.objappMP = Nothing
                    ' The driving-profile reference is cleared together with the application
                    ' reference, so neither one outlives the instance that was quit.
                    UDF.objDrvProf = Nothing
                End If
            End If

            ' CStr stores the flag as "True" or "False", which the constructor turns back into a
            ' Boolean with CType.
            RegistryHelper.SetValue("MapPointActive", CStr(chkActivateMP.Checked))
            ' This late-bound call on the add-in runs after the registry flag is written and after
            ' any instance has been shut down.
            _addin.SetMapPointFeatures()

            Me.Close()
        Catch ex As Exception
            ' An exception part-way through the writes leaves the values assigned before it in
            ' UDF, and the dialog stays open.
            MessageBox.Show(ex.Message)
        Finally
            ' Exit Sub inside the Try still runs this Finally, so the cursor is reset on every
            ' early return as well.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when argCell resolves to an Excel range through the application object. Any
    ''' error from Range is suppressed, which leaves lObjRng as Nothing, so the function returns
    ''' False.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean

        On Error Resume Next
        Dim lObjRng As Excel.Range
        lObjRng = _objApp.Range(argCell)
        TestAddress = Not (lObjRng Is Nothing)
        On Error GoTo 0

    End Function


    ''' <summary>
    ''' Held as Object, so SetMapPointFeatures is resolved at run time.
    ''' </summary>
    Dim _addin As Object
    Dim _objApp As Excel._Application
    ''' <summary>
    ''' Snapshot of UDF.MapPoint taken at the end of the constructor; GetData compares the new
    ''' choice with it.
    ''' </summary>
    Dim loadedMapPoint As Integer

    ''' <summary>
    ''' InitializeComponent must run first so that the controls exist. Each combo list is filled
    ''' before its SelectedIndex is set, because setting an index past the item count throws.
    ''' </summary>
    Public Sub New(ByRef addin As Object, ByRef objApp As Excel._Application)
        Try
            InitializeComponent()
            _addin = addin
            _objApp = objApp

            ' On first use the flag is missing, so it is set to "False"; CType of an empty string
            ' to Boolean would throw.
            If RegistryHelper.GetValue("MapPointActive") = "" Then
                RegistryHelper.SetValue("MapPointActive", CStr(False))
            End If
            chkActivateMP.Checked = CType(RegistryHelper.GetValue("MapPointActive"), Boolean)

            ' Item order defines the stored codes: UDF.CityUnits 1 is litres per 100 km, and 4 is
            ' miles per U.K. gallon.
            cmbFuel.Items.Add("Liters per 100 Kilometers")
            cmbFuel.Items.Add("Liters per 10 Kilometers")
            cmbFuel.Items.Add("Miles per U.S. Gallon")
            cmbFuel.Items.Add("Miles per U.K Gallon")

            cmbCost.Items.Add("per Liter")
            cmbCost.Items.Add("per U.S. Gallon")
            cmbCost.Items.Add("per U.K Gallon")

            cmbFuelType.Items.Add("liters")
            cmbFuelType.Items.Add("U.S. gallons")
            cmbFuelType.Items.Add("U.K. gallons")
            ' This preset text is replaced later when SelectedIndex is set from UDF.FuelType.
            cmbFuelType.SelectedText = "U.S. gallons"

            cmbFlex.Items.Add("None")
            cmbFlex.Items.Add("1 min")
            cmbFlex.Items.Add("5 mins")
            cmbFlex.Items.Add("10 mins")
            cmbFlex.Items.Add("1/4 hour")
            cmbFlex.Items.Add("1/2 hour")
            cmbFlex.Items.Add("1 hour")
            cmbFlex.Items.Add("2 hours")

            ' Only the value 1 checks the box; 0 or any other number leaves it unchecked.
            If UDF.RouteOptimize = 1 Then
                chkRouteOptimize.Checked = True
            Else
                chkRouteOptimize.Checked = False
            End If
            If UDF.SummaryMap = 1 Then
                chkSummaryMap.Checked = True
            Else
                chkSummaryMap.Checked = False
            End If
            If UDF.WayPointList = 1 Then
                chkWayPointList.Checked = True
            Else
                chkWayPointList.Checked = False
            End If
            If UDF.StopFor = 1 Then
                chkStop.Checked = True
            Else
                chkStop.Checked = False
            End If
            If UDF.WaitFor = 1 Then
                chkWait.Checked = True
            Else
                chkWait.Checked = False
            End If
            If UDF.FuelWarn = 1 Then
                chkRefuel.Checked = True
            Else
                chkRefuel.Checked = False
            End If
            If UDF.CostType = 0 Then
                optFuel.Checked = True
                optFixed.Checked = False
            Else
                optFuel.Checked = False
                optFixed.Checked = True
            End If

            With cmbResultOut.Items
                .Add("Array Formula")
                .Add("Single String")
                cmbResultOut.SelectedText = "Array Formula"
            End With

            ' This reverses the +1 from GetData: a stored 3 selects index 2, "Miles per U.S.
            ' Gallon", and a stored 0 gives -1, which clears the selection. Setting the index also
            ' raises cmbFuel_SelectedIndexChanged, which updates Label12.
            cmbFuel.SelectedIndex = UDF.CityUnits - 1
            cmbCost.SelectedIndex = UDF.CostUnits - 1
            ' Each assignment raises TextChanged, so the character filter already runs on the
            ' stored values.
            txtCity.Text = UDF.CityMPG
            txtHighway.Text = UDF.HighwayMPG
            txtFixed.Text = UDF.CostFixedRate
            txtFuel.Text = UDF.CostFuel
            numInterstateHighway.Value = UDF.InterstateHighway
            numLimitedAccess.Value = UDF.LimitedAccess
            numOtherHighway.Value = UDF.OtherHighway
            numArterialRoads.Value = UDF.ArterialRoads
            numStreets.Value = UDF.Streets
            ' A stored fraction of 0.35 sets the slider to 35.
            SliderILA.Value = UDF.RoadILA * 100
            SliderOH.Value = UDF.RoadOH * 100
            SliderAR.Value = UDF.RoadAR * 100
            SliderTR.Value = UDF.RoadTR * 100
            ' SelectedText inserts the value at the caret instead of replacing the whole text.
            txtTankCapacity.SelectedText = UDF.TankCapacity
            cmbFuelType.SelectedIndex = UDF.FuelType - 1
            sldFuel.Value = UDF.FuelStart * 100
            sldFuelWarn.Value = UDF.TankWarn * 100
            cmbResultOut.SelectedIndex = UDF.DirArray


            ' Today's date and the stored time string are joined into one string, which is then
            ' converted to a Date for the picker.
            DTStart.Value = Today & " " & UDF.StartTime
            DTEnd.Value = Today & " " & UDF.EndTime
            cmbFlex.Text = UDF.Flexibility
            numStopTime.Value = UDF.StopTime
            dtStopAfter.Value = Today & " " & UDF.StopAfter
            dtStopWait.Value = Today & " " & UDF.StopWait
            txtRestart.Text = UDF.RestartNum
            If UDF.MPRestart = 1 Then
                chkMPRestart.Checked = True
            Else
                chkMPRestart.Checked = False
            End If

            ' For the five listed feeds, the restart and MapPoint controls are only disabled.
            ' Their loaded values are still saved by GetData, and txtRestart is still checked.
            If UDF.UserDataFeeds = "Basic ZipCode Data Lite" Or UDF.UserDataFeeds = "Basic ZipCode Data FindZip" Or UDF.UserDataFeeds = "Basic ZipCode Data Free" Or UDF.UserDataFeeds = "Premium Data Express" Or UDF.UserDataFeeds = "Premium Data Population" Then
                cmbMapPoint.Enabled = False
                lblMapPoint.Enabled = False
                chkMPRestart.Enabled = False
                txtRestart.Enabled = False
            Else
                cmbMapPoint.Enabled = True
                lblMapPoint.Enabled = True
                chkMPRestart.Enabled = True
                txtRestart.Enabled = True

            End If
            cmbMapPoint.SelectedIndex = UDF.MapPoint
            ' This snapshot is taken after cmbMapPoint is set. If an earlier step throws, it keeps
            ' its default of 0.
            loadedMapPoint = UDF.MapPoint

        Catch ex As Exception
            ' A failed step skips every later assignment, so those controls keep their designer
            ' defaults.
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub

    Private Sub chkRouteOptimize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRouteOptimize.CheckedChanged

    End Sub

    ''' <summary>
    ''' Shows the chosen unit text next to the MPG fields. It also runs when the constructor sets
    ''' the index.
    ''' </summary>
    Private Sub cmbFuel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFuel.SelectedIndexChanged
        Label12.Text = cmbFuel.Text
    End Sub

    ''' <summary>
    ''' Resets the five speeds to 65, 60, 50, 35 and 20. Resume Next means a value outside a
    ''' control's range is skipped and the rest are still set.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        numInterstateHighway.Value = 65
        numLimitedAccess.Value = 60
        numOtherHighway.Value = 50
        numArterialRoads.Value = 35
        numStreets.Value = 20
    End Sub

    ''' <summary>
    ''' Sets all four road sliders to the middle value 50, which GetData saves as 0.5.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        SliderILA.Value = 50
        SliderOH.Value = 50
        SliderAR.Value = 50
        SliderTR.Value = 50
    End Sub

    ''' <summary>
    ''' Only enables or disables the picker; GetData saves dtStopWait whether or not the box is
    ''' checked.
    ''' </summary>
    Private Sub chkWait_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWait.CheckedChanged
        If chkWait.Checked Then
            dtStopWait.Enabled = True
        Else
            dtStopWait.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires only when the value actually changes. If the constructor assigns the
    ''' value the box already has, these controls keep their designer enabled state.
    ''' </summary>
    Private Sub chkRefuel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRefuel.CheckedChanged
        If chkRefuel.Checked Then
            lblTank.Enabled = True
            lblFuel.Enabled = True
            lblFuelWarn.Enabled = True
            lblEmpty.Enabled = True
            lblFull.Enabled = True
            txtTankCapacity.Enabled = True
            cmbFuelType.Enabled = True
            sldFuel.Enabled = True
            sldFuelWarn.Enabled = True
        Else
            lblTank.Enabled = False
            lblFuel.Enabled = False
            lblFuelWarn.Enabled = False
            lblEmpty.Enabled = False
            lblFull.Enabled = False
            txtTankCapacity.Enabled = False
            cmbFuelType.Enabled = False
            sldFuel.Enabled = False
            sldFuelWarn.Enabled = False
        End If
    End Sub

    Private Sub chkStop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStop.CheckedChanged
        If chkStop.Checked Then
            dtStopAfter.Enabled = True
            numStopTime.Enabled = True
        Else
            dtStopAfter.Enabled = False
            numStopTime.Enabled = False
        End If
    End Sub

    Private Sub txtFuel_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFuel.KeyPress
    End Sub

    ''' <summary>
    ''' When the box loses focus, empty text falls back to the saved UDF value, anything above 200
    ''' is capped, and the result is rounded to two decimals. For example, "3.456" becomes "3.46"
    ''' and "250" becomes "200.00". Text that cannot be converted, such as "1.2.3", makes the steps
    ''' fail silently and stays as typed.
    ''' </summary>
    Private Sub txtFuel_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFuel.LostFocus
        On Error Resume Next
        If txtFuel.Text = "" Then txtFuel.Text = UDF.CostFuel
        If txtFuel.Text > 200 Then txtFuel.Text = 200
        txtFuel.Text = Math.Round(CDbl(txtFuel.Text), 2).ToString("F2")
    End Sub

    ''' <summary>
    ''' Keeps only digits and the current decimal separator, so "$3.5a" becomes "3.5" and a minus
    ''' sign is removed. Repeated separators are kept. Assigning the filtered text raises this event
    ''' again, and the second pass changes nothing.
    ''' </summary>
    Private Sub txtFuel_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFuel.TextChanged
        On Error Resume Next
        Dim I As Long
        Dim newval As String = ""
        If Common.DecimalSeparator() = "." Then
            For I = 1 To Len(txtFuel.Text)
                If InStr(1, "0123456789.", Mid(txtFuel.Text, I, 1)) > 0 Then newval = newval & Mid(txtFuel.Text, I, 1)
            Next
        Else
            For I = 1 To Len(txtFuel.Text)
                If InStr(1, "0123456789,", Mid(txtFuel.Text, I, 1)) > 0 Then newval = newval & Mid(txtFuel.Text, I, 1)
            Next
        End If
        txtFuel.Text = newval
    End Sub

    ''' <summary>
    ''' Same fallback, 200 cap and two-decimal format as txtFuel_LostFocus, but using
    ''' UDF.CostFixedRate.
    ''' </summary>
    Private Sub txtFixed_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFixed.LostFocus
        On Error Resume Next
        If txtFixed.Text = "" Then txtFixed.Text = UDF.CostFixedRate
        If txtFixed.Text > 200 Then txtFixed.Text = 200
        txtFixed.Text = Math.Round(CDbl(txtFixed.Text), 2).ToString("F2")
    End Sub

    ''' <summary>
    ''' Same digit-and-separator filter as txtFuel_TextChanged.
    ''' </summary>
    Private Sub txtFixed_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFixed.TextChanged
        On Error Resume Next
        Dim I As Long
        Dim newval As String = ""
        If Common.DecimalSeparator() = "." Then
            For I = 1 To Len(txtFixed.Text)
                If InStr(1, "0123456789.", Mid(txtFixed.Text, I, 1)) > 0 Then newval = newval & Mid(txtFixed.Text, I, 1)
            Next
        Else
            For I = 1 To Len(txtFixed.Text)
                If InStr(1, "0123456789,", Mid(txtFixed.Text, I, 1)) > 0 Then newval = newval & Mid(txtFixed.Text, I, 1)
            Next
        End If
        txtFixed.Text = newval
    End Sub

    ''' <summary>
    ''' Caps at 200 and rounds to a whole number. Math.Round rounds halves to even, so "27.5"
    ''' becomes "28" but "26.5" becomes "26".
    ''' </summary>
    Private Sub txtCity_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCity.LostFocus
        On Error Resume Next
        If txtCity.Text = "" Then txtCity.Text = UDF.CityMPG
        If txtCity.Text > 200 Then txtCity.Text = 200
        txtCity.Text = Math.Round(CDbl(txtCity.Text), 0).ToString()
    End Sub

    ''' <summary>
    ''' Same filter, so a decimal value can be typed here; it is rounded only when the box loses
    ''' focus.
    ''' </summary>
    Private Sub txtCity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCity.TextChanged
        On Error Resume Next
        Dim I As Long
        Dim newval As String = ""
        If Common.DecimalSeparator() = "." Then
            For I = 1 To Len(txtCity.Text)
                If InStr(1, "0123456789.", Mid(txtCity.Text, I, 1)) > 0 Then newval = newval & Mid(txtCity.Text, I, 1)
            Next
        Else
            For I = 1 To Len(txtCity.Text)
                If InStr(1, "0123456789,", Mid(txtCity.Text, I, 1)) > 0 Then newval = newval & Mid(txtCity.Text, I, 1)
            Next
        End If
        txtCity.Text = newval
    End Sub

    ''' <summary>
    ''' Same cap and whole-number rounding as txtCity_LostFocus, with UDF.HighwayMPG as the
    ''' fallback.
    ''' </summary>
    Private Sub txtHighway_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHighway.LostFocus
        On Error Resume Next
        If txtHighway.Text = "" Then txtHighway.Text = UDF.HighwayMPG
        If txtHighway.Text > 200 Then txtHighway.Text = 200
        txtHighway.Text = Math.Round(CDbl(txtHighway.Text), 0).ToString()
    End Sub

    ''' <summary>
    ''' Same digit-and-separator filter as the other text boxes.
    ''' </summary>
    Private Sub txtHighway_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHighway.TextChanged
        On Error Resume Next
        Dim I As Long
        Dim newval As String = ""
        If Common.DecimalSeparator() = "." Then
            For I = 1 To Len(txtHighway.Text)
                If InStr(1, "0123456789.", Mid(txtHighway.Text, I, 1)) > 0 Then newval = newval & Mid(txtHighway.Text, I, 1)
            Next
        Else
            For I = 1 To Len(txtHighway.Text)
                If InStr(1, "0123456789,", Mid(txtHighway.Text, I, 1)) > 0 Then newval = newval & Mid(txtHighway.Text, I, 1)
            Next
        End If
        txtHighway.Text = newval
    End Sub

    ''' <summary>
    ''' The limit here is 1000 instead of 200, and the value is rounded to a whole number, so "72.4"
    ''' becomes "72".
    ''' </summary>
    Private Sub txtTankCapacity_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTankCapacity.LostFocus
        On Error Resume Next
        If txtTankCapacity.Text = "" Then txtTankCapacity.Text = UDF.TankCapacity
        If txtTankCapacity.Text > 1000 Then txtTankCapacity.Text = 1000
        txtTankCapacity.Text = Math.Round(CDbl(txtTankCapacity.Text), 0).ToString()
    End Sub

    ''' <summary>
    ''' Same digit-and-separator filter as the other text boxes.
    ''' </summary>
    Private Sub txtTankCapacity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTankCapacity.TextChanged
        On Error Resume Next
        Dim I As Long
        Dim newval As String = ""
        If Common.DecimalSeparator() = "." Then
            For I = 1 To Len(txtTankCapacity.Text)
                If InStr(1, "0123456789.", Mid(txtTankCapacity.Text, I, 1)) > 0 Then newval = newval & Mid(txtTankCapacity.Text, I, 1)
            Next
        Else
            For I = 1 To Len(txtTankCapacity.Text)
                If InStr(1, "0123456789,", Mid(txtTankCapacity.Text, I, 1)) > 0 Then newval = newval & Mid(txtTankCapacity.Text, I, 1)
            Next
        End If
        txtTankCapacity.Text = newval
    End Sub
End Class
