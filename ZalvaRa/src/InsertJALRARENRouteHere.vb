' Collects route settings and one or two addresses in a Windows Forms dialog, then writes a
' JALRARENRouteHere formula into the active Excel worksheet through the Excel application object
' handed to the constructor. The constructor fills the three choice lists and restores the last
' choices saved through RegistryHelper. The OK handler calls GetData, which saves those choices
' again, checks the inputs, builds the formula text and picks the cells it lands in. TestAddress
' is used throughout to decide whether an address box holds a worksheet reference or literal text.
' The two check boxes drive each other so that "copy as text" always implies "auto copy".
Imports JALRAREN.Data.Entities.ZipStream
Imports Microsoft.Office.Interop
Imports JALRAREN.Common
Imports JALRAREN.ZipStream.DataClient

''' <summary>
''' Dialog that builds a JALRARENRouteHere worksheet formula and writes it at the active cell,
''' either as one cell, as a block sized to the chosen calculation, or filled down beside an address
''' column.
''' </summary>
Public Class InsertJALRARENRouteHere

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Excel application the dialog writes into; set once in the constructor and used by GetData
    ''' and TestAddress for every range lookup and write.
    ''' </summary>
    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    ''' <summary>
    ''' Holds the feed name passed to the constructor through the FeedName property.
    ''' </summary>
    Private _FeedName As String

    Public Property SelectedDataFeed As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As DataFeed)
            _dataFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Reset to False at the start of GetData.
    ''' </summary>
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

    ''' <summary>
    ''' The demo notice is informational only: GetData builds and writes the formula whether or not
    ''' the notice is shown.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If UserSession.IsHereInDemo = True And UDF.IsRegistered = True Then
            MsgBox("HERE functions are running in demo mode with a 500 request maximium per session.  You must register ZalvaRa with an account having an active data maintenance subscription to remove this limitation.", vbExclamation, "HERE Demo Active")
        End If

        GetData()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs the whole OK action inside one Try, so any Excel or conversion error is shown in a
    ''' message box and Finally always restores the cursor, including on the Exit Sub paths. The two
    ''' missing-data messages leave the dialog open. Waypoint checks that jump to Leave close it.
    ''' The overwrite prompts hide it and exit without closing.
    ''' </summary>
    Private Sub GetData()

        ' -----------------------------------------------------------------
        ' Subroutine to build and enter the ZalvaRa formula into Excel
        ' -----------------------------------------------------------------

        _cancelled = False

        Dim RangeCheck As Boolean = False

        'Build the JALRARENRouteHere formula
        Dim myString As String = ""

        Try

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Literal addresses are wrapped in double quotes inside the formula. They are cleared
            ' when the text is a cell reference, so the reference goes in unquoted. For example,
            ' "Paris" and "Lyon" give =JALRARENRouteHere(0,0,0,"Paris","Lyon"), while A1:A5 alone
            ' gives =JALRARENRouteHere(0,5,0,A1:A5).
            Dim address1Quote As String = Chr(34)
            Dim address2Quote As String = Chr(34)

            Dim RouteOpt As Integer
            Dim RouteCal As Integer
            Dim TravelType As Integer
            Dim ActiveCellColumn As Long
            Dim maxRows As Long
            Dim maxColumns As Long
            Dim lastRow As Long
            Dim vCount As Long

            Dim Depart As Object

            Dim arrive As String

            Dim vArray() As Object

            Dim JALRARENMsgAns As Object
            Dim ArrayAddress As Object
            Dim intRow As Object
            Dim intColumn As Object
            Dim EndColumn As Object
            Dim EndRow As Object
            Dim RowStart As Long
            Dim LeftColumn As Long

            ' Set to 1 when Address1 names a worksheet range and Address2 is blank, meaning the
            ' range itself is the waypoint list; this selects the waypoint-count checks and the
            ' block sizes used further down.
            Dim Add2RangeTest As Integer = 0

            If UDF.HereApiKey = "" Then
                MsgBox("You must have a HERE Api key to proceed.  Enter this in ""HERE Api Settings"".", vbExclamation, "Missing Required Data")
            ElseIf txtAddress1.Text = "" Or txtAddress2.Text = "" And TestAddress(txtAddress1.Text) = False Then
                MsgBox("You must enter two addresses in order to continue.", vbExclamation, "Missing Required Data")
                If txtAddress1.Text = "" Then
                    txtAddress1.Focus()
                End If
                If txtAddress2.Text = "" Then
                    txtAddress2.Focus()
                End If
            Else

                If TestAddress(txtAddress1.Text) = True And txtAddress2.Text = "" Then
                    Add2RangeTest = 1
                End If

                'Register Registry Setting for Default Location
                RegistryHelper.SetValue("RouteOptionHere", cmbRouteOption.SelectedIndex)
                ' Each combo index is stored so the constructor can restore it the next time the
                ' dialog opens.
                RegistryHelper.SetValue("RouteCalcHere", cmbRouteCalc.SelectedIndex)
                RegistryHelper.SetValue("TravelTypeHere", cmbTravelType.SelectedIndex)

                ' Check box states are stored as 1 or 0; the constructor treats only the text "1"
                ' as checked.
                If CheckBox1.Checked = True Then
                    RegistryHelper.SetValue("RouteAutoHere", 1)
                Else
                    RegistryHelper.SetValue("RouteAutoHere", 0)
                End If

                If CheckBox2.Checked = True Then
                    RegistryHelper.SetValue("RouteTextHere", 1)
                Else
                    RegistryHelper.SetValue("RouteTextHere", 0)
                End If

                'Choose Quickest Route or Shortest Route
                Select Case cmbRouteOption.Text
                    Case "Quickest"
                        RouteOpt = 0
                    Case "Shortest"
                        RouteOpt = 1
                    ' RouteOpt keeps its default of 0, the same as Quickest, when the text matches
                    ' neither entry.
                    Case Else
                End Select

                ' List indexes go straight into the formula as numbers, so they depend on the item
                ' order set in the constructor; for example, index 5 is WayPoints and 10 is Insert
                ' Route Map.
                RouteCal = cmbRouteCalc.SelectedIndex
                TravelType = cmbTravelType.SelectedIndex

                If Add2RangeTest = 0 Then
                    Depart = txtAddress1.Text
                End If

                ' A reference in Address1 drops the quotes, so the formula refers to the cells
                ' themselves rather than to their current text.
                If TestAddress(txtAddress1.Text) = True Then
                    address1Quote = ""
                    If Add2RangeTest = 0 Then
                        Depart = _objApp.Range(txtAddress1.Text).Text
                    Else
                        Dim CheckRange As Excel.Range
                        Dim RowCol As Object
                        ' Each cell of the reference is read as displayed text, in the range's
                        ' enumeration order, to count the waypoints.
                        CheckRange = _objApp.Range(txtAddress1.Text)

                        'Resize the dimension of the Address array
                        ReDim Preserve vArray(200)

                        ' vArray starts with 201 slots, grows by 1000 whenever the count reaches
                        ' the upper bound, and is later trimmed to exactly vCount entries; for
                        ' example, a 3-cell range gives vCount 3 and a final bound of 2.
                        vCount = 0%

                        For Each RowCol In CheckRange
                            vArray(vCount) = RowCol.Text
                            vCount = vCount + 1
                            If (vCount) > UBound(vArray) Then
                                ReDim Preserve vArray(UBound(vArray) + 1000)
                            End If
                        Next

                        'Limit the number of waypoints
                        Select Case RouteCal
                            ' More than 100 cells stops the action and closes the dialog through
                            ' Leave, whatever calculation is chosen.
                            Case 5 ' WayPoints
                                If vCount > 100 Then
                                    MsgBox("Please use 100 waypoints or less.", vbExclamation, "WayPoint Maximum Reached")
                                    GoTo Leave
                                End If
                            Case Else
                                If vCount > 100 Then
                                    MsgBox("Please use 100 waypoints or less.", vbExclamation, "WayPoint Maximum Reached")
                                    GoTo Leave
                                End If
                        End Select

                        Select Case cmbTravelType.Text
                            Case "Transit"
                                If vCount > 2 Then
                                    MsgBox("Please use 2 waypoints or less when in Transit mode.", vbExclamation, "WayPoint Maximum Reached")
                                    GoTo Leave
                                End If
                            Case Else
                                Select Case RouteCal
                                    Case 5 ' WayPoints
                                        If vCount > 100 Then
                                            MsgBox("Please use 100 waypoints or less.", vbExclamation, "WayPoint Maximum Reached")
                                            GoTo Leave
                                        End If
                                    Case Else
                                        If vCount > 100 Then
                                            MsgBox("Please use 100 waypoints or less.", vbExclamation, "WayPoint Maximum Reached")
                                            GoTo Leave
                                        End If
                                End Select
                        End Select

                        ' A single cell cannot form a route on its own, because Address2 is empty
                        ' in this mode, so it is rejected and the dialog closes.
                        If vCount = 1 Then
                            MsgBox("Address1 must contain multiple waypoints when Address 2 is empty.", vbExclamation, "Missing Required Data")
                            GoTo Leave
                        End If

                        If vCount > 100 And UDF.RouteOptimizeHere = 1 Then
                            JALRARENMsgAns = MsgBox("You have requested to optimize " & vCount & " waypoints. This may take a number minutes to run. Do you wish to proceed?", MsgBoxStyle.YesNo, "Alert")
                            If JALRARENMsgAns = vbNo Then
                                GoTo Leave
                            End If
                        End If

                        ReDim Preserve vArray(vCount - 1)
                    End If
                End If

                ' Address2 gets the same treatment as Address1: its quotes are dropped when it
                ' parses as a worksheet reference.
                If txtAddress2.Text <> "" Then
                    arrive = txtAddress2.Text
                    If TestAddress(txtAddress2.Text) = True Then
                        address2Quote = ""
                        arrive = _objApp.Range(txtAddress2.Text).Text
                    End If
                End If

                If txtAddress2.Text <> "" Then
                    ' The formula carries the reference text or the quoted literal as typed, not
                    ' the cell values read above. For example, Shortest, list index 1 and Walking
                    ' with A2 and Rome give =JALRARENRouteHere(1,1,1,A2,"Rome").
                    myString = "=JALRARENRouteHere(" & RouteOpt & "," & RouteCal & "," & TravelType & "," & address1Quote & txtAddress1.Text & address1Quote & "," & address2Quote & txtAddress2.Text & address2Quote & ")"
                Else
                    myString = "=JALRARENRouteHere(" & RouteOpt & "," & RouteCal & "," & TravelType & "," & address1Quote & txtAddress1.Text & address1Quote & ")"
                End If

                intRow = _objApp.ActiveCell.Row
                intColumn = _objApp.ActiveCell.Column

                ' Excel does not allow part of an array formula to be changed. So when the active
                ' cell belongs to one, the user must agree, and the whole existing array is
                ' cleared first. Declining hides the dialog without writing anything.
                If _objApp.ActiveSheet.Cells(intRow, intColumn).HasArray = True Then
                    JALRARENMsgAns = MsgBox("This operation will overwrite an Excel formula array in the specified range. Do you wish to proceed?", MsgBoxStyle.YesNo, "Alert")
                    If JALRARENMsgAns = vbNo Then
                        Me.Hide()
                        Exit Sub
                    End If

                    ArrayAddress = _objApp.ActiveSheet.Cells(intRow, intColumn).CurrentArray.Address
                    _objApp.ActiveSheet.Range(ArrayAddress).ClearContents()
                End If

                ' Insert Route Map: the formula is entered as an array in the cell under the
                ' active cell and cleared right after, so that cell ends up empty. Its top and
                ' left position is kept in InsertMapTop and InsertMapLeft.
                If RouteCal = 10 Then
                    'Adjust the space for the JALRARENRouteHere map to start in the table cell beneath the ActiveCell
                    EndRow = intRow + 1
                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(EndRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, intColumn)).Select()

                    InsertMapTop = _objApp.ActiveCell.Top
                    InsertMapLeft = _objApp.ActiveCell.Left
                    _objApp.Selection.FormulaArray = myString
                    _objApp.Selection.ClearContents()

                ElseIf RouteCal = 5 And UDF.HereDirArray = 0 Then
                    ' WayPoints are written as a one-column array: one row per waypoint in list
                    ' mode, otherwise two rows. For example, active row 10 with four waypoints
                    ' gives EndRow 13, so rows 10 to 13.
                    If Add2RangeTest = 1 Then
                        EndRow = intRow + vCount - 1
                    Else
                        EndRow = intRow + 1
                    End If

                    If Add2RangeTest = 1 Then
                        ' In list mode the output block must not overlap the address range,
                        ' because the array would replace the addresses it reads. An overlap
                        ' aborts with the dialog hidden, and the same test recurs below with each
                        ' case's block.
                        If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, intColumn)), _objApp.ActiveSheet.Range(txtAddress1.Text)) Is Nothing Then
                        Else
                            JALRARENMsgAns = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", MsgBoxStyle.Critical, "Alert")
                            Me.Hide()
                            Exit Sub
                        End If
                    End If

                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, intColumn)).Select()
                    _objApp.Selection.FormulaArray = myString

                ElseIf (RouteCal = 6 And UDF.HereDirArray = 0) Or (RouteCal = 7 And UDF.HereDirArray = 0) Then
                    'Also account for adding real estate for JALRARENRouteHere when RouteCal = 7 (Driving Directions) with an additional 2000 rows
                    EndRow = intRow + 1999

                    ' Directions reserve a fixed one-column block of 2000 rows, from the active
                    ' row to 1999 rows below it, whatever the route length.
                    If Add2RangeTest = 1 Then
                        If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, intColumn)), _objApp.ActiveSheet.Range(txtAddress1.Text)) Is Nothing Then
                        Else
                            JALRARENMsgAns = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", MsgBoxStyle.Critical, "Alert")
                            Me.Hide()
                            Exit Sub
                        End If
                    End If

                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, intColumn)).Select()
                    _objApp.Selection.FormulaArray = myString

                ElseIf RouteCal = 8 Or RouteCal = 9 Then

                    ' Trip summaries are three columns wide. With HereWayPointList 0 (waypoints
                    ' laid out horizontally) the block has five rows. Otherwise it has five plus
                    ' one per waypoint in list mode, or seven for two addresses. For example,
                    ' active row 1 with three listed waypoints gives EndRow 8.
                    EndColumn = intColumn + 2

                    If UDF.HereWayPointList = 0 Then
                        'distribute waypoints horizontally
                        EndRow = intRow + 4
                    Else
                        If Add2RangeTest = 1 Then
                            EndRow = intRow + 4 + vCount
                        Else
                            EndRow = intRow + 6
                        End If
                    End If

                    If Add2RangeTest = 1 Then
                        If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, EndColumn)), _objApp.ActiveSheet.Range(txtAddress1.Text)) Is Nothing Then
                        Else
                            JALRARENMsgAns = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", MsgBoxStyle.Critical, "Alert")
                            Me.Hide()
                            Exit Sub
                        End If
                    End If

                    ' The summary map anchor is the cell two rows below the block, leaving one
                    ' blank row between them. It is selected only to read its position; the block
                    ' is selected afterwards for the write.
                    If UDF.HereSummaryMap = 1 Then
                        _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(EndRow + 2, intColumn), _objApp.ActiveSheet.Cells(EndRow + 2, intColumn)).Select()
                        'Track the upper left coordinate of the cell for insertion of the Summary Map
                        InsertMapTop = _objApp.ActiveCell.Top
                        InsertMapLeft = _objApp.ActiveCell.Left
                    End If

                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(intRow, intColumn), _objApp.ActiveSheet.Cells(EndRow, EndColumn)).Select()
                    _objApp.Selection.FormulaArray = myString

                Else
                    ' Every other calculation, and WayPoints or Directions when UDF.HereDirArray
                    ' is not 0, is written as an ordinary formula rather than as an array.
                    If CheckBox1.Checked = False Then
                        'Check If AutoCopy is set. If not, just write the first cell
                        _objApp.ActiveCell.Value = myString
                    Else
                        'Set JALRAREN formula to first cell
                        _objApp.ActiveCell.Value = myString
                        ActiveCellColumn = _objApp.ActiveCell.Column
                        ' The column that decides how far to fill is the one left of the active
                        ' cell, or the first column of the Address1 reference when there is one.
                        LeftColumn = ActiveCellColumn - 1
                        If txtAddress1.Text = "" Then
                        Else
                            If TestAddress(txtAddress1.Text) = True Then
                                LeftColumn = _objApp.Range(txtAddress1.Text).Column
                            End If
                        End If

                        ' Column 0 arises only when the active cell is in column A and Address1 is
                        ' not a reference; the message is written into the cell itself and the
                        ' dialog stays open.
                        If LeftColumn = 0 Then
                            _objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
                            Exit Sub
                        End If

                        ' Version text such as 16.0 is turned into a number to choose the sheet
                        ' size. Under a comma decimal separator the dot is replaced first so that
                        ' CDbl can read it, and 12 or above means the larger grid.
                        Dim ExcVer As String = _objApp.Version
                        If (DecimalSeparator = ",") Then
                            ExcVer = Replace(ExcVer, ".", ",")
                        End If
                        If CDbl(ExcVer) >= 12 Then
                            maxRows = 1048576
                            maxColumns = 16384
                        Else
                            maxRows = 65536
                            maxColumns = 256
                        End If

                        RowStart = _objApp.ActiveCell.Row

                        ' Walks down from the row below the start to the first cell in the
                        ' deciding column whose trimmed value is empty, and sets lastRow to the
                        ' row above it. For example, start C5 with B6 to B9 filled and B10 blank
                        ' gives lastRow 9, while a blank B6 fills only C5. Reaching the sheet's
                        ' last row stops there.
                        For Count As Integer = 1 To maxRows Step 1

                            'Need to test for bottom of sheet
                            If RowStart + Count = maxRows + 1 Then
                                lastRow = maxRows
                                Exit For
                            End If

                            If Trim((_objApp.ActiveWorkbook.ActiveSheet.Cells(RowStart + Count, LeftColumn).Value)) = "" Then
                                lastRow = RowStart + Count - 1
                                Exit For
                            End If

                        Next Count

                        ' Assigning one formula to the whole range lets Excel shift its relative
                        ' references row by row, so a reference such as B5 becomes B6, B7 and so
                        ' on down the block.
                        _objApp.ActiveWorkbook.ActiveSheet.Range(_objApp.ActiveWorkbook.ActiveSheet.Cells(RowStart, ActiveCellColumn), _objApp.ActiveWorkbook.ActiveSheet.Cells(lastRow, ActiveCellColumn)).Select()
                        _objApp.Selection.Formula = myString

                        'Set AutoCopy to Text
                        If CheckBox2.Checked = True Then
                            ' Copying and pasting values over the same selection replaces the
                            ' formulas with their current results, so later sorting or filtering
                            ' does not send them to the service again. Clearing CutCopyMode then
                            ' removes the copy marquee.
                            _objApp.Selection.copy()
                            _objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
                            _objApp.CutCopyMode = False
                        End If

                    End If

                End If

' Reached after a normal write or by GoTo from the waypoint checks; either way the dialog closes.
Leave:

                Me.Close()

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when Excel accepts the text as a range reference and False on any error raised
    ''' by the lookup. So A1:A5 counts as a reference while Paris does not, and a defined name
    ''' counts as a reference too.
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
    ''' Fills the lists in a fixed order, because GetData passes their indexes straight into the
    ''' formula, then restores the saved choices. When a saved value is missing, 0 is written and
    ''' the first item is selected.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)

        InitializeComponent()

        _objApp = objApp
        FeedName = JALRARENDataFeed

        cmbRouteOption.Items.Clear()
        With cmbRouteOption.Items
            .Add("Quickest")
            .Add("Shortest")
        End With

        cmbRouteCalc.Items.Clear()
        With cmbRouteCalc.Items
            .Add("Distance in Miles")
            .Add("Distance in Kilometers")
            .Add("Travel Duration in Minutes")
            .Add("Travel Duration In Hours")
            .Add("Travel Duration Days")
            .Add("WayPoints")
            .Add("Directions in Miles")
            .Add("Directions in Kilometers")
            .Add("Trip Summary (miles)")
            .Add("Trip Summary (km)")
            .Add("Insert Route Map")
        End With

        cmbTravelType.Items.Clear()
        With cmbTravelType.Items
            .Add("Driving")
            .Add("Walking")
            .Add("Truck")
        End With

        If RegistryHelper.GetValue("RouteOptionHere") = "" Then
            RegistryHelper.SetValue("RouteOptionHere", 0)
            Me.cmbRouteOption.SelectedIndex = 0
        Else
            ' Saved values are converted through CSng and then CInt before being used as an index.
            Me.cmbRouteOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("RouteOptionHere")))
        End If

        If RegistryHelper.GetValue("RouteCalcHere") = "" Then
            RegistryHelper.SetValue("RouteCalcHere", 0)
            Me.cmbRouteCalc.SelectedIndex = 0
        Else
            Me.cmbRouteCalc.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("RouteCalcHere")))
        End If

        If RegistryHelper.GetValue("TravelTypeHere") = "" Then
            RegistryHelper.SetValue("TravelTypeHere", 0)
            Me.cmbTravelType.SelectedIndex = 0
        Else
            Me.cmbTravelType.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("TravelTypeHere")))
        End If

        If RegistryHelper.GetValue("RouteAutoHere") = "" Then
            RegistryHelper.SetValue("RouteAutoHere", 0)
            Me.CheckBox1.Checked = 0
        Else
            ' Only the exact text "1" checks the box; any other saved value leaves it unchecked.
            If RegistryHelper.GetValue("RouteAutoHere") = "1" Then
                Me.CheckBox1.Checked = True
            Else
                Me.CheckBox1.Checked = 0
            End If
        End If

        If RegistryHelper.GetValue("RouteTextHere") = "" Then
            RegistryHelper.SetValue("RouteTextHere", 0)
            Me.CheckBox2.Checked = 0
        Else
            If RegistryHelper.GetValue("RouteTextHere") = "1" Then
                Me.CheckBox2.Checked = True
            Else
                Me.CheckBox2.Checked = 0
            End If
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Try


            ' The route settings dialog opens modally and is disposed by Using when it closes; any
            ' error is shown with the class name in front.
            Using frm As New HereRouteSettings

                frm.ShowDialog()
            End Using

        Catch ex As Exception

            MessageBox.Show("ZalvaRa.InsertJALRARENRouteHere: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Auto copy and copy as text move together: turning auto copy on also ticks text, and turning
    ''' it off clears text.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

        If Me.CheckBox1.Checked = True Then
            Me.CheckBox2.Checked = 1
        Else
            Me.CheckBox2.Checked = 0
        End If

    End Sub

    ''' <summary>
    ''' Unticking text while auto copy stays on only shows a warning and does not undo the change.
    ''' Ticking text forces auto copy on, because the conversion to text is applied only inside the
    ''' auto copy fill.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        If Me.CheckBox1.Checked = True And Me.CheckBox2.Checked = False Then
            MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENRouteHere formulas will result in requests to the HERE Api Service. If your waypoints are not changing set these formulas to text to avoid this and possible additional fees.", vbExclamation, "Warning")
        End If

        If Me.CheckBox2.Checked = True Then
            Me.CheckBox1.Checked = True
        End If

    End Sub
End Class
