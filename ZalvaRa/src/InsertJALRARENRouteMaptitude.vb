' Turns the route inputs in a Windows Forms dialog into either a route map or a route formula on
' the active Excel sheet. The constructor fills the two combo boxes and restores their selections
' and both checkbox states from the registry. OK runs GetData, which saves those choices back and
' uses TestAddress to choose two-address mode or range mode. It then either calls
' Common.InsertRouteMapMaptitude or writes the formula as a single cell, a filled-down column or
' an array block, with the block size set by the calculation index and flags read from UDF. The
' two checkbox handlers keep the autocopy and convert-to-text options linked.
Imports System.Windows.Forms

Imports AddinExpress.MSO
Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' Dialog that builds a JALRARENRouteMaptitude formula or route map from two addresses, or from one
''' cell range of waypoints when Address 2 is empty, and saves its choices in the registry.
''' </summary>
Public Class InsertJALRARENRouteMaptitude
    ''' <summary>
    ''' Excel application handed to the constructor; every range lookup, selection and cell write in
    ''' GetData goes through it.
    ''' </summary>
    Dim _objApp As Excel._Application
    Dim _dataFeed As DataFeed
    Dim _cancelled As Boolean
    ''' <summary>
    ''' Set by the constructor from its feed-name argument.
    ''' </summary>
    Dim _FeedName As String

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

    Public Property FeedName() As String
        Get
            Return _FeedName
        End Get
        Set(ByVal value As String)
            _FeedName = value
        End Set
    End Property

    ''' <summary>
    ''' OK does not close the dialog directly: GetData closes it on success and on some rejected
    ''' input, hides it when an overwrite is refused, and leaves it open when an address is missing
    ''' or an exception occurs.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Runs the whole insert: validation, saving settings, collecting waypoints, then one of the
    ''' map or formula paths. The wait cursor set inside Try is restored in Finally, so each Exit
    ''' Sub and each exception still gets the default cursor back.
    ''' </summary>
    Private Sub GetData()
        Dim strRtn As String = ""
        Dim rangeMode As Integer
        Dim Col1 As Long
        Dim Row2 As Long
        Dim address1Quote As String
        Dim address2Quote As String
        Dim varOut2 As String
        Dim lngRouteOption As Integer
        Dim lngRouteCalc As Integer

        Dim cell As Object
        Dim rng As Excel.Range
        Dim i As Integer
        Dim strAddressRng() As Object
        Dim StartRow As Long
        Dim waypointCount As Long
        Dim varOutPut As Object
        Dim answer As Object
        Dim blnExit As Boolean = False
        Dim str As String
        Dim keyColumn As Long
        Dim lMaxRow As Long
        Dim lMaxCol As Long

        Dim rArrayAddress As Object
        Dim lRow As Object
        Dim lCol As Object
        Dim lStop As Object
        Dim lStopCol As Object


        Try
            Cursor = Cursors.WaitCursor
            'Defines the Default Formula Text
            address1Quote = """"
            address2Quote = """"
            rangeMode = 0

            'Tests for the Address Range Function Parameters

            If (txtAddress1.Text = "" Or txtAddress2.Text = "" And TestAddress(txtAddress1.Text) = False) Then
                MsgBox("You must enter two addresses in order to continue.", vbExclamation, "Missing Required Data")
                If (txtAddress1.Text = "") Then
                    txtAddress1.Focus()
                End If
                If (txtAddress2.Text = "") Then
                    txtAddress2.Focus()
                End If
                Exit Sub
            End If

            ' In range mode (rangeMode = 1) every cell of Address 1 is one waypoint.
            If (TestAddress(txtAddress1.Text) = True And txtAddress2.Text = "") Then
                rangeMode = 1
            End If

            ' Choices are written before any work is done, so the constructor restores them next
            ' time even if a later step fails or the user declines a prompt.
            RegistryHelper.SetValue("RouteOptionMaptitude", cmbRouteOption.SelectedIndex)
            RegistryHelper.SetValue("RouteCalcMaptitude", cmbRouteCalc.SelectedIndex)
            If (CheckBox1.Checked = True) Then
                RegistryHelper.SetValue("RouteAutoMaptitude", 1)
            Else
                RegistryHelper.SetValue("RouteAutoMaptitude", 0)
            End If
            If (CheckBox2.Checked = True) Then
                RegistryHelper.SetValue("RouteTextMaptitude", 1)
            Else
                RegistryHelper.SetValue("RouteTextMaptitude", 0)
            End If


            ' The option numbers follow the item order set by the constructor. lngRouteCalc is the
            ' raw index, so the numbers tested later match that list: 5 is "Stops", and 6 and 7
            ' are the two trip summaries.
            Select Case (cmbRouteOption.Text)
                Case "Shortest Route"
                    lngRouteOption = 0
                Case "Quickest Route"
                    lngRouteOption = 1
            End Select
            lngRouteCalc = cmbRouteCalc.SelectedIndex


            ' In two-address mode the output is the typed text, or the displayed (formatted) text
            ' of the referenced cell when Address 1 is a range.
            If (rangeMode = 0) Then varOutPut = txtAddress1.Text
            If (TestAddress(txtAddress1.Text) = True) Then
                address1Quote = ""
                If (rangeMode = 0) Then
                    varOutPut = _objApp.Range(txtAddress1.Text).Text
                Else
                    'Tests for the expected address range
                    'Address1 is range
                    rng = _objApp.Range(txtAddress1.Text)

                    ' Collect all cells first, growing by 1000 slots whenever full; with 201
                    ' cells, waypointCount reaches 201 after index 200 and the array grows to
                    ' 1200 slots.
                    ReDim Preserve strAddressRng(200)
                    ' For Each visits every cell of the range, including each area of a multi-area
                    ' reference, so waypointCount ends as the total cell count.
                    waypointCount = 0
                    For Each cell In rng
                        strAddressRng(waypointCount) = cell.Text
                        waypointCount += 1
                        If waypointCount > UBound(strAddressRng) Then
                            ReDim Preserve strAddressRng(UBound(strAddressRng) + 1000)
                        End If

                    Next

                    ' waypointCount now holds the cell count, so the 200 limit is checked on the
                    ' whole range.
                    If (waypointCount > 200) Then
                        MsgBox("Please use 200 waypoints or less.", vbExclamation, "WayPoint Maximum Reached")
                        Close()
                        Exit Sub
                    ElseIf (waypointCount = 1) Then
                        MsgBox("Address1 must contain multiple waypoints when Address 2 is empty.", vbExclamation, "Missing Required Data")
                        Close()
                        Exit Sub
                    ElseIf waypointCount > 25 And UDF.RouteOptimizeMaptitude = 1 Then
                        answer = MsgBox("You have requested to optimize " & waypointCount & " waypoints. This may take a number minutes to run. Do you wish to proceed?", vbYesNo, "Alert")
                        If (answer = vbNo) Then
                            Close()
                            Exit Sub
                        End If
                    End If

                    ' Trims the array to the exact count so the map call gets no empty slots. A
                    ' range always holds at least one cell and a count of one was rejected above,
                    ' so the new upper bound is at least 1.
                    ReDim Preserve strAddressRng(waypointCount - 1)

                End If
            End If

            'Default value 
            If txtAddress2.Text <> "" Then
                ' Address 2 follows the same quoting rule as Address 1: a resolvable reference is
                ' used without quotes, and its displayed text becomes the map input.
                varOut2 = txtAddress2.Text
                If TestAddress(txtAddress2.Text) = True Then
                    address2Quote = ""
                    varOut2 = _objApp.Range(txtAddress2.Text).Text
                End If
            End If

            ' The map path is chosen by the combo text rather than the index. It writes no formula
            ' and goes straight to Close.
            If (cmbRouteCalc.Text = "Insert Route Map") Then

                If (rangeMode = 0) Then
                    Common.InsertRouteMapMaptitude(_objApp, lngRouteOption, lngRouteCalc, New Object() {varOutPut, varOut2})
                Else
                    Common.InsertRouteMapMaptitude(_objApp, lngRouteOption, lngRouteCalc, strAddressRng)
                End If

            Else
                'Inserting the formula
                If txtAddress2.Text <> "" Then
                    ' Example: Quickest Route (1), first calculation (0), with A2 and B2 as
                    ' references gives "(1,0,A2,B2)" as the argument list. Typed text such as Home
                    ' instead gives "(1,0,"Home",...)". With an empty Address 2 only three
                    ' arguments are written.
                    strRtn = "=JALRARENRouteMaptitude(" & lngRouteOption & "," & lngRouteCalc & "," & address1Quote & txtAddress1.Text & address1Quote & "," & address2Quote & txtAddress2.Text & address2Quote & ")"
                Else
                    strRtn = "=JALRARENRouteMaptitude(" & lngRouteOption & "," & lngRouteCalc & "," & address1Quote & txtAddress1.Text & address1Quote & ")"

                End If


                ' Every output block below starts at the active cell, so the user's selection
                ' before opening the dialog decides where results go.
                lRow = _objApp.ActiveCell.Row
                lCol = _objApp.ActiveCell.Column


                ' Excel refuses to change part of an array formula. When the target is inside one,
                ' the whole array is cleared once the user confirms; on No the dialog is only
                ' hidden.
                With _objApp.ActiveSheet.Cells(lRow, lCol)
                    If .HasArray = True Then
                        answer = MsgBox("This operation will overwrite an Excel formula array in the specified range. Do you wish to proceed?", vbYesNo, "Alert")
                        If answer = vbNo Then
                            Me.Hide()
                            Exit Sub
                        Else
                            rArrayAddress = _objApp.ActiveSheet.Cells(lRow, lCol).CurrentArray.Address
                            _objApp.ActiveSheet.Range(rArrayAddress).ClearContents()
                        End If
                    End If
                End With

                ' "Stops" without UDF.DirArrayMaptitude gives a one-column array. In range mode it
                ' has one row per waypoint, plus one more when UDF.LoopMaptitude is not 0; in
                ' two-address mode it has two rows. Example: lRow 10, four waypoints and a loop
                ' flag of 0 give lStop 13, so rows 10 to 13 are used.
                If ((lngRouteCalc = 5) And UDF.DirArrayMaptitude = 0) Then
                    If (rangeMode = 1) Then
                        If (UDF.LoopMaptitude = 0) Then
                            lStop = (lRow + waypointCount) - 1
                        Else
                            lStop = lRow + waypointCount
                        End If
                    Else
                        lStop = lRow + 1
                    End If

                    If (rangeMode = 1) Then
                        With _objApp
                            ' Intersect returns Nothing when the two ranges share no cell. Any
                            ' overlap would let the array formula overwrite its own waypoint
                            ' cells, so the insert stops.
                            If Not .Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lRow, lCol), _
                            _objApp.ActiveSheet.Cells(lStop, lCol)), _
                            _objApp.ActiveSheet.Range(txtAddress1.Text)) Is Nothing Then
                                answer = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", vbCritical, "Alert")
                                Me.Hide()
                                Exit Sub
                            End If
                        End With
                    End If

                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lRow, lCol), _
                    _objApp.ActiveSheet.Cells(lStop, lCol)).Select()
                    ' FormulaArray writes one array formula that spans the whole selected block.
                    _objApp.Selection.FormulaArray = (strRtn)
                ElseIf ((lngRouteCalc = 9 And UDF.DirArrayMaptitude = 0) Or (lngRouteCalc = 10 And UDF.DirArrayMaptitude = 0)) Then
                    ' This block is a fixed 1000 rows, lRow through lRow + 999, in one column.
                    lStop = lRow + 999
                    If (rangeMode = 1) Then
                        With _objApp
                            If Not .Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lRow, lCol), _
                            _objApp.ActiveSheet.Cells(lStop, lCol)), _
                            _objApp.ActiveSheet.Range(txtAddress1.Text)) Is Nothing Then
                                answer = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", vbCritical, "Alert")
                                Me.Hide()
                                Exit Sub
                            End If
                        End With
                    End If

                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lRow, lCol), _
                    _objApp.ActiveSheet.Cells(lStop, lCol)).Select()
                    _objApp.Selection.FormulaArray = (strRtn)

                ElseIf (lngRouteCalc = 6 Or lngRouteCalc = 7) Then
                    ' Trip summaries use three columns. Without a waypoint list they use five
                    ' rows. With the list they use 5 + waypointCount + UDF.LoopMaptitude rows in
                    ' range mode, or seven rows otherwise. Example: lRow 1, three waypoints and a
                    ' loop flag of 0 give lStop 8.
                    lStopCol = lCol + 2
                    If UDF.WayPointListMaptitude = 0 Then
                        lStop = lRow + 4
                    Else
                        If (rangeMode = 1) Then
                            lStop = lRow + 4 + waypointCount + UDF.LoopMaptitude
                        Else
                            lStop = lRow + 6
                        End If
                    End If
                    If (rangeMode = 1) Then
                        With _objApp
                            If Not .Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lRow, lCol), _
                            _objApp.ActiveSheet.Cells(lStop, lStopCol)), _
                            _objApp.ActiveSheet.Range(txtAddress1.Text)) Is Nothing Then
                                answer = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", vbCritical, "Alert")
                                Me.Hide()
                                Exit Sub
                            End If
                        End With
                    End If
                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lRow, lCol), _
                    _objApp.ActiveSheet.Cells(lStop, lStopCol)).Select()
                    _objApp.Selection.FormulaArray = (strRtn)

                    ' The cell two rows below the block is selected first, which leaves one empty
                    ' row between the summary and the inserted map.
                    If UDF.SummaryMapMaptitude = 1 Then
                        lStop = lStop + 2
                        _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(lStop, lCol), _
                        _objApp.ActiveSheet.Cells(lStop, lCol)).Select()
                        If rangeMode = 0 Then
                            Common.InsertRouteMapMaptitude(_objApp, lngRouteOption, lngRouteCalc, New Object() {varOutPut, varOut2})
                        Else
                            Common.InsertRouteMapMaptitude(_objApp, lngRouteOption, lngRouteCalc, strAddressRng)
                        End If
                    End If

                Else
                    ' Both branches write the formula to the active cell; assigning a string that
                    ' starts with "=" to Value makes Excel store it as a formula.
                    If CheckBox1.Checked = False Then
                        _objApp.ActiveCell.Value = (strRtn)
                    Else
                        _objApp.ActiveCell.Value = (strRtn)
                        Col1 = _objApp.ActiveCell.Column
                        ' Autocopy fills down beside a key column. That column is the one to the
                        ' left of the formula, or in two-address mode the column of Address 1 when
                        ' Address 1 is a reference. A result of 0 means the formula is in column A
                        ' and has nothing to its left.
                        keyColumn = Col1 - 1
                        If rangeMode = 0 Then
                            If (TestAddress(txtAddress1.Text) = True) Then
                                keyColumn = _objApp.Range(txtAddress1.Text).Column
                            End If
                        End If

                        If (keyColumn = 0) Then
                            _objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
                            Exit Sub
                        End If

                        ' The version text is made to match the comma-decimal locale so its
                        ' numeric comparison with 12 converts correctly. Version 12 and later use
                        ' the larger sheet grid.
                        str = _objApp.Version
                        If Common.DecimalSeparator = "," Then str = Replace(str, ".", ",")

                        If str >= 12 Then
                            lMaxRow = 1048576
                            lMaxCol = 16384
                        Else
                            lMaxRow = 65536
                            lMaxCol = 256
                        End If

                        StartRow = _objApp.ActiveCell.Row

                        ' Scans down the key column from the row below the start until it finds a
                        ' blank cell, so Row2 is the last filled row. Example: start row 5 with
                        ' rows 6 and 7 filled and row 8 blank gives Row2 = 7. If row 6 is blank,
                        ' Row2 is 5 and only the active cell is filled. Reaching the sheet's last
                        ' row stops the scan at lMaxRow.
                        For i = 1 To lMaxRow
                            If (StartRow + i = (lMaxRow + 1)) Then
                                Row2 = lMaxRow
                                Exit For
                            End If
                            With CType(_objApp.ActiveWorkbook, Excel._Workbook).ActiveSheet.Cells(StartRow + i, keyColumn)
                                If Trim(.Value) = "" Then
                                    Row2 = StartRow + i - 1
                                    Exit For
                                End If
                            End With

                        Next i

                        With CType(_objApp.ActiveWorkbook, Excel._Workbook).ActiveSheet.Range(CType(_objApp.ActiveWorkbook, Excel._Workbook).ActiveSheet.Cells(StartRow, Col1), CType(_objApp.ActiveWorkbook, Excel._Workbook).ActiveSheet.Cells(Row2, Col1))
                            .Select()
                        End With

                        ' Setting Formula on a multi-cell range adjusts relative references on
                        ' each row, the same as filling down. The optional copy and paste-values
                        ' then replaces the formulas with their results, and clearing CutCopyMode
                        ' ends the copy outline.
                        _objApp.Selection.Formula = (strRtn)
                        If CheckBox2.Checked = True Then
                            _objApp.Selection.copy()
                            _objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
                            _objApp.CutCopyMode = False
                        End If

                    End If
                End If
            End If

            ' Reached only after a complete insert; every early exit above either closes, hides or
            ' leaves the dialog open.
            Close()

        Catch exception As Exception
            MessageBox.Show(exception.Message)

        Finally
            Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Tries to resolve the text as a range through the application. On Error Resume Next swallows
    ''' the error for text that is not a reference, so argReturn stays Nothing and False is
    ''' returned. Example: "A1:A10" gives True and "Home" gives False.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        Dim argReturn As Excel.Range
        On Error Resume Next
        argReturn = _objApp.Range(argCell)
        TestAddress = (argReturn IsNot Nothing)

        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Items are added in a fixed order because GetData compares SelectedIndex against fixed
    ''' numbers. A missing registry value reads as an empty string and is replaced by a default:
    ''' Quickest Route, the first calculation, and both checkboxes off.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)

        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed

        cmbRouteOption.Items.Clear()
        With cmbRouteOption.Items
            .Add("Shortest Route")
            .Add("Quickest Route")
        End With

        cmbRouteCalc.Items.Clear()
        With cmbRouteCalc.Items
            .Add("Distance in Miles")
            .Add("Distance in Kilometers")
            .Add("Driving Time in Minutes")
            .Add("Driving Time In Hours")
            .Add("Driving Time in Days")
            .Add("Stops")
            .Add("Trip Summary (miles)")
            .Add("Trip Summary (km)")
            .Add("Driving Cost")
            .Add("Insert Route Map")
        End With

        If RegistryHelper.GetValue("RouteOptionMaptitude") = "" Then
            RegistryHelper.SetValue("RouteOptionMaptitude", 1)
            cmbRouteOption.SelectedIndex = 1
        Else
            cmbRouteOption.SelectedIndex = CType(RegistryHelper.GetValue("RouteOptionMaptitude"), Single)
        End If

        If RegistryHelper.GetValue("RouteCalcMaptitude") = "" Then
            RegistryHelper.SetValue("RouteCalcMaptitude", 0)
            cmbRouteCalc.SelectedIndex = 0
        Else
            cmbRouteCalc.SelectedIndex = CType(RegistryHelper.GetValue("RouteCalcMaptitude"), Single)
        End If

        If RegistryHelper.GetValue("RouteAutoMaptitude") = "" Then
            RegistryHelper.SetValue("RouteAutoMaptitude", 0)
            ' Setting CheckBox1 fires its handler, which copies the value into CheckBox2 before
            ' CheckBox2's own saved state is applied below.
            CheckBox1.Checked = 0
        Else
            If RegistryHelper.GetValue("RouteAutoMaptitude") = "1" Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
        End If

        If RegistryHelper.GetValue("RouteTextMaptitude") = "" Then
            RegistryHelper.SetValue("RouteTextMaptitude", 0)
            CheckBox2.Checked = 0
        Else
            If RegistryHelper.GetValue("RouteTextMaptitude") = "1" Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the route settings dialog modally and disposes it afterwards. Any error is shown with
    ''' the form name as a prefix.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Using settingsForm As New RouteSettingsMaptitude()
                settingsForm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.RouteSettingsMaptitude: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally

        End Try
    End Sub

    Private Sub InsertJALRARENRouteMaptitude_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Turning autocopy on also turns convert-to-text on, and turning autocopy off clears it.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        CheckBox2.Checked = CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Clearing convert-to-text while autocopy stays on shows a warning. Checking convert-to-text
    ''' forces autocopy on; that handler then sets CheckBox2 to the value it already has.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox1.Checked = True And CheckBox2.Checked = False Then
            MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENRouteMaptitude formulas will result in additional requests to the Maptitude. If your waypoints are not changing set these formulas to text to avoid calculation delays.", vbExclamation, "Warning")
        End If

        If CheckBox2.Checked = True Then
            CheckBox1.Checked = True
        End If

    End Sub
End Class
