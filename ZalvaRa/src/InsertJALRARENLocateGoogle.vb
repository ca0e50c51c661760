' Collects an address in a dialog and either writes a JALRARENLocateGoogle worksheet formula into
' the active cell, optionally copying it down and freezing it as values, or passes the address to
' Common to draw a location or routing map. The constructor fills both lists and restores the last
' choices from registry keys. The OK button runs GetData, which validates input, saves the choices
' back to the same keys, and uses TestAddress to turn cell references into cell text or unquoted
' formula arguments before branching to the map or formula path. The checkbox handlers keep the
' fill-down and as-text options consistent.
Option Explicit On
Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' This dialog builds a JALRARENLocateGoogle formula for the active cell, with optional fill-down,
''' or inserts a location or routing map.
''' </summary>
Public Class InsertJALRARENLocateGoogle
    ''' <summary>
    ''' Excel application supplied by the caller; every range lookup, cell write and selection in
    ''' the dialog goes through it.
    ''' </summary>
    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String


    Public Property SelectedDataFeed As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(value As DataFeed)
            _dataFeed = value
        End Set
    End Property
    Public Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
        Set(value As Boolean)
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
        ' The demo notice only informs the user: GetData runs whether or not it is shown.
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

        'Sub to create the JALRARENLocateGoogle formula and insert it into the cell location selected
        'by the user
        '------------------------------------------------------------

        Dim arg1 As Integer
        Dim c As String
        Dim arg2 As String
        Dim arg3 As String
        Dim arg4 As String
        Dim arg5 As String
        Dim arg6 As String
        ' z1 to z4 each start as one double-quote character and wrap the matching text as a string
        ' literal in the formula. A field is set to empty when its text is a valid range
        ' reference, so the formula cites the cell instead. Example: txtAddress1 "B2" gives
        ' =JALRARENLocateGoogle(0,B2), while "1 Main St" gives =JALRARENLocateGoogle(0,"1 Main
        ' St").
        Dim z1 As String = """"
        Dim z2 As String = """"
        Dim z3 As String = """"
        Dim z4 As String = """"
        Dim zip As String

        Try
            Me.Cursor = Cursors.WaitCursor

            'Check for google API key

            If UDF.GoogleApiKey = "" Then
                ' Checked first, so nothing is saved or written to the sheet when no key is set.
                MsgBox("You must have a Google Maps Platform Api key to proceed.  Enter this in ""Google Api Settings"".",
                       MsgBoxStyle.Exclamation, "Missing Required Data")
                Exit Sub
            End If

            'Check to make sure some appropriate data has been entered

            If Option1.Checked = True Then
                If txtAddress1.Text = "" Then
                    MsgBox("You must enter an address to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtAddress1.Focus()
                    Exit Sub
                End If
            Else
                ' Multi-line mode passes if any one of the four text fields has text.
                If txtStreet.Text = "" And txtCity.Text = "" And txtState.Text = "" And txtZip.Text = "" Then
                    MsgBox("You must enter a street, city, state or zip to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtStreet.Focus()
                    Exit Sub
                End If
            End If

            'Create the usr_function call based on selections

            Select Case cmbFindOption.Text
                ' Translates the chosen item into the numeric first argument of the formula. No
                ' entry produces 11, and text matching no case leaves arg1 at its default 0, which
                ' is the same as Best Match.
                Case "Best Match"
                    arg1 = 0
                Case "Latitude"
                    arg1 = 1
                Case "Longitude"
                    arg1 = 2
                Case "Latitude|Longitude"
                    arg1 = 3
                Case "Street"
                    arg1 = 4
                Case "City"
                    arg1 = 5
                Case "State (Region)"
                    arg1 = 6
                Case "Zip (Postal Code)"
                    arg1 = 7
                Case "County"
                    arg1 = 8
                Case "Country"
                    arg1 = 9
                Case "District"
                    arg1 = 10
                Case "Confidence"
                    arg1 = 12
                Case "Insert Location Map"
                    arg1 = 13
            End Select

            'Save setting to registry

            RegistryHelper.SetValue("LocateOptGoogle", cmbFindOption.SelectedIndex)
            ' Settings are written before any cell is touched, so they persist even if the insert
            ' later fails or the fill-down exits early. The constructor reads these same keys
            ' back.
            If Option1.Checked = True Then
                RegistryHelper.SetValue("LocateTypeGoogle", 0)
            Else
                RegistryHelper.SetValue("LocateTypeGoogle", 1)
            End If
            If Check1.Checked = True Then
                RegistryHelper.SetValue("LocateAmbGoogle", 1)
            Else
                RegistryHelper.SetValue("LocateAmbGoogle", 0)
            End If
            If CheckBox1.Checked Then
                RegistryHelper.SetValue("LocateAutoGoogle", 1)
            Else
                RegistryHelper.SetValue("LocateAutoGoogle", 0)
            End If
            If CheckBox2.Checked Then
                RegistryHelper.SetValue("LocateTextGoogle", 1)
            Else
                RegistryHelper.SetValue("LocateTextGoogle", 0)
            End If

            'Was the user data entered as a cell reference?

            arg2 = txtAddress1.Text
            If Option1.Checked = True Then
                ' In map mode the reference is left unresolved and its quotes kept, because the
                ' map branch below needs the original address to measure the range. For formulas,
                ' z1 is cleared and arg2 becomes the displayed text of the first cell.
                If TestAddress(txtAddress1.Text) And cmbFindOption.Text <> "Insert Location Map" Then
                    z1 = ""
                    arg2 = (_objApp.Range(txtAddress1.Text).Cells(1, 1).Text)
                End If
            End If

            'Multi-Line Addresses

            If Option2.Checked = True Then

                'Street

                arg3 = txtStreet.Text
                ' Each field is resolved independently, so the street can be a cell reference
                ' while the city is typed text. Only the first cell of a multi-cell reference is
                ' read.
                If TestAddress(txtStreet.Text) Then
                    z1 = ""
                    arg3 = (_objApp.Range(txtStreet.Text).Cells(1, 1).Text)
                End If

                'City

                arg4 = txtCity.Text
                If TestAddress(txtCity.Text) Then
                    z2 = ""
                    arg4 = (_objApp.Range(txtCity.Text).Cells(1, 1).Text)
                End If

                'State

                arg5 = txtState.Text
                If TestAddress(txtState.Text) Then
                    z3 = ""
                    arg5 = (_objApp.Range(txtState.Text).Cells(1, 1).Text)
                End If

                'Zip (Postal Code)
                zip = txtZip.Text
                If TestAddress(txtZip.Text) Then
                    z4 = ""
                    zip = (_objApp.Range(txtZip.Text).Cells(1, 1).Text)
                End If

                'Country
                arg6 = cmbCountry.Text
            End If

            'Hand off to Location Map Module (As Long as arg1 = 13)

            If arg1 = 13 Then
                ' A single-line reference chooses between the two map kinds. One cell gives a
                ' location map of that cell's text. More than one cell gives a routing map through
                ' the non-blank cells in range order. Example: A2:A5 with A4 blank routes through
                ' three points.
                If Option1.Checked AndAlso TestAddress(arg2) Then
                    Dim rng As Excel.Range
                    rng = _objApp.Range(arg2)
                    If rng.Count = 1 Then
                        Dim singleAddress As String
                        singleAddress = _objApp.Range(txtAddress1.Text).Cells(1, 1).Text
                        ' A blank referenced cell produces no map, and the dialog still closes.
                        If singleAddress <> "" Then
                            Common.InsertLocateMapGoogle(_objApp, singleAddress, "", "", "", "")
                        End If
                    Else
                        ' The route map goes at InsertMapTop/InsertMapLeft; "lat|lon" cells go to Google as "lat,lon".
                        Common.InsertMapTop = _objApp.ActiveCell.Top
                        Common.InsertMapLeft = _objApp.ActiveCell.Left
                        Common.InsertRoutingMapGoogle(_objApp, (From cell As Excel.Range In rng Where CStr(cell.Text) <> "" Select Replace(CStr(cell.Text), "|", ",")).ToList())
                    End If
                Else
                    ' Typed text, or multi-line fields already resolved above, go straight to the
                    ' location map.
                    If Option1.Checked Then
                        Common.InsertLocateMapGoogle(_objApp, arg2, "", "", "", "")
                    Else
                        Common.InsertLocateMapGoogle(_objApp, arg3, arg4, arg5, zip, arg6)
                    End If
                End If
            Else

                'Otherwise, Construct formula string

                If Option1.Checked Then
                    ' Check1.Checked = 0 is true when the box is unchecked. When it is checked, 1
                    ' is passed as the seventh argument, with the five commas skipping the unused
                    ' middle arguments. Multi-line calls fill arguments three to six with city,
                    ' state, zip and country, so the 1 lands in the same seventh slot.
                    If Check1.Checked = 0 Then
                        c = "=JALRARENLocateGoogle(" & arg1 & "," & z1 & txtAddress1.Text & z1 & ")"
                    Else
                        c = "=JALRARENLocateGoogle(" & arg1 & "," & z1 & txtAddress1.Text & z1 & ",,,,,1)"
                    End If
                Else

                    ' Country United States

                    If cmbCountry.Text = "United States" Then
                        ' The formula uses the text box contents, not arg3 to arg5, so references
                        ' stay live in the cell. United States is written as "US"; every other
                        ' country is written by its list name in quotes.
                        If Check1.Checked = 0 Then
                            c = "=JALRARENLocateGoogle(" & arg1 & "," & z1 & txtStreet.Text & z1 & "," & z2 & txtCity.Text & z2 & "," & z3 _
                                    & txtState.Text & z3 & "," & z4 & txtZip.Text & z4 & "," & Chr(34) & "US" & Chr(34) & ")"
                        Else
                            c = "=JALRARENLocateGoogle(" & arg1 & "," & z1 & txtStreet.Text & z1 & "," & z2 & txtCity.Text & z2 & "," & z3 _
                                    & txtState.Text & z3 & "," & z4 & txtZip.Text & z4 & "," & Chr(34) & "US" & Chr(34) & ",1)"
                        End If

                        'All Other Countries

                    Else
                        If Check1.Checked = 0 Then
                            c = "=JALRARENLocateGoogle(" & arg1 & "," & z1 & txtStreet.Text & z1 & "," & z2 & txtCity.Text & z2 & "," & z3 _
                                    & txtState.Text & z3 & "," & z4 & txtZip.Text & z4 & "," & Chr(34) & arg6 & Chr(34) & ")"
                        Else
                            c = "=JALRARENLocategoogle(" & arg1 & "," & z1 & txtStreet.Text & z1 & "," & z2 & txtCity.Text & z2 & "," & z3 _
                                    & txtState.Text & z3 & "," & z4 & txtZip.Text & z4 & "," & Chr(34) & arg6 & Chr(34) & ",1)"
                        End If

                    End If
                End If

                'Insert the function into the cell or cell range selected

                If CheckBox1.Checked = False Then
                    ' Without fill-down only the active cell gets the formula, and the CheckBox2
                    ' as-text choice is not applied.
                    _objApp.ActiveCell.Value = c
                Else
                    _objApp.ActiveCell.Value = c

                    'Store current cell position

                    Dim r As Long
                    Dim p As Long
                    ' r is the column that receives formulas. p is the column scanned for the end
                    ' of the data, and it defaults to the column just left of the active cell.
                    r = _objApp.ActiveCell.Column
                    p = r - 1

                    'Determine if data was entered as a cell reference

                    If Option1.Checked = True Then
                        ' When the address came from a reference, that column is scanned instead,
                        ' so the data can sit anywhere. In multi-line mode only the street
                        ' reference decides.
                        If TestAddress(txtAddress1.Text) Then
                            p = _objApp.Range(txtAddress1.Text).Column

                        End If
                    End If

                    If Option2.Checked = True Then
                        If TestAddress(txtStreet.Text) Then
                            p = _objApp.Range(txtStreet.Text).Column

                        End If
                    End If

                    'Can't support AutoCopy in Column A

                    If p = 0 Then
                        ' p is 0 only when the active cell is in column A and no reference was
                        ' given. The message is written into the cell itself, and the dialog stays
                        ' open.
                        _objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
                        Exit Sub
                    End If

                    '-------------------------------------------------------------------------------------
                    'Determine last cell that contains a match
                    '-------------------------------------------------------------------------------------

                    'Determine the maximum number of rows in the excel sheet
                    Dim vStr As String
                    Dim sRows, sCols As Long
                    Dim x As Integer
                    Dim i As Long
                    Dim maxRow As Long

                    ' Application.Version is a string such as "16.0". With a comma decimal
                    ' separator it is rewritten so the implicit string-to-number comparison below
                    ' parses. Version 12 and above use the larger grid of 1048576 rows; older
                    ' versions use 65536.
                    vStr = _objApp.Version
                    If Common.DecimalSeparator() = "," Then vStr = Replace(vStr, ".", ",")
                    If vStr >= 12 Then
                        sRows = 1048576
                        sCols = 16384
                    Else
                        sRows = 65536
                        sCols = 256
                    End If

                    'Get current active cell position
                    i = _objApp.ActiveCell.Row

                    ' Walks down column p from the row below the active cell to the first blank
                    ' (after Trim) and stops one row above it; reaching the sheet's last row ends
                    ' the scan there. Example: active cell C2, data in B2:B10 and B11 empty gives
                    ' maxRow 10, so C2:C10 is filled. If B3 is already blank, maxRow is 2 and only
                    ' C2 is filled.
                    For x = 1 To sRows
                        If i + x = sRows + 1 Then
                            maxRow = sRows
                            Exit For
                        End If
                        If Trim(_objApp.ActiveWorkbook.ActiveSheet.Cells(i + x, p).Value) = "" Then
                            maxRow = i + x - 1
                            Exit For
                        End If
                    Next

                    'Select the range from the active cell down to the last matching row
                    _objApp.ActiveWorkbook.ActiveSheet.Range(_objApp.ActiveWorkbook.ActiveSheet.Cells(i, r), _objApp.ActiveWorkbook.ActiveSheet.Cells(maxRow, r)).Select()

                    ' Assigning one formula to the whole selection lets Excel shift relative
                    ' references row by row. With B2 as the reference, C3 gets B3, C4 gets B4, and
                    ' so on.
                    _objApp.Selection.Formula = c
                    ' Copying and then pasting values replaces the formulas with their current
                    ' results, so the cells no longer hold formulas. Resetting CutCopyMode clears
                    ' the copy marquee.
                    If CheckBox2.Checked Then
                        _objApp.Selection.copy()
                        _objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
                        _objApp.CutCopyMode = False
                    End If


                End If
            End If

            ' Reached only after a successful map or formula insert. Validation exits, the column
            ' A error and caught exceptions all leave the dialog open.
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            ' Runs on every exit path, including the early Exit Sub returns, so the wait cursor is
            ' cleared.
            Me.Cursor = Cursors.Default

        End Try
    End Sub
    ''' <summary>
    ''' Reports whether the text names a range Excel accepts. An invalid address raises an error
    ''' that On Error Resume Next swallows, which leaves rng Nothing and the result False. Free-form
    ''' text such as "1 Main St" therefore counts as typed data.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        Dim rng As Excel.Range
        rng = _objApp.Range(argCell)
        TestAddress = Not rng Is Nothing
        On Error GoTo 0
    End Function
    ''' <summary>
    ''' Both lists are built before settings are restored, because the saved find option is an index
    ''' into cmbFindOption and must fall within its 13 items.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, JALRARENDataFeed As String)

        ' This call is required by the designer.
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed

        'Setup the comboboxes

        cmbCountry.Items.Clear()
        cmbFindOption.Items.Clear()

        With cmbFindOption.Items
            .Add("Best Match")
            .Add("Latitude")
            .Add("Longitude")
            .Add("Latitude|Longitude")
            .Add("Street")
            .Add("City")
            .Add("State (Region)")
            .Add("Zip (Postal Code)")
            .Add("County")
            .Add("Country")
            .Add("District")
            .Add("Confidence")
            .Add("Insert Location Map")
            cmbFindOption.SelectedValue = "Best Match"
        End With

        With cmbCountry.Items
            .Add("United States")
            .Add("Canada")
            .Add("United Kingdom")
            .Add("Austria")
            .Add("Belgium")
            .Add("Denmark")
            .Add("Finland")
            .Add("France")
            .Add("Germany")
            .Add("Italy")
            .Add("Luxembourg")
            .Add("Netherlands")
            .Add("Norway")
            .Add("Portugal")
            .Add("Spain")
            .Add("Sweden")
            .Add("Switzerland")
        End With

        'Retrieve the saved location parameters

        If RegistryHelper.GetValue("LocateTypeGoogle") = "" Then
            ' Each setting is seeded on first run, when its key reads empty, and restored
            ' otherwise. Any stored value other than "0" selects multi-line entry.
            RegistryHelper.SetValue("LocateTypeGoogle", 0)
            Option1.Checked = True
        Else
            If RegistryHelper.GetValue("LocateTypeGoogle") = "0" Then
                Option1.Checked = True
                Option2.Checked = False
            Else
                Option1.Checked = False
                Option2.Checked = True
            End If
        End If

        If RegistryHelper.GetValue("LocateOptGoogle") = "" Then
            RegistryHelper.SetValue("LocateOptGoogle", 0)
            cmbFindOption.SelectedIndex = 0
        Else
            ' The value was saved from SelectedIndex in GetData. Restoring it reselects the same
            ' item and fires cmbFindOption_SelectedIndexChanged, which sets the label.
            cmbFindOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("LocateOptGoogle")))
        End If

        ' Check1 defaults to checked on first run, unlike the two checkboxes below.
        If RegistryHelper.GetValue("LocateAmbGoogle") = "" Then
            RegistryHelper.SetValue("LocateAmbGoogle", 1)
            Check1.Checked = True
        Else
            If RegistryHelper.GetValue("LocateAmbGoogle") = "1" Then
                Check1.Checked = True
            Else
                Check1.Checked = False
            End If
        End If

        If RegistryHelper.GetValue("LocateAutoGoogle") = "" Then
            RegistryHelper.SetValue("LocateAutoGoogle", 0)
            CheckBox1.Checked = False
        Else
            If RegistryHelper.GetValue("LocateAutoGoogle") = "1" Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
        End If

        ' CheckBox2 is restored after CheckBox1 because setting CheckBox1 copies its state into
        ' CheckBox2 through the change handler. Restoring them in the other order would lose the
        ' saved CheckBox2 value.
        If RegistryHelper.GetValue("LocateTextGoogle") = "" Then
            RegistryHelper.SetValue("LocateTextGoogle", 0)
            CheckBox2.Checked = False
        Else
            If RegistryHelper.GetValue("LocateTextGoogle") = "1" Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Enables only the input group for the chosen entry mode, so the fields GetData reads are the
    ''' ones the user can edit.
    ''' </summary>
    Private Sub Option2_CheckedChanged(sender As Object, e As EventArgs) Handles Option2.CheckedChanged
        If Option2.Checked Then
            GroupBox2.Enabled = True
            txtAddress1.Enabled = False
            Label2.Enabled = False
        Else
            GroupBox2.Enabled = False
            txtAddress1.Enabled = True
            Label2.Enabled = True
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Opens the route settings dialog modally and disposes it on close. Errors are shown
            ' in a message box rather than raised.
            Using gSettings As New GoogleRouteSettings()
                gSettings.ShowDialog()
            End Using

        Catch ex As Exception
            MessageBox.Show("ZalvaRa.InsertJALRARENLocateGoogle: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Fill-down and as-text change together when fill-down is toggled; CheckBox2 can then be
        ' unchecked on its own.
        CheckBox2.Checked = CheckBox1.Checked
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        ' This handler also fires when CheckBox1 changes CheckBox2, so the warning shows only when
        ' CheckBox2 ends up unchecked while fill-down stays on. Checking CheckBox2 forces
        ' fill-down on, because conversion to text is applied only in the fill-down path.
        If CheckBox1.Checked And Not CheckBox2.Checked Then
            MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENRouteGoogle formulas will result in requests to the Google Maps Platform Api Service. If your waypoints are not changing set these formulas to text to avoid this and possible additional fees.",
                   MsgBoxStyle.Exclamation, "Warning")
        End If
        If CheckBox2.Checked Then CheckBox1.Checked = True
    End Sub

    Private Sub cmbFindOption_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFindOption.SelectedIndexChanged
        ' Relabels the single-line box because map mode accepts a range of cells there.
        If cmbFindOption.Text = "Insert Location Map" Then
            Label2.Text = "Single-Line Address  (Enter Excel range for up to 100 locations)"
        Else
            Label2.Text = "Single-Line Address"
        End If
    End Sub

End Class
