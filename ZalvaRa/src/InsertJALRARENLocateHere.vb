' A Windows Forms dialog over an Excel application that either writes a JALRARENLocateHere
' worksheet formula into the active cell or inserts a location map. The address comes from a
' single line or from separate street, city, state, zip and country fields. The constructor fills
' the combo boxes and restores the last choices from registry keys. OK runs GetData, which checks
' the input, saves the same keys back, and then builds the map or the formula, optionally filling
' the formula down beside a data column and turning it into values. TestAddress tells cell
' references from literal text, and that decides the quoting.
Imports Microsoft.Office.Interop

Public Class InsertJALRARENLocateHere

    ''' <summary>
    ''' Excel application passed to the constructor; every range lookup, active-cell write and fill
    ''' below goes through it.
    ''' </summary>
    Private _objApp As Excel._Application
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String
    Public Property SelectedDataFeed() As JALRAREN.Data.Entities.ZipStream.DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As JALRAREN.Data.Entities.ZipStream.DataFeed)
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
    ''' The demo notice is only informational and shows only when both flags are True; GetData runs
    ''' either way.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If UserSession.IsHereInDemo = True And UDF.IsRegistered = True Then
            MsgBox("HERE functions are running in demo mode with a 500 request maximium per session.  " &
                    "You must register ZalvaRa with an account having an active data maintenance " &
                    "subscription to remove this limitation.", MsgBoxStyle.Exclamation, "HERE Demo Active")
        End If
        GetData()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stops early, with the dialog left open, on a missing API key or empty address. Otherwise it
    ''' saves the form state to the registry, then either inserts a map (option 13) or builds the
    ''' formula text. It writes that text to the active cell, or down a column when autocopy is on.
    ''' The dialog closes only when it reaches the end without an error.
    ''' </summary>
    Private Sub GetData()
        Dim SendData As String
        ' One quote character per address field; each is cleared when its field holds a cell
        ' reference, so the formula points at the cell instead of a quoted literal. Single-line
        ' mode uses only QuoteOption.
        Dim QuoteOption As String = Chr(34)
        Dim QuoteOption2 As String = Chr(34)
        Dim QuoteOption3 As String = Chr(34)
        Dim QuoteOption4 As String = Chr(34)
        Dim LocationType As Integer
        Dim InsertAddress As String
        Dim Street As String, City As String, State As String, Zip As String, Country As String
        Dim intR As Long, lngC1 As Long, lngC2 As Long, lngC3 As Long, lngCt As Long, lngEnd As Long

        Try
            Me.Cursor = Cursors.WaitCursor

            ' Runs before any registry write, so a missing key leaves the saved choices unchanged.
            If UDF.HereApiKey = "" Then
                MsgBox("You must have a HERE Api key to proceed.  Enter this in ""HERE Api Settings"".",
                       MsgBoxStyle.Exclamation, "Missing Required Data")
                Exit Sub
            End If

            If Option1.Checked = True Then
                If txtAddress1.Text = "" Then
                    MsgBox("You must enter an address to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtAddress1.Focus()
                    Exit Sub
                End If
            Else
                ' The split form fails only when all four fields are blank; any one of them is
                ' enough to continue.
                If txtStreet.Text = "" And txtCity.Text = "" And txtState.Text = "" And txtZip.Text = "" Then
                    MsgBox("You must enter a street, city, state or zip to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtStreet.Focus()
                    Exit Sub
                End If
            End If

            ' Turns the combo text into the formula's first argument, e.g. "Confidence" gives 12.
            ' No entry yields 11, and an unmatched text leaves LocationType at 0, the same as Best
            ' Match.
            Select Case cmbFindOption.Text
                Case "Best Match"
                    LocationType = 0
                Case "Latitude"
                    LocationType = 1
                Case "Longitude"
                    LocationType = 2
                Case "Latitude|Longitude"
                    LocationType = 3
                Case "Street"
                    LocationType = 4
                Case "City"
                    LocationType = 5
                Case "State (Region)"
                    LocationType = 6
                Case "Zip (Postal Code)"
                    LocationType = 7
                Case "County"
                    LocationType = 8
                Case "Country"
                    LocationType = 9
                Case "District"
                    LocationType = 10
                Case "Confidence"
                    LocationType = 12
                Case "Insert Location Map"
                    LocationType = 13
                Case Else
            End Select

            ' The saved index is restored by position in the constructor, so the item order there
            ' must stay in step with this list.
            RegistryHelper.SetValue("LocateOptHere", CStr(cmbFindOption.SelectedIndex))

            If Option1.Checked = True Then 'Save current choice as default
                RegistryHelper.SetValue("LocateTypeHere", CStr(0))
            Else
                RegistryHelper.SetValue("LocateTypeHere", CStr(1))
            End If

            If Check1.Checked = True Then
                RegistryHelper.SetValue("LocateAmbHere", CStr(1))
            Else
                RegistryHelper.SetValue("LocateAmbHere", CStr(0))
            End If

            If CheckBox1.Checked = True Then
                RegistryHelper.SetValue("LocateAutoHere", CStr(1))
            Else
                RegistryHelper.SetValue("LocateAutoHere", CStr(0))
            End If

            If CheckBox2.Checked = True Then
                RegistryHelper.SetValue("LocateTextHere", CStr(1))
            Else
                RegistryHelper.SetValue("LocateTextHere", CStr(0))
            End If

            InsertAddress = txtAddress1.Text

            If Option1.Checked = True Then
                ' For the map option the reference text is kept in InsertAddress, so the map
                ' branch can still treat it as a range of several cells.
                If TestAddress(txtAddress1.Text) = True And
                    cmbFindOption.Text <> "Insert Location Map" Then
                    QuoteOption = ""
                    ' Cells(1, 1).Text is the displayed text of the top-left cell, so only the
                    ' first cell of a multi-cell reference is used here.
                    InsertAddress = _objApp.Range(txtAddress1.Text).Cells(1, 1).Text
                End If
            End If

            ' Each field has its own quote character, so literals and references can be mixed. For
            ' example, street A2, city Seattle, empty state and zip, ambiguity on:
            ' =JALRARENLocateHere(0,A2,"Seattle","","","US",1).
            If Option2.Checked = True Then
                ' These resolved cell texts feed only the map branch; the formula branch below
                ' uses the raw text box contents, with the quotes dropped for references.
                Street = txtStreet.Text
                If TestAddress(txtStreet.Text) = True Then
                    QuoteOption = ""
                    Street = _objApp.Range(txtStreet.Text).Cells(1, 1).Text
                End If

                City = txtCity.Text
                If TestAddress(txtCity.Text) = True Then
                    QuoteOption2 = ""
                    City = _objApp.Range(txtCity.Text).Cells(1, 1).Text
                End If

                State = txtState.Text
                If TestAddress(txtState.Text) = True Then
                    QuoteOption3 = ""
                    State = _objApp.Range(txtState.Text).Cells(1, 1).Text
                End If

                Zip = txtZip.Text
                If TestAddress(txtZip.Text) = True Then
                    QuoteOption4 = ""
                    Zip = _objApp.Range(txtZip.Text).Cells(1, 1).Text
                End If

                Country = cmbCountry.Text
            End If

            If LocationType = 13 Then
                ' InsertAddress still holds the reference text here, because the substitution
                ' above was skipped for the map option.
                If Option1.Checked = True AndAlso TestAddress(InsertAddress) = True Then
                    Dim oRange As Excel.Range
                    oRange = _objApp.Range(InsertAddress)
                    ' A single cell becomes one located map, skipped when that cell is blank. A
                    ' multi-cell range goes to the routing map with the whole range.
                    If oRange.Count = 1 Then
                        Dim x As String
                        x = _objApp.Range(txtAddress1.Text).Cells(1, 1).Text
                        If x <> "" Then Common.InsertLocateMapHere(_objApp, x, "", "", "", "")
                    Else
                        Common.InsertRoutingMapHereOLD(_objApp, oRange)
                    End If
                Else
                    If Option1.Checked = True Then
                        Common.InsertLocateMapHere(_objApp, InsertAddress, "", "", "", "")
                    Else
                        Common.InsertLocateMapHere(_objApp, Street, City, State, Zip, Country)
                    End If
                End If

            Else

                ' Example with LocationType 0, reference A2 and ambiguity off:
                ' =JALRARENLocateHere(0,A2). With ambiguity on, ",,,,,1" is appended so the flag
                ' becomes the seventh argument, the same position it has after the country in the
                ' split-field form.
                If Option1.Checked = True Then
                    If Check1.Checked = False Then
                        SendData = "=JALRARENLocateHere(" & CStr(LocationType) & "," & QuoteOption & txtAddress1.Text & QuoteOption & ")"
                    Else
                        SendData = "=JALRARENLocateHere(" & CStr(LocationType) & "," & QuoteOption & txtAddress1.Text & QuoteOption & ",,,,,1)"
                    End If
                Else
                    ' For United States the country argument is the literal "US"; any other
                    ' country passes the combo text, quoted.
                    If cmbCountry.Text = "United States" Then
                        If Check1.Checked = False Then
                            SendData = "=JALRARENLocateHere(" & CStr(LocationType) & "," & QuoteOption & txtStreet.Text & QuoteOption & "," &
                                       QuoteOption2 & txtCity.Text & QuoteOption2 & "," & QuoteOption3 & txtState.Text & QuoteOption3 & "," &
                                       QuoteOption4 & txtZip.Text & QuoteOption4 & "," & Chr(34) & "US" & Chr(34) & ")"
                        Else
                            SendData = "=JALRARENLocateHere(" & CStr(LocationType) & "," & QuoteOption & txtStreet.Text & QuoteOption & "," &
                                       QuoteOption2 & txtCity.Text & QuoteOption2 & "," & QuoteOption3 & txtState.Text & QuoteOption3 & "," &
                                       QuoteOption4 & txtZip.Text & QuoteOption4 & "," & Chr(34) & "US" & Chr(34) & ",1)"
                        End If
                    Else
                        If Check1.Checked = False Then
                            SendData = "=JALRARENLocateHere(" & CStr(LocationType) & "," & QuoteOption & txtStreet.Text & QuoteOption & "," &
                                       QuoteOption2 & txtCity.Text & QuoteOption2 & "," & QuoteOption3 & txtState.Text & QuoteOption3 & "," &
                                       QuoteOption4 & txtZip.Text & QuoteOption4 & "," & Chr(34) & Country & Chr(34) & ")"
                        Else
                            SendData = "=JALRARENLocateHere(" & CStr(LocationType) & "," & QuoteOption & txtStreet.Text & QuoteOption & "," &
                                       QuoteOption2 & txtCity.Text & QuoteOption2 & "," & QuoteOption3 & txtState.Text & QuoteOption3 & "," &
                                       QuoteOption4 & txtZip.Text & QuoteOption4 & "," & Chr(34) & Country & Chr(34) & ",1)"
                        End If
                    End If
                End If

                'Set values

                If CheckBox1.Checked = False Then
                    ' Assigning text that starts with "=" to Value makes Excel enter it as a
                    ' formula.
                    _objApp.ActiveCell.Value = SendData
                Else

                    _objApp.ActiveCell.Value = SendData

                    ' lngC2 is the formula column. lngC1 is the column scanned to find how far to
                    ' fill. It defaults to the column left of the active cell and is moved to the
                    ' referenced input's column when the address is a reference.
                    lngC2 = _objApp.ActiveCell.Column
                    lngC1 = lngC2 - 1

                    If Option1.Checked = True Then
                        If TestAddress(txtAddress1.Text) = True Then
                            lngC1 = _objApp.Range(txtAddress1.Text).Column
                        End If
                    End If

                    If Option2.Checked = True Then
                        If TestAddress(txtStreet.Text) = True Then
                            lngC1 = _objApp.Range(txtStreet.Text).Column
                        End If
                    End If

                    ' lngC1 is 0 only when the active cell is in column A and no reference
                    ' supplied a column; the message replaces the formula already written.
                    If lngC1 = 0 Then
                        _objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
                        Exit Sub
                    End If

                    ' The version string is compared numerically with 12 to pick the sheet's row
                    ' limit. Under a comma decimal separator "16.0" becomes "16,0" so it converts,
                    ' and 16 >= 12 selects 1048576 rows.
                    Dim sVersion As String
                    sVersion = _objApp.Version

                    If Common.DecimalSeparator = "," Then sVersion = Replace(sVersion, ".", ",")
                    If sVersion >= 12 Then
                        lngCt = 1048576
                        lngC3 = 16384
                    Else
                        lngCt = 65536
                        lngC3 = 256
                    End If

                    intR = _objApp.ActiveCell.Row

                    ' Scans down column lngC1 from the row below the active cell and stops at the
                    ' first blank cell. Example: active row 2 with A3:A10 filled gives lngEnd 10.
                    ' If the cell directly below is blank, lngEnd equals the active row.
                    For intC As Integer = 1 To lngCt
                        ' Reached only when every row to the bottom of the sheet is filled; the
                        ' fill then ends at the last row.
                        If intR + intC = lngCt + 1 Then 'in case we fill our bottom cell in lngCt
                            lngEnd = lngCt
                            Exit For
                        End If

                        If Trim(_objApp.ActiveWorkbook.ActiveSheet.Cells(intR + intC, lngC1).Value) = "" Then
                            lngEnd = intR + intC - 1
                            Exit For
                        End If

                    Next

                    ' Selects from the active row to lngEnd in the formula column. Setting Formula
                    ' on the whole selection makes Excel shift relative references row by row, so
                    ' A2 becomes A3, A4 and so on.
                    _objApp.ActiveWorkbook.ActiveSheet.Range(_objApp.ActiveWorkbook.ActiveSheet.Cells(intR, lngC2),
                        _objApp.ActiveWorkbook.ActiveSheet.Cells(lngEnd, lngC2)).Select()

                    _objApp.Selection.Formula = SendData
                    ' Copy then paste values replaces the filled formulas with their current
                    ' results; clearing CutCopyMode ends Excel's copy mode.
                    If CheckBox2.Checked = True Then
                        _objApp.Selection.copy()
                        _objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
                        _objApp.CutCopyMode = False
                    End If

                End If
            End If
            ' Every early Exit Sub above skips this, leaving the dialog open for correction.
            Me.Close()

        Catch ex As Exception
            ' The Finally below restores the cursor on every path, including the early exits.
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when Excel accepts the text as a range, e.g. "A2" or a defined name. On Error
    ''' Resume Next turns a failing lookup into d = Nothing, so plain text such as a city gives
    ''' False.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        Dim d As Excel.Range = _objApp.Range(argCell)
        TestAddress = d IsNot Nothing
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' The two combo lists are rebuilt on every open. The find options must match the texts in
    ''' GetData's Select Case, and their order must match the indexes saved under LocateOptHere.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, JALRARENDataFeed As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _objApp = objApp
        FeedName = JALRARENDataFeed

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
        End With

        cmbFindOption.SelectedValue = "Best Match"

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

        'Re-populate form with default values (check if first time to set)

        If RegistryHelper.GetValue("LocateTypeHere") = "" Then
            RegistryHelper.SetValue("LocateTypeHere", CStr(0))
            Option1.Checked = True
        Else
            If RegistryHelper.GetValue("LocateTypeHere") = "0" Then
                Option1.Checked = True
                Option2.Checked = False
            Else
                Option1.Checked = False
                Option2.Checked = True
            End If
        End If

        If RegistryHelper.GetValue("LocateOptHere") = "" Then
            RegistryHelper.SetValue("LocateOptHere", CStr(0))
            cmbFindOption.SelectedIndex = 0
        Else
            ' The stored index is parsed through CSng and CInt, so it has to be a number within
            ' the 13 items added above.
            cmbFindOption.SelectedIndex = CInt((CSng(RegistryHelper.GetValue("LocateOptHere"))))
        End If

        ' On first run ambiguity defaults to on (1), while autocopy and text conversion default to
        ' off (0).
        If RegistryHelper.GetValue("LocateAmbHere") = "" Then
            RegistryHelper.SetValue("LocateAmbHere", CStr(1))
            Check1.Checked = True
        Else
            If RegistryHelper.GetValue("LocateAmbHere") = "1" Then
                Check1.Checked = True
            Else
                Check1.Checked = False
            End If
        End If

        If RegistryHelper.GetValue("LocateAutoHere") = "" Then
            RegistryHelper.SetValue("LocateAutoHere", CStr(0))
            CheckBox1.Checked = False
        Else
            If RegistryHelper.GetValue("LocateAutoHere") = "1" Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
        End If

        If RegistryHelper.GetValue("LocateTextHere") = "" Then
            RegistryHelper.SetValue("LocateTextHere", CStr(0))
            CheckBox2.Checked = False
        Else
            If RegistryHelper.GetValue("LocateTextHere") = "1" Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only Option2's change is handled here. The split-field group and the single-line box are
    ''' enabled opposite to each other, depending on Option2.
    ''' </summary>
    Private Sub Option2_CheckedChanged(sender As Object, e As EventArgs) Handles Option2.CheckedChanged

        If Option2.Checked = True Then
            With GroupBox2
                .Enabled = True
            End With
            txtAddress1.Enabled = False
            Label2.Enabled = False
        Else
            With GroupBox2
                .Enabled = False
            End With
            txtAddress1.Enabled = True
            Label2.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Opens the route settings dialog modally; Using disposes it once the dialog closes.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Using Route As New HereRouteSettings
                Route.ShowDialog()
            End Using

        Catch ex As Exception
            MessageBox.Show("ZalvaRa.InsertJALRARENLocateHere: " & ex.Message, "Unable To Complete Request",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Autocopy drives text conversion. Unchecking it clears text conversion, and CheckBox2's
    ''' handler then shows no warning because autocopy is already off.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        CheckBox2.Checked = CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Clearing text conversion while autocopy stays on shows the warning and keeps autocopy on.
    ''' Checking text conversion forces autocopy on, whose own handler then finds CheckBox2 already
    ''' checked.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox1.Checked = True And CheckBox2.Checked = False Then
            MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENRouteHere " &
                   "formulas will result in requests to the HERE Api Service. If your waypoints are not changing set " &
                   "these formulas to text to avoid this and possible additional fees.", MsgBoxStyle.Exclamation, "Warning")
        End If

        If CheckBox2.Checked = True Then
            CheckBox1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' This hint matches GetData's map branch, where a multi-cell reference is sent to the routing
    ''' map.
    ''' </summary>
    Private Sub cmbFindOption_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFindOption.SelectedIndexChanged
        If cmbFindOption.Text = "Insert Location Map" Then
            Label2.Text = "Single-Line Address  (Enter Excel range for up to 100 locations)"
        Else
            Label2.Text = "Single-Line Address"
        End If
    End Sub

    Private Sub InsertJALRARENLocateHere_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
End Class
