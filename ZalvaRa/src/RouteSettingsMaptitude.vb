' Dialog for editing the Maptitude route settings, which are kept as shared members of UDF. The
' constructor fills the combo lists and copies each UDF value into its control. btnOK_Click
' validates the five numeric text boxes and, only if all pass, writes every control back to UDF
' and closes the form. Each numeric text box has a TextChanged filter that removes unwanted
' characters as the user types, and a LostFocus handler that fills in a default, caps the value
' and rounds it. Cancel writes nothing, so UDF changes only when OK succeeds.
Option Explicit On

Imports System.Windows
Imports JALRAREN.ZipStream.AccountManager
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports JALRAREN.ZipStream.Utilities
Imports System.Runtime.InteropServices
Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' The form reads its starting values from UDF and writes results back to UDF, so two copies of
''' this dialog would share one set of settings.
''' </summary>
Public Class RouteSettingsMaptitude

#Region "Class Variables"

    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' Plain get/set over _dataFeed with no checks; none of the handlers below read it.
    ''' </summary>
    Public Property SelectedDataFeed() As DataFeed
        Get
            Return Me._dataFeed
        End Get
        Set(value As DataFeed)
            Me._dataFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _cancelled; the buttons on this form neither set nor read it.
    ''' </summary>
    Public Property Cancelled() As Boolean
        Get
            Return Me._cancelled
        End Get
        Set(value As Boolean)
            Me._cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Simple get/set over _FeedName with no validation.
    ''' </summary>
    Public Property FeedName() As String
        Set(ByVal Value As String)
            _FeedName = Value
        End Set
        Get
            Return _FeedName
        End Get
    End Property

#End Region

#Region "Class Methods"

    ''' <summary>
    ''' Checks the City, Highway, Tank Capacity, Fuel and Fixed boxes in that order, testing each
    ''' for empty text, then IsNumeric, then range. At the first failure it shows a message, focuses
    ''' that box and exits, so UDF is untouched and the form stays open. City, highway and tank must
    ''' be above zero, but fuel and fixed only need to be zero or more, so "0" passes for those two.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) _
        Handles btnOK.Click

        Try

            ' The empty test runs before IsNumeric so an empty box gets its own message.
            If txtCity.Text = "" Then
                MsgBox("You must enter the City MPG in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtCity.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtCity.Text) Then
                MsgBox("You must enter a numeric City MPG in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtCity.Focus()
                Exit Sub
            ElseIf CDbl(txtCity.Text) <= 0 Then
                MsgBox("You must enter a numeric City MPG > 0 in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtCity.Focus()
                Exit Sub
            ElseIf txtHighway.Text = "" Then
                MsgBox("You must enter the Highway MPG in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtHighway.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtHighway.Text) Then
                MsgBox("You must enter a numeric Highway MPG in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtHighway.Focus()
                Exit Sub
            ElseIf CDbl(txtHighway.Text) <= 0 Then
                MsgBox("You must enter a numeric Highway MPG > 0 in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtHighway.Focus()
                Exit Sub
            ElseIf txtTankCapacity.Text = "" Then
                MsgBox("You must enter the tank capacity in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtTankCapacity.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtTankCapacity.Text) Then
                MsgBox("You must enter a numeric tank capacity in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtTankCapacity.Focus()
                Exit Sub
            ElseIf CDbl(txtTankCapacity.Text) <= 0 Then
                MsgBox("You must enter a numeric tank capacity > 0 in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtTankCapacity.Focus()
                Exit Sub
            ElseIf txtFuel.Text = "" Then
                MsgBox("You must enter the Fuel Cost in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtFuel.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtFuel.Text) Then
                MsgBox("You must enter a numeric Fuel Cost in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtFuel.Focus()
                Exit Sub
            ElseIf CDbl(txtFuel.Text) < 0 Then
                MsgBox("You must enter a numeric Fuel Cost > 0 in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtFuel.Focus()
                Exit Sub
            ElseIf txtFixed.Text = "" Then
                MsgBox("You must enter the Fixed Cost Rate in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtFixed.Focus()
                Exit Sub
            ElseIf Not IsNumeric(txtFixed.Text) Then
                MsgBox("You must enter a numeric Fixed Cost Rate in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtFixed.Focus()
                Exit Sub
            ElseIf CDbl(txtFixed.Text) < 0 Then
                MsgBox("You must enter a numeric Fixed Cost Rate > 0 in order to continue.", vbExclamation, "Missing Required Data")
                Me.txtFixed.Focus()
                Exit Sub
            Else

                ' Set to 1 on every successful save, whatever the other values are.
                UDF.MaptitudeSet = 1

                ' Check boxes are stored as 1 or 0; the constructor shows a box as checked only
                ' when the stored value is exactly 1.
                If Me.chkRouteOptimize.Checked = True Then
                    UDF.RouteOptimizeMaptitude = 1
                Else
                    UDF.RouteOptimizeMaptitude = 0
                End If

                If Me.chkLoop.Checked = True Then
                    UDF.LoopMaptitude = 1
                Else
                    UDF.LoopMaptitude = 0
                End If

                If Me.chkSummaryMap.Checked = True Then
                    UDF.SummaryMapMaptitude = 1
                Else
                    UDF.SummaryMapMaptitude = 0
                End If

                If Me.chkWayPointList.Checked = True Then
                    UDF.WayPointListMaptitude = 1
                Else
                    UDF.WayPointListMaptitude = 0
                End If

                ' Stores the list position: 0 for "Array Formula" and 1 for "Single String",
                ' following the order the constructor adds them.
                UDF.DirArrayMaptitude = Me.cmbResultOut.SelectedIndex()

                UDF.CityMPGMaptitude = CDbl(txtCity.Text)

                UDF.HighwayMPGMaptitude = CDbl(txtHighway.Text)

                UDF.TankCapacityMaptitude = CDbl(txtTankCapacity.Text)

                ' Stored one-based, so "Liters per 100 km" at index 0 is saved as 1. The
                ' constructor subtracts 1 when it restores the selection.
                UDF.FuelTypeMaptitude = Me.cmbFuel.SelectedIndex() + 1

                ' 0 means the cost is calculated from fuel price and 1 from a fixed rate. Both the
                ' fuel and fixed cost values are saved whichever option is chosen.
                If Me.optFuel.Checked = True Then 'CALCULATES BY FUEL PRICE
                    UDF.CostTypeMaptitude = 0
                Else
                    UDF.CostTypeMaptitude = 1 'CALCULATES BY FIXED RATE
                End If

                UDF.CostFixedRateMaptitude = CDbl(Me.txtFixed.Text)

                UDF.CostFuelMaptitude = CDbl(Me.txtFuel.Text)

                ' CStr gives the picker's date and time as text, and TimeValue drops the date
                ' part, so only a time-of-day string is stored. The constructor later joins that
                ' string to today's date.
                UDF.StartTimeMaptitude = CStr(TimeValue(CStr(DTStart.Value)))

                UDF.EndTimeMaptitude = CStr(TimeValue(CStr(DTEnd.Value)))

                ' The flexibility setting is saved as display text, not as an index, and the
                ' constructor assigns that text straight back to the combo.
                UDF.FlexibilityMaptitude = Me.cmbFlex.Text()

                If chkStop.Checked = True Then
                    UDF.StopForMaptitude = 1
                Else
                    UDF.StopForMaptitude = 0
                End If

                ' Convert.ToInt32 on the Decimal value rounds to the nearest whole number, sending
                ' halves to the even neighbour: 2.5 becomes 2 and 3.5 becomes 4.
                UDF.StopTimeMaptitude = Convert.ToInt32(numStopTime.Value)

                UDF.StopAfterMaptitude = CStr(TimeValue(CStr(dtStopAfter.Value)))

                If chkWait.Checked = True Then
                    UDF.WaitForMaptitude = 1
                Else
                    UDF.WaitForMaptitude = 0
                End If

                UDF.StopWaitMaptitude = CStr(TimeValue(CStr(dtStopWait.Value)))

                ' Takes the same one-based cmbFuel index that FuelTypeMaptitude received above.
                UDF.CityUnitsMaptitude = cmbFuel.SelectedIndex() + 1

                ' One-based index into the cost unit list, so "per Liter" is saved as 1.
                UDF.CostUnitsMaptitude = cmbCost.SelectedIndex() + 1

                ' The raw scroll bar positions are stored; the constructor converts them back with
                ' CInt.
                UDF.MajorHighwayMaptitude = MHScrollBar.Value

                UDF.SecondaryHighwayMaptitude = SHScrollBar.Value

                UDF.LocalHighwayMaptitude = LHScrollBar.Value

                UDF.ArterialRoadsMaptitude = ARScrollBar.Value

                UDF.LocalRoadsMaptitude = LRScrollBar.Value

                ' This is reached only when every check has passed.
                Me.Close()

            End If

        Catch ex As Exception
            ' Any exception here, such as a time conversion failure, is shown to the user, and the
            ' form stays open.
            Windows.Forms.MessageBox.Show(ex.Message)
        Finally
            ' Runs on every path, including the validation early exits.
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Closes whichever form is active at that moment instead of referring to Me. Nothing is copied
    ''' to UDF, so all edits made in the dialog are discarded.
    ''' </summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Form.ActiveForm.Close()
    End Sub

    ''' <summary>
    ''' Each combo box gets its items before its SelectedIndex is set, because an index outside the
    ''' item count throws. Any exception jumps to the single Catch, so every control after the
    ''' failing line keeps its designer default.
    ''' </summary>
    Public Sub New()

        Try
            InitializeComponent()

            ' The fourth tab is removed at construction, so the user never sees it.
            TabControl1.TabPages.Remove(TabPage4)

            'Load in the current settings from the form and populate the form
            If UDF.RouteOptimizeMaptitude = 1 Then
                Me.chkRouteOptimize.Checked = True
            Else
                Me.chkRouteOptimize.Checked = False
            End If

            'Load in the current settings from the form and populate the form
            If UDF.LoopMaptitude = 1 Then
                Me.chkLoop.Checked = True
            Else
                Me.chkLoop.Checked = False
            End If

            'Load in the current settings from the form and populate the form
            If UDF.SummaryMapMaptitude = 1 Then
                Me.chkSummaryMap.Checked = True
            Else
                Me.chkSummaryMap.Checked = False
            End If

            'Load in the current settings from the form and populate the form
            If UDF.WayPointListMaptitude = 1 Then
                Me.chkWayPointList.Checked = True
            Else
                Me.chkWayPointList.Checked = False
            End If

            With Me.cmbResultOut.Items
                .Add("Array Formula")
                .Add("Single String")
            End With

            ' DirArrayMaptitude must be -1, 0 or 1, since only two items exist.
            Me.cmbResultOut.SelectedIndex = UDF.DirArrayMaptitude

            ' A stored value outside a bar's Minimum to Maximum range throws here and stops the
            ' remaining loading.
            Me.MHScrollBar.Value = CInt(UDF.MajorHighwayMaptitude)
            Me.SHScrollBar.Value = CInt(UDF.SecondaryHighwayMaptitude)
            Me.LHScrollBar.Value = CInt(UDF.LocalHighwayMaptitude)
            Me.ARScrollBar.Value = CInt(UDF.ArterialRoadsMaptitude)
            Me.LRScrollBar.Value = CInt(UDF.LocalRoadsMaptitude)


            Me.Button1.Enabled = True

            ' The numeric UDF value is converted implicitly to text when it is assigned to the
            ' box.
            Me.txtCity.Text = UDF.CityMPGMaptitude

            Me.txtHighway.Text = UDF.HighwayMPGMaptitude

            Me.cmbFuel.Items.Add("Liters per 100 km")
            Me.cmbFuel.Items.Add("Miles per US gallon")
            Me.cmbFuel.Items.Add("Miles per UK gallon")

            ' Maps a stored value of 1, 2 or 3 to list positions 0, 1 or 2.
            Me.cmbFuel.SelectedIndex = UDF.FuelTypeMaptitude - 1

            ' With chkRefuel disabled, the user cannot trigger chkRefuel_CheckedChanged. The tank
            ' capacity box is enabled directly instead.
            Me.chkRefuel.Enabled = False

            Me.txtTankCapacity.Enabled = True
            Me.txtTankCapacity.Text = UDF.TankCapacityMaptitude

            Me.sldFuel.Enabled = False
            Me.sldFuelWarn.Enabled = False

            ' Any stored value other than 0 selects the fixed-rate option.
            If UDF.CostTypeMaptitude = 0 Then
                Me.optFuel.Checked = True
                Me.optFixed.Checked = False
            Else
                Me.optFuel.Checked = False
                Me.optFixed.Checked = True
            End If

            Me.txtFuel.Text = UDF.CostFuelMaptitude

            Me.cmbCost.Items.Add("per Liter")
            Me.cmbCost.Items.Add("per U.S. Gallon")
            Me.cmbCost.Items.Add("per U.K Gallon")

            Me.cmbCost.SelectedIndex = UDF.CostUnitsMaptitude - 1
            Me.cmbCost.Enabled = True

            Me.txtFixed.Text = UDF.CostFixedRateMaptitude

            Me.SliderILA.Enabled = False
            Me.SliderOH.Enabled = False
            Me.SliderAR.Enabled = False
            Me.SliderTR.Enabled = False
            Me.Button2.Enabled = False

            ' Rebuilds a full date by joining today's date text, a space and the stored time text,
            ' then parses it with CDate. A stored "08:00:00" gives today at 8:00.
            Me.DTStart.Value = CDate(CStr(System.DateTime.Today) & " " & UDF.StartTimeMaptitude)

            Me.DTEnd.Value = CDate(CStr(System.DateTime.Today) & " " & UDF.EndTimeMaptitude)

            Me.cmbFlex.Items.Add("None")
            Me.cmbFlex.Items.Add("1 min")
            Me.cmbFlex.Items.Add("5 mins")
            Me.cmbFlex.Items.Add("10 mins")
            Me.cmbFlex.Items.Add("1/4 hour")
            Me.cmbFlex.Items.Add("1/2 hour")
            Me.cmbFlex.Items.Add("1 hour")
            Me.cmbFlex.Items.Add("2 hours")

            ' The saved text is put back as it was stored, without being matched to a list index.
            Me.cmbFlex.Text = UDF.FlexibilityMaptitude

            If UDF.StopForMaptitude = 1 Then
                chkStop.Checked = True
            Else
                chkStop.Checked = False
            End If

            If UDF.WaitForMaptitude = 1 Then
                chkWait.Checked = True
            Else
                chkWait.Checked = False
            End If

            ' NumericUpDown throws if the stored value is outside its Minimum to Maximum range,
            ' which would stop the two picker loads below.
            numStopTime.Value = UDF.StopTimeMaptitude

            dtStopAfter.Value = CDate(CStr(System.DateTime.Today) & " " & UDF.StopAfterMaptitude)

            dtStopWait.Value = CDate(CStr(System.DateTime.Today) & " " & UDF.StopWaitMaptitude)


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps Label12 showing the same unit text as the fuel unit list.
    ''' </summary>
    Private Sub cmbFuel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFuel.SelectedIndexChanged
        Me.Label12.Text = Me.cmbFuel.Text
    End Sub

    ''' <summary>
    ''' Resets all five road preference bars to 4. On Error Resume Next lets the remaining bars
    ''' still be set if one bar rejects the value.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        On Error Resume Next

        Me.MHScrollBar.Value = 4
        Me.SHScrollBar.Value = 4
        Me.LHScrollBar.Value = 4
        Me.ARScrollBar.Value = 4
        Me.LRScrollBar.Value = 4

    End Sub

    ''' <summary>
    ''' Resets the four sliders to 50, skipping any slider that rejects the value. The constructor
    ''' disables Button2, so the user can only reach this if it is enabled elsewhere.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        Me.SliderILA.Value = 50
        Me.SliderOH.Value = 50
        Me.SliderAR.Value = 50
        Me.SliderTR.Value = 50
    End Sub

    ''' <summary>
    ''' The wait-time picker can be edited only while chkWait is checked.
    ''' </summary>
    Private Sub chkWait_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWait.CheckedChanged
        If chkWait.Checked = True Then
            dtStopWait.Enabled = True
        Else
            dtStopWait.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the whole refuel group together: the labels, tank capacity, fuel type
    ''' and both fuel sliders.
    ''' </summary>
    Private Sub chkRefuel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRefuel.CheckedChanged

        If chkRefuel.Checked = True Then
            Me.lblTank.Enabled = True
            Me.lblFuel.Enabled = True
            Me.lblFuelWarn.Enabled = True
            Me.lblEmpty.Enabled = True
            Me.lblFull.Enabled = True
            Me.txtTankCapacity.Enabled = True
            Me.cmbFuelType.Enabled = True
            Me.sldFuel.Enabled = True
            Me.sldFuelWarn.Enabled = True
        Else
            Me.lblTank.Enabled = False
            Me.lblFuel.Enabled = False
            Me.lblFuelWarn.Enabled = False
            Me.lblEmpty.Enabled = False
            Me.lblFull.Enabled = False
            Me.txtTankCapacity.Enabled = False
            Me.cmbFuelType.Enabled = False
            Me.sldFuel.Enabled = False
            Me.sldFuelWarn.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The stop-after time and stop length can be edited only while chkStop is checked.
    ''' </summary>
    Private Sub chkStop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStop.CheckedChanged
        If chkStop.Checked = True Then
            dtStopAfter.Enabled = True
            numStopTime.Enabled = True
        Else
            dtStopAfter.Enabled = False
            numStopTime.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' An empty box falls back to UDF.CostFuel and values above 200 are capped at 200. The result
    ''' is then shown to two decimals, so "3.456" becomes "3.46" and "250" becomes "200.00". If a
    ''' conversion fails, On Error Resume Next skips that one statement and the text stays as it
    ''' was.
    ''' </summary>
    Private Sub txtFuel_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFuel.LostFocus
        On Error Resume Next

        If txtFuel.Text = "" Then
            txtFuel.Text = UDF.CostFuel
        End If
        If CDbl(txtFuel.Text) > 200 Then
            txtFuel.Text = 200
        End If

        txtFuel.Text = System.Math.Round(CDbl(txtFuel.Text), 2).ToString("F2")
    End Sub


    ''' <summary>
    ''' Keeps only digits and the decimal separator reported by Common.DecimalSeparator. So "$3.5a"
    ''' becomes "3.5", and a minus sign is always removed. Repeated separators survive, so "1.2.3"
    ''' stays as typed. Assigning the filtered text raises TextChanged again, but that second pass
    ''' removes nothing, so it stops there.
    ''' </summary>
    Private Sub txtFuel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFuel.TextChanged
        On Error Resume Next

        Dim i As Long
        Dim tmpstr As String

        tmpstr = ""

        'Make sure the decimal separator matches the system regional setting
        If Common.DecimalSeparator() = "." Then
            For i = 1 To Len(txtFuel.Text)
                If InStr(1, "0123456789.", Mid(txtFuel.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtFuel.Text, i, 1)
            Next
        Else
            For i = 1 To Len(txtFuel.Text)
                If InStr(1, "0123456789,", Mid(txtFuel.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtFuel.Text, i, 1)
            Next
        End If
        txtFuel.Text = tmpstr

    End Sub

    ''' <summary>
    ''' Same steps as the fuel box: an empty box falls back to UDF.CostFixedRate, the value is
    ''' capped at 200, then formatted to two decimals.
    ''' </summary>
    Private Sub txtFixed_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFixed.LostFocus

        On Error Resume Next

        If txtFixed.Text = "" Then
            txtFixed.Text = UDF.CostFixedRate
        End If

        If CDbl(txtFixed.Text) > 200 Then
            txtFixed.Text = 200
        End If

        txtFixed.Text = System.Math.Round(CDbl(txtFixed.Text), 2).ToString("F2")

    End Sub

    ''' <summary>
    ''' Same character filter as txtFuel_TextChanged, applied to the fixed rate box.
    ''' </summary>
    Private Sub txtFixed_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFixed.TextChanged
        On Error Resume Next

        Dim i As Long
        Dim tmpstr As String

        tmpstr = ""

        'Make sure the decimal separator matches the system regional setting
        If Common.DecimalSeparator() = "." Then
            For i = 1 To Len(txtFixed.Text)
                If InStr(1, "0123456789.", Mid(txtFixed.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtFixed.Text, i, 1)
            Next
        Else
            For i = 1 To Len(txtFixed.Text)
                If InStr(1, "0123456789,", Mid(txtFixed.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtFixed.Text, i, 1)
            Next
        End If
        txtFixed.Text = tmpstr

    End Sub

    ''' <summary>
    ''' An empty box falls back to UDF.CityMPG, the value is capped at 200, and it is rounded to a
    ''' whole number with banker's rounding, so 22.5 becomes 22 and 23.5 becomes 24.
    ''' </summary>
    Private Sub txtCity_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCity.LostFocus

        On Error Resume Next

        If txtCity.Text = "" Then
            txtCity.Text = UDF.CityMPG
        End If

        If CDbl(txtCity.Text) > 200 Then
            txtCity.Text = 200
        End If

        txtCity.Text = System.Math.Round(CDbl(txtCity.Text), 0).ToString

    End Sub

    ''' <summary>
    ''' Same filter as the fuel box. A decimal point is allowed while typing, and LostFocus then
    ''' rounds the value to a whole number.
    ''' </summary>
    Private Sub txtCity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCity.TextChanged
        On Error Resume Next

        Dim i As Long
        Dim tmpstr As String

        tmpstr = ""

        'Make sure the decimal separator matches the system regional setting
        If Common.DecimalSeparator() = "." Then
            For i = 1 To Len(txtCity.Text)
                If InStr(1, "0123456789.", Mid(txtCity.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtCity.Text, i, 1)
            Next
        Else
            For i = 1 To Len(txtCity.Text)
                If InStr(1, "0123456789,", Mid(txtCity.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtCity.Text, i, 1)
            Next
        End If
        txtCity.Text = tmpstr
    End Sub

    ''' <summary>
    ''' Same steps as the city box, using UDF.HighwayMPG as the default and 200 as the cap.
    ''' </summary>
    Private Sub txtHighway_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHighway.LostFocus

        On Error Resume Next

        If txtHighway.Text = "" Then txtHighway.Text = UDF.HighwayMPG
        If CDbl(txtHighway.Text) > 200 Then txtHighway.Text = 200
        txtHighway.Text = System.Math.Round(CDbl(txtHighway.Text), 0).ToString

    End Sub

    ''' <summary>
    ''' Same character filter, applied to the highway box.
    ''' </summary>
    Private Sub txtHighway_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHighway.TextChanged
        On Error Resume Next
        Dim i As Long
        Dim tmpstr As String

        tmpstr = ""

        'Make sure the decimal separator matches the system regional setting
        If Common.DecimalSeparator() = "." Then
            For i = 1 To Len(txtHighway.Text)
                If InStr(1, "0123456789.", Mid(txtHighway.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtHighway.Text, i, 1)
            Next
        Else
            For i = 1 To Len(txtHighway.Text)
                If InStr(1, "0123456789,", Mid(txtHighway.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtHighway.Text, i, 1)
            Next
        End If
        txtHighway.Text = tmpstr
    End Sub

    ''' <summary>
    ''' Same steps with UDF.TankCapacity as the default and a higher cap of 1000, rounded to a whole
    ''' number.
    ''' </summary>
    Private Sub txtTankCapacity_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTankCapacity.LostFocus

        On Error Resume Next

        If txtTankCapacity.Text = "" Then txtTankCapacity.Text = UDF.TankCapacity
        If CDbl(txtTankCapacity.Text) > 1000 Then txtTankCapacity.Text = 1000
        txtTankCapacity.Text = System.Math.Round(CDbl(txtTankCapacity.Text), 0).ToString

    End Sub

    ''' <summary>
    ''' Same character filter, applied to the tank capacity box.
    ''' </summary>
    Private Sub txtTankCapacity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTankCapacity.TextChanged
        On Error Resume Next

        Dim i As Long
        Dim tmpstr As String

        tmpstr = ""

        'Make sure the decimal separator matches the system regional setting
        If Common.DecimalSeparator() = "." Then
            For i = 1 To Len(txtTankCapacity.Text)
                If InStr(1, "0123456789.", Mid(txtTankCapacity.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtTankCapacity.Text, i, 1)
            Next
        Else
            For i = 1 To Len(txtTankCapacity.Text)
                If InStr(1, "0123456789,", Mid(txtTankCapacity.Text, i, 1), vbBinaryCompare) > 0 Then tmpstr = tmpstr & Mid(txtTankCapacity.Text, i, 1)
            Next
        End If
        txtTankCapacity.Text = tmpstr
    End Sub

    ''' <summary>
    ''' This handler has no body, so the route optimize box takes effect only when btnOK_Click reads
    ''' it.
    ''' </summary>
    Private Sub chkRouteOptimize_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkRouteOptimize.CheckedChanged

    End Sub

    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label9_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' This handler has no body; all loading happens in the constructor, before the form is shown.
    ''' </summary>
    Private Sub RouteSettingsMaptitude_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TabPage3_Click(sender As System.Object, e As System.EventArgs) Handles TabPage3.Click

    End Sub

    Private Sub TabPage1_Click(sender As System.Object, e As System.EventArgs) Handles TabPage1.Click

    End Sub

    ''' <summary>
    ''' This handler has no body, so the loop box is read only when btnOK_Click saves.
    ''' </summary>
    Private Sub chkLoop_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkLoop.CheckedChanged

    End Sub

#End Region

End Class
