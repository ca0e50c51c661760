''' <summary>
''' Gathers either a start and end address or a worksheet range of waypoints, plus a route option
''' and a calculation type, and turns them into a route map or a JALRARENRouteMP worksheet formula.
''' The constructor fills both combo boxes and restores their last indexes from the registry. OK
''' runs GetData, which saves those indexes back, maps the chosen option to a numeric code and uses
''' TestAddress to tell cell references from literal addresses. GetData then either hands the
''' addresses to Common.InsertRouteMap or builds formula text and writes it into the active cell, or
''' as an array formula over a block sized by the calculation and the UDF flags. The settings button
''' opens a RouteSettings dialog for the add-in instance captured in the constructor.
''' </summary>
Public Class InsertJALRARENRouteMP
#Region "Member Fields"
    ''' <summary>
    ''' Add-in instance captured in the constructor and passed on to the RouteSettings dialog.
    ''' </summary>
    Dim _addin As Object
    ''' <summary>
    ''' Excel application whose ranges, active cell and selection GetData reads and writes.
    ''' </summary>
    Dim _objApp As Excel._Application
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
    Dim _cancelled As Boolean
    ''' <summary>
    ''' Backing field for FeedName, set from the constructor's feed argument.
    ''' </summary>
    Dim _FeedName As String

#End Region

#Region "Public Properties"
    Property SelectedDataFeed() As JALRAREN.Data.Entities.ZipStream.DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal Value As JALRAREN.Data.Entities.ZipStream.DataFeed)
            _dataFeed = Value
        End Set
    End Property
    Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal Value As Boolean)
            _cancelled = Value
        End Set
    End Property
    Property FeedName() As String
        Get
            Return _FeedName
        End Get
        Set(ByVal Value As String)
            _FeedName = Value
        End Set
    End Property
#End Region
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()

    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub
    ''' <summary>
    ''' Validates the input, saves the combo choices and produces the output. Each early exit
    ''' follows a message box, any exception is shown in a message box, and the Finally block always
    ''' restores the cursor.
    ''' </summary>
    Private Sub GetData()
        Dim intoption As Integer
        Dim varAddress1 As Object
        Dim strAddress2 As String
        Dim delimitera As String
        Dim delimiterb As String
        Dim intCalc As Integer
        ' 0 means two separate addresses; 1 means the first box names a range of waypoints and the
        ' second box is empty.
        Dim AddressRange As Integer = 0
        Dim FormulaText As String = ""
        Dim varInputList() As Object
        Dim varr As Excel.Range
        Dim i As Long
        Dim varrw As Object
        Dim response As Object
        Dim activeRow As Object
        Dim varcol As Object
        Dim arrayAddress As Object
        Dim lastRow As Object
        Dim lastCol As Object

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Both delimiters start as a double quote so literal addresses are quoted inside the
            ' formula. Each one is cleared when its box holds a cell reference, so the formula
            ' points at the cell instead: A1 and Paris give =JALRARENRouteMP(0,0,A1,"Paris").
            delimitera = Chr(34)
            delimiterb = Chr(34)

            ' Because And binds tighter than Or, this rejects an empty first box, or an empty
            ' second box when the first box is not a range reference.
            If txtAddress1.Text = "" Or txtAddress2.Text = "" And TestAddress(txtAddress1.Text) = False Then
                MsgBox("You must enter two addresses in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                If txtAddress1.Text = "" Then
                    txtAddress1.Focus()
                End If
                If txtAddress2.Text = "" Then
                    txtAddress2.Focus()
                End If
                Exit Sub
            End If


            If TestAddress(txtAddress1.Text) = True And txtAddress2.Text = "" Then
                AddressRange = 1
            End If


            ' The indexes are saved before the remaining checks, so the constructor restores them
            ' on the next open even if this run stops early.
            RegistryHelper.SetValue("RouteOption", CStr(cmbRouteOption.SelectedIndex))
            RegistryHelper.SetValue("RouteCalc", CStr(cmbRouteCalc.SelectedIndex))

            'assign value
            Select Case cmbRouteOption.Text
                ' The option codes don't follow the list order: Preferred is 2, Quickest is 0 and
                ' Shortest is 1. No match leaves intoption at 0.
                Case "Preferred Route"
                    intoption = 2
                Case "Quickest Route"
                    intoption = 0
                Case "Shortest Route"
                    intoption = 1
            End Select
            ' Raw list index of the calculation; it is shifted later for formulas.
            intCalc = cmbRouteCalc.SelectedIndex
            If AddressRange = 0 Then
                varAddress1 = txtAddress1.Text
            End If
            ' A reference in the first box is read from the sheet. A single address takes the
            ' cell's displayed text, while a waypoint range copies each cell's text in range
            ' order.
            If TestAddress(txtAddress1.Text) = True Then
                delimitera = ""
                If AddressRange = 0 Then
                    varAddress1 = (_objApp.Range(txtAddress1.Text).Text)
                Else
                    varr = _objApp.Range(txtAddress1.Text)
                    ' The buffer starts with 201 slots and grows by 1000 whenever it fills, so
                    ' counting continues past the limit and i ends as the total cell count.
                    ReDim Preserve varInputList(0 To 200)
                    i = 0
                    For Each varrw In varr
                        varInputList(i) = varrw.Text
                        i = i + 1
                        If i > UBound(varInputList) Then
                            ReDim Preserve varInputList(0 To UBound(varInputList) + 1000)
                        End If
                    Next varrw
                    ' Only 2 to 200 waypoints are accepted. More than five waypoints with
                    ' UDF.RouteOptimize set to 1 ask for confirmation first.
                    If i > 200 Then
                        MsgBox("Please use 200 waypoints or less.", MsgBoxStyle.Exclamation, "WayPoint Maximum Reached")
                        Me.Close()
                        Exit Sub
                    ElseIf i = 1 Then
                        MsgBox("Address1 must contain multiple waypoints when" & " Address 2 is empty.", MsgBoxStyle.Exclamation, "Missing Required Data")
                        Me.Close()
                        Exit Sub
                    ElseIf i > 5 And UDF.RouteOptimize = 1 Then
                        response = (MsgBox("You have requested to optimize " & i & " waypoints. This may take a number minutes to run. Do you wish to proceed?", MsgBoxStyle.YesNo, "Alert"))
                        If response = vbNo Then
                            Me.Close()
                            Exit Sub
                        End If
                    End If
                    ' Trim to exactly i entries; for example, a 12-cell range leaves indexes 0 to
                    ' 11.
                    ReDim Preserve varInputList(0 To CInt(i - 1))
                End If
            End If
            ' A reference in the second box contributes the cell's displayed text to the map call,
            ' while the formula keeps the reference itself.
            If txtAddress2.Text <> "" Then
                strAddress2 = txtAddress2.Text
                If TestAddress(txtAddress2.Text) = True Then
                    delimiterb = ""
                    strAddress2 = _objApp.Range(txtAddress2.Text).Text
                End If
            End If
            ' The map item goes straight to Common.InsertRouteMap with either the two addresses or
            ' the waypoint list, and no formula is written.
            If cmbRouteCalc.Text = "Insert Route Map" Then
                If AddressRange = 0 Then
                    Common.InsertRouteMap(_objApp, intoption, New Object() {varAddress1, strAddress2})
                Else
                    Common.InsertRouteMap(_objApp, intoption, varInputList)
                End If
            Else
                ' The formula's calculation index skips the map item at list index 6. Directions
                ' in Miles 7 becomes 6, Directions in Kilometers 8 becomes 7, WayPoints 9 becomes
                ' 8, Trip Duration 10 becomes 9, and the trip summaries 11 and 12 become 10 and
                ' 11.
                If intCalc > 6 Then
                    intCalc = intCalc - 1
                End If
                If txtAddress2.Text <> "" Then
                    ' The arguments are option code, calculation index, first address and second
                    ' address, each address quoted unless it is a cell reference; with the second
                    ' box empty, only the first address is passed.
                    FormulaText = "=JALRARENRouteMP(" & intoption & "," & intCalc & "," & delimitera & txtAddress1.Text _
                    & delimitera & "," & delimiterb & txtAddress2.Text & delimiterb & ")"
                Else
                    FormulaText = "=JALRARENRouteMP(" & intoption & "," & intCalc & "," & delimitera & txtAddress1.Text _
                    & delimitera & ")"
                End If

                'grab active cell coordinates (Row & Column) store in variables
                activeRow = _objApp.ActiveCell.Row
                varcol = _objApp.ActiveCell.Column
                'Detects Array and asks to proceed if one does exists
                If _
                _objApp.ActiveSheet.Cells(activeRow, varcol).HasArray = True Then
                    ' If the active cell belongs to an array formula, the whole array is cleared
                    ' after confirmation, because Excel cannot change only part of an array.
                    response = (MsgBox("This operation will overwrite an Excel formula array in the specified " & "range. Do you wish to proceed?", MsgBoxStyle.YesNo, "Alert"))
                    If response = vbNo Then
                        Me.Hide()
                        Exit Sub
                    Else
                        arrayAddress = _objApp.ActiveSheet.Cells(activeRow, varcol).CurrentArray.Address
                        _objApp.ActiveSheet.Range(arrayAddress).ClearContents()
                    End If
                End If

                ' WayPoints with UDF.DirArray at 0 fills a one-column array down from the active
                ' cell. It uses one row per waypoint in range mode (5 waypoints starting at row 3
                ' span rows 3 to 7), otherwise two rows.
                If intCalc = 8 And UDF.DirArray = 0 Then
                    If AddressRange = 1 Then
                        lastRow = activeRow + i - 1
                    Else
                        lastRow = activeRow + 1
                    End If
                    ' In range mode the output block must not overlap the waypoint range, since
                    ' writing it would overwrite the inputs the formula reads.
                    If AddressRange = 1 Then
                        If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(activeRow, varcol), _
                        _objApp.ActiveSheet.Cells(lastRow, varcol)), _objApp.ActiveSheet.Range(txtAddress1.Text)) IsNot Nothing Then
                            response = (MsgBox("This operation will overwrite your address range. Please select " & "another cell and try again.", MsgBoxStyle.Critical, "Alert"))
                            Me.Hide()
                            Exit Sub
                        End If
                    End If
                    ' Selecting the block and then assigning FormulaArray enters one array formula
                    ' across every cell of it.
                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells _
                    (activeRow, varcol), _objApp.ActiveSheet.Cells(lastRow, varcol)). _
                    Select()
                    _objApp.Selection.FormulaArray = FormulaText


                ElseIf (intCalc = 7 And UDF.DirArray = 0) Or (intCalc = 6 And UDF.DirArray = 0) Then
                    ' Directions with UDF.DirArray at 0 reserve a fixed 1000-row column, from
                    ' activeRow to activeRow + 999.
                    lastRow = activeRow + 999
                    If AddressRange = 1 Then
                        If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(activeRow, varcol), _
                        _objApp.ActiveSheet.Cells(lastRow, varcol)), _objApp.ActiveSheet.Range(txtAddress1.Text)) IsNot Nothing Then
                            response = MsgBox("This operation will overwrite your address range. Please select another cell and try again.", MsgBoxStyle.Critical, "Alert")
                            Me.Hide()
                            Exit Sub
                        End If
                    End If
                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells _
                    (activeRow, varcol), _objApp.ActiveSheet.Cells(lastRow, varcol)). _
                    Select()
                    _objApp.Selection.FormulaArray = FormulaText
                ElseIf intCalc = 10 Or intCalc = 11 Then
                    ' Trip summaries take a three-column block. It is five rows tall when
                    ' UDF.WayPointList is 0; otherwise it is five rows plus one per waypoint in
                    ' range mode, or seven rows for two addresses.
                    lastCol = varcol + 2
                    If UDF.WayPointList = 0 Then
                        lastRow = activeRow + 4
                    Else
                        If AddressRange = 1 Then
                            lastRow = activeRow + 4 + i
                        Else
                            lastRow = activeRow + 6
                        End If
                    End If
                    If AddressRange = 1 Then
                        If _objApp.Intersect(_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(activeRow, _
                        varcol), _objApp.ActiveSheet.Cells(lastRow, lastCol)), _
                        _objApp.ActiveSheet.Range(txtAddress1.Text)) IsNot Nothing Then
                            response = (MsgBox("This operation will overwrite your address range. " & "Please select another cell and try again.", MsgBoxStyle.Critical, "Alert"))
                            Me.Hide()
                            Exit Sub
                        End If
                    End If
                    _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells _
                    (activeRow, varcol), _objApp.ActiveSheet.Cells(lastRow, lastCol)). _
                    Select()

                    _objApp.Selection.FormulaArray = FormulaText
                    ' With UDF.SummaryMap set to 1, the cell two rows below the block's last row
                    ' is selected before Common.InsertRouteMap runs, leaving one empty row between
                    ' block and map.
                    If UDF.SummaryMap = 1 Then
                        lastRow = lastRow + 2
                        _objApp.ActiveSheet.Range _
                        (_objApp.ActiveSheet.Cells(lastRow, varcol), _
                        _objApp.ActiveSheet.Cells(lastRow, varcol)).Select()
                        If AddressRange = 0 Then
                            Common.InsertRouteMap(_objApp, intoption, New Object() {varAddress1, strAddress2})
                        Else
                            Common.InsertRouteMap(_objApp, intoption, varInputList)
                        End If
                    End If
                Else
                    ' Every other calculation, and directions or WayPoints when UDF.DirArray is
                    ' not 0, goes into the active cell alone; assigning text that starts with =
                    ' enters it as a formula.
                    _objApp.ActiveCell.Value = FormulaText
                End If
            End If
            ' The form closes only on success; an exception skips this line and leaves the form
            ' open.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether Excel accepts the text as a range reference. Any error from Range is
    ''' skipped, leaving r as Nothing and the result False.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        Dim r As Excel.Range
        On Error Resume Next
        r = _objApp.Range(argCell)
        TestAddress = Not (r Is Nothing)

        On Error GoTo 0
    End Function
    ''' <summary>
    ''' Stores the Excel application and the add-in instance, fills both lists in a fixed order and
    ''' restores the last selected indexes. GetData's index arithmetic depends on this calculation
    ''' list order.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _objApp = objApp
        _addin = AddinModule.CurrentInstance
        Me.FeedName = JALRARENDataFeed

        Me.cmbRouteOption.Items.Clear()
        'Populate the route options combobox
        With cmbRouteOption.Items
            .Add("Preferred Route")
            .Add("Shortest Route")
            .Add("Quickest Route")
        End With

        Me.cmbRouteCalc.Items.Clear()
        'Populate the route calculations combobox
        With cmbRouteCalc.Items
            .Add("Distance in Miles")
            .Add("Distance in Kilometers")
            .Add("Driving Time in Minutes")
            .Add("Driving Time In Hours")
            .Add("Driving Time in Days")
            .Add("Driving Cost")
            .Add("Insert Route Map")
            .Add("Directions in Miles")
            .Add("Directions in Kilometers")
            .Add("WayPoints")
            .Add("Trip Duration in Hours")
            .Add("Trip Summary (miles)")
            .Add("Trip Summary (km)")
        End With

        'retrieve settings from registry
        If RegistryHelper.GetValue("RouteOption") = "" Then
            RegistryHelper.SetValue("RouteOption", CStr(2))
            cmbRouteOption.SelectedIndex = 2
        Else
            cmbRouteOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("RouteOption")))
        End If

        If RegistryHelper.GetValue("RouteCalc") = "" Then
            RegistryHelper.SetValue("RouteCalc", CStr(0))
            cmbRouteCalc.SelectedIndex = 0
        Else
            cmbRouteCalc.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("RouteCalc")))
        End If
    End Sub

    ''' <summary>
    ''' Opens the route settings dialog for the add-in; errors are shown with a
    ''' ZalvaRa.RouteSettings prefix instead of propagating.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            Using settings As New RouteSettings(_addin, Nothing)
                settings.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.RouteSettings: " + ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Sub

    Private Sub InsertJALRARENRouteMP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
