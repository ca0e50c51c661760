Imports JALRAREN.Data.Entities.ZipStream
Imports Microsoft.Office.Interop

''' <summary>
''' Dialog that builds a JALRARENRouteGoogle formula and writes it at the active cell, either as one
''' cell, as a block sized to the chosen calculation, or filled down beside an address column. The
''' route map and the summary map are inserted by the formula at the position set here.
''' </summary>
Public Class InsertJALRARENRouteGoogle

    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String

    Public Property SelectedDataFeed As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As DataFeed)
            _dataFeed = value
        End Set
    End Property

    Public Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    Public Property FeedName As String
        Get
            Return _FeedName
        End Get
        Set(value As String)
            _FeedName = value
        End Set
    End Property

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The demo notice is only a warning; the formula is built anyway.
        If UserSession.IsGoogleInDemo And UDF.IsRegistered Then
            MsgBox("Google functions are running in demo mode with a 500 request maximium per session.  " &
                   "You must register ZalvaRa with an account having an active data maintenance subscription to remove this limitation.",
                   MsgBoxStyle.Exclamation, "Google Demo Active")
        End If
        GetData()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub GetData()
        _cancelled = False
        Dim myString As String
        ' Literal addresses are quoted in the formula; a cell reference or range goes in unquoted.
        Dim address1Quote As String = Chr(34)
        Dim address2Quote As String = Chr(34)
        Dim RouteCal As Integer, TravelType As Integer
        Dim vCount As Long
        Dim intRow As Long, intColumn As Long, EndRow As Long, EndColumn As Long
        Dim Add2RangeTest As Integer = 0

        Try
            Me.Cursor = Cursors.WaitCursor

            If UDF.GoogleApiKey = "" Then
                MsgBox("You must have a Google Maps Platform Api key to proceed.  Enter this in ""Google Api Settings"".", vbExclamation, "Missing Required Data")
                Exit Sub
            ElseIf txtAddress1.Text = "" Or txtAddress2.Text = "" And TestAddress(txtAddress1.Text) = False Then
                MsgBox("You must enter two addresses in order to continue.", vbExclamation, "Missing Required Data")
                If txtAddress1.Text = "" Then txtAddress1.Focus()
                If txtAddress2.Text = "" Then txtAddress2.Focus()
                Exit Sub
            End If

            ' Add2RangeTest = 1 means every waypoint comes from the Address1 range.
            If TestAddress(txtAddress1.Text) = True And txtAddress2.Text = "" Then Add2RangeTest = 1

            RegistryHelper.SetValue("RouteCalcGoogle", cmbRouteCalc.SelectedIndex)
            RegistryHelper.SetValue("TravelTypeGoogle", cmbTravelType.SelectedIndex)
            RegistryHelper.SetValue("RouteAutoGoogle", If(CheckBox1.Checked, 1, 0))
            RegistryHelper.SetValue("RouteTextGoogle", If(CheckBox2.Checked, 1, 0))

            ' The list positions are the codes of the formula: travel type 0 driving, 1 walking, 2
            ' bicycling, 3 two-wheeler; calculation 0 to 10 as listed in New (5 WayPoints, 6 and 7
            ' Directions, 8 and 9 Trip Summary, 10 Route Map).
            RouteCal = Math.Max(cmbRouteCalc.SelectedIndex, 0)
            TravelType = Math.Max(cmbTravelType.SelectedIndex, 0)

            If TestAddress(txtAddress1.Text) = True Then
                address1Quote = ""
                If Add2RangeTest = 1 Then
                    vCount = _objApp.Range(txtAddress1.Text).Count
                    If vCount > 25 Then
                        MsgBox("Please use 25 waypoints or less.", vbExclamation, "WayPoint Maximum Reached")
                        GoTo Leave
                    ElseIf vCount = 1 Then
                        MsgBox("Address1 must contain multiple waypoints when Address 2 is empty.", vbExclamation, "Missing Required Data")
                        GoTo Leave
                    End If
                End If
            End If
            If txtAddress2.Text <> "" AndAlso TestAddress(txtAddress2.Text) = True Then address2Quote = ""

            ' For example =JALRARENRouteGoogle(0,0,"Seattle, WA","Portland, OR") or, for a range,
            ' =JALRARENRouteGoogle(5,0,A1:A5).
            myString = "=JALRARENRouteGoogle(" & RouteCal & "," & TravelType & "," & address1Quote & txtAddress1.Text & address1Quote
            If txtAddress2.Text <> "" Then myString &= "," & address2Quote & txtAddress2.Text & address2Quote
            myString &= ")"

            intRow = _objApp.ActiveCell.Row
            intColumn = _objApp.ActiveCell.Column

            If _objApp.ActiveSheet.Cells(intRow, intColumn).HasArray = True Then
                If MsgBox("This operation will overwrite an Excel formula array in the specified range. Do you wish to proceed?", MsgBoxStyle.YesNo, "Alert") = vbNo Then
                    Me.Hide()
                    Exit Sub
                End If
                _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn).CurrentArray.Address).ClearContents()
            End If

            EndColumn = intColumn
            If RouteCal = 10 Then
                ' JALRARENRouteGoogle inserts the route map at InsertMapTop/InsertMapLeft. The
                ' formula runs once in the cell below the active cell, which is then cleared.
                _objApp.ActiveSheet.Cells(intRow + 1, intColumn).Select()
                InsertMapTop = _objApp.ActiveCell.Top
                InsertMapLeft = _objApp.ActiveCell.Left
                _objApp.Selection.FormulaArray = myString
                _objApp.Selection.ClearContents()
                GoTo Leave
            ElseIf RouteCal = 5 And UDF.GoogleDirArray = 0 Then
                ' One row per waypoint, or two rows for two addresses.
                EndRow = If(Add2RangeTest = 1, intRow + vCount - 1, intRow + 1)
            ElseIf (RouteCal = 6 Or RouteCal = 7) And UDF.GoogleDirArray = 0 Then
                EndRow = intRow + 1999
            ElseIf RouteCal = 8 Or RouteCal = 9 Then
                ' Summary blocks are 3 columns wide: 5 rows with waypoints listed across, else 5
                ' plus one per waypoint.
                EndColumn = intColumn + 2
                If UDF.GoogleWayPointList = 0 Then
                    EndRow = intRow + 4
                Else
                    EndRow = If(Add2RangeTest = 1, intRow + 4 + vCount, intRow + 6)
                End If
            Else
                EndRow = 0
            End If

            If EndRow > 0 Then
                ' An array block may not cover its own address range.
                If Add2RangeTest = 1 Then
                    If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, EndColumn)), _objApp.ActiveSheet.Range(txtAddress1.Text)) IsNot Nothing Then
                        MsgBox("This operation will overwrite your address range. Please select another cell and try again.", MsgBoxStyle.Critical, "Alert")
                        Me.Hide()
                        Exit Sub
                    End If
                End If

                If (RouteCal = 8 Or RouteCal = 9) And UDF.GoogleSummaryMap = 1 Then
                    ' JALRARENRouteGoogle puts the summary map two rows below the block.
                    InsertMapTop = _objApp.ActiveSheet.Cells(EndRow + 2, intColumn).Top
                    InsertMapLeft = _objApp.ActiveSheet.Cells(EndRow + 2, intColumn).Left
                End If

                _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, EndColumn)).Select()
                _objApp.Selection.FormulaArray = myString
            Else
                _objApp.ActiveCell.Value = myString
                If CheckBox1.Checked = True Then FillDown(myString)
            End If

Leave:
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Fills the formula down from the active cell as far as the column to its left (or the
    ''' Address1 reference's column) holds data, then optionally turns the results into values.
    ''' </summary>
    Private Sub FillDown(myString As String)
        Dim ActiveCellColumn As Long = _objApp.ActiveCell.Column
        Dim LeftColumn As Long = ActiveCellColumn - 1
        Dim RowStart As Long = _objApp.ActiveCell.Row
        Dim maxRows As Long, lastRow As Long

        If TestAddress(txtAddress1.Text) = True Then LeftColumn = _objApp.Range(txtAddress1.Text).Column
        If LeftColumn = 0 Then
            _objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
            Exit Sub
        End If

        Dim ExcVer As String = _objApp.Version
        If DecimalSeparator = "," Then ExcVer = Replace(ExcVer, ".", ",")
        maxRows = If(CDbl(ExcVer) >= 12, 1048576, 65536)

        For Count As Integer = 1 To maxRows
            If RowStart + Count = maxRows + 1 Then
                lastRow = maxRows
                Exit For
            End If
            If Trim(_objApp.ActiveWorkbook.ActiveSheet.Cells(RowStart + Count, LeftColumn).Value) = "" Then
                lastRow = RowStart + Count - 1
                Exit For
            End If
        Next

        _objApp.ActiveWorkbook.ActiveSheet.Range(_objApp.ActiveWorkbook.ActiveSheet.Cells(RowStart, ActiveCellColumn), _objApp.ActiveWorkbook.ActiveSheet.Cells(lastRow, ActiveCellColumn)).Select()
        _objApp.Selection.Formula = myString
        If CheckBox2.Checked = True Then
            _objApp.Selection.copy()
            _objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
            _objApp.CutCopyMode = False
        End If
    End Sub

    ''' <summary>
    ''' True when Excel's Range accepts the text (an A1 address or a defined name).
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        Dim Xrg As Excel.Range
        On Error GoTo ErrHnd
        Xrg = _objApp.Range(argCell)
        TestAddress = True
        Exit Function
ErrHnd:
        TestAddress = False
    End Function

    ''' <summary>
    ''' Fills the option lists, then restores the last choices from the registry (0 when unset).
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed

        cmbRouteCalc.Items.Clear()
        cmbRouteCalc.Items.AddRange(New Object() {"Distance in Miles", "Distance in Kilometers", "Travel Duration in Minutes",
                                    "Travel Duration In Hours", "Travel Duration Days", "WayPoints", "Directions in Miles",
                                    "Directions in Kilometers", "Trip Summary (miles)", "Trip Summary (km)", "Insert Route Map"})
        cmbTravelType.Items.Clear()
        cmbTravelType.Items.AddRange(New Object() {"Driving", "Walking", "Bicycling", "Two-Wheeler"})

        For Each key As String In {"RouteCalcGoogle", "TravelTypeGoogle", "RouteAutoGoogle", "RouteTextGoogle"}
            If RegistryHelper.GetValue(key) = "" Then RegistryHelper.SetValue(key, 0)
        Next
        cmbRouteCalc.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("RouteCalcGoogle")))
        cmbTravelType.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("TravelTypeGoogle")))
        CheckBox1.Checked = RegistryHelper.GetValue("RouteAutoGoogle") = "1"
        CheckBox2.Checked = RegistryHelper.GetValue("RouteTextGoogle") = "1"
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Using frm As New GoogleRouteSettings
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.InsertJALRARENRouteGoogle: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        CheckBox2.Checked = CheckBox1.Checked
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox1.Checked = True And CheckBox2.Checked = False Then
            MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENRouteGoogle formulas will result in requests to the Google Maps Platform Api Service. If your waypoints are not changing set these formulas to text to avoid this and possible additional fees.", vbExclamation, "Warning")
        End If
        If CheckBox2.Checked = True Then CheckBox1.Checked = True
    End Sub
End Class
