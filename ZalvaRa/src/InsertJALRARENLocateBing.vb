Imports Microsoft.Office.Interop

''' <summary>
''' Dialog that builds a JALRARENLocateBing formula for the active cell, with optional fill-down,
''' or inserts a Bing location map: one place, or numbered pins for a range of up to 100 cells.
''' </summary>
Public Class InsertJALRARENLocateBing

    ''' <summary>
    ''' Excel application the dialog works through: it resolves typed text as ranges, reads
    ''' referenced cells, writes the formula or map and fills down.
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

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the inputs, saves the dialog's choices to the registry, then either inserts a map
    ''' or writes a formula to the active cell. Each failed check exits inside the Try, so Finally
    ''' still resets the cursor and the dialog stays open.
    ''' </summary>
    Private Sub GetData()
        Dim SendData As String
        ' Each field is quoted as a literal unless it names a cell or range, as in the HERE dialog.
        Dim QuoteOption As String = Chr(34)
        Dim QuoteOption2 As String = Chr(34)
        Dim QuoteOption3 As String = Chr(34)
        Dim QuoteOption4 As String = Chr(34)
        Dim LocationType As Integer
        Dim InsertAddress As String
        Dim Street As String, City As String, State As String, Zip As String, Country As String
        Dim intR As Long, lngC1 As Long, lngC2 As Long, lngCt As Long, lngEnd As Long

        Try
            Me.Cursor = Cursors.WaitCursor

            ' The key check runs first, so without a Bing key nothing is saved to the registry and
            ' nothing is written.
            If UDF.BingMapsKey = "" Then
                MsgBox("You must have a Bing Maps key to proceed.  Enter this in ""Bing Maps Settings"".",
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
                ' All four parts must be empty to fail; any single part is enough to continue.
                If txtStreet.Text = "" And txtCity.Text = "" And txtState.Text = "" And txtZip.Text = "" Then
                    MsgBox("You must enter a street, city, state or zip to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtStreet.Focus()
                    Exit Sub
                End If
            End If

            ' The items are listed in code order: 0 Best Match to 9 Country, 10 Confidence (the
            ' code CheckLocateBing takes for High/Medium/Low). No selection gives 0.
            LocationType = Math.Max(cmbFindOption.SelectedIndex, 0)

            ' Choices are saved before anything is written, so they persist even if a later step
            ' throws. With no selection, -1 is saved and the constructor restores no selection.
            RegistryHelper.SetValue("LocateOptBing", CStr(cmbFindOption.SelectedIndex))
            RegistryHelper.SetValue("LocateTypeBing", If(Option1.Checked, "0", "1"))
            RegistryHelper.SetValue("LocateAmbBing", If(Check1.Checked, "1", "0"))
            RegistryHelper.SetValue("LocateAutoBing", If(CheckBox1.Checked, "1", "0"))
            RegistryHelper.SetValue("LocateTextBing", If(CheckBox2.Checked, "1", "0"))

            ' Kept separately for the map branch, which reads the range itself rather than using
            ' QuoteOption.
            InsertAddress = txtAddress1.Text
            If Option1.Checked = True Then
                ' For a map the quote is left in place, because the map branch never uses
                ' QuoteOption.
                If TestAddress(txtAddress1.Text) = True And cmbFindOption.Text <> "Insert Location Map" Then
                    QuoteOption = ""
                End If
            End If

            If Option2.Checked = True Then
                ' A referenced part keeps its address for the formula, but the map branch needs
                ' the text of the range's top-left cell. For example, if txtStreet is A2 and A2
                ' holds 1 Main St, Street becomes 1 Main St while the formula still gets A2.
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
                ' United States is sent as the code US; other countries by their listed name.
                Country = If(cmbCountry.Text = "United States", "US", cmbCountry.Text)
            End If

            If cmbFindOption.Text = "Insert Location Map" Then
                ' One cell is mapped by its text (nothing for an empty cell); a multi-cell range
                ' becomes one map with a numbered pin per place.
                If Option1.Checked = True And TestAddress(InsertAddress) = True Then
                    ' Count is the number of cells in the range, so a one-cell range gets a single
                    ' map and anything larger gets the pin map.
                    Dim oRange As Excel.Range = _objApp.Range(InsertAddress)
                    If oRange.Count = 1 Then
                        Dim x As String = oRange.Cells(1, 1).Text
                        If x <> "" Then Common.InsertLocateMapBing(_objApp, x, "", "", "", "")
                    Else
                        Common.InsertPushPinMapBing(_objApp, oRange)
                    End If
                ElseIf Option1.Checked = True Then
                    ' Text that is not a range is mapped exactly as typed.
                    Common.InsertLocateMapBing(_objApp, InsertAddress, "", "", "", "")
                Else
                    ' Each part here is either typed text or the top-left cell text read above;
                    ' Country comes from the combo.
                    Common.InsertLocateMapBing(_objApp, Street, City, State, Zip, Country)
                End If
            Else
                ' The ambiguity flag is always the seventh argument, e.g.
                ' =JALRARENLocateBing(0,A2,,,,,1) or =JALRARENLocateBing(7,A2,"Seattle","","","US").
                If Option1.Checked = True Then
                    ' The formula uses the raw text box value, so a referenced address goes in
                    ' unquoted as a reference, such as A2.
                    SendData = "=JALRARENLocateBing(" & CStr(LocationType) & "," & QuoteOption & txtAddress1.Text & QuoteOption
                    If Check1.Checked = True Then SendData &= ",,,,,1"
                Else
                    ' Country is always quoted because it comes from the combo, never from a
                    ' range.
                    SendData = "=JALRARENLocateBing(" & CStr(LocationType) & "," & QuoteOption & txtStreet.Text & QuoteOption & "," &
                               QuoteOption2 & txtCity.Text & QuoteOption2 & "," & QuoteOption3 & txtState.Text & QuoteOption3 & "," &
                               QuoteOption4 & txtZip.Text & QuoteOption4 & "," & Chr(34) & Country & Chr(34)
                    If Check1.Checked = True Then SendData &= ",1"
                End If
                SendData &= ")"

                ' The text starts with =, so Excel enters it as a formula even though it is
                ' assigned to Value.
                _objApp.ActiveCell.Value = SendData

                If CheckBox1.Checked = True Then
                    ' AutoCopy fills down as far as the key column runs: the column left of the
                    ' active cell, or the column of the referenced address or street.
                    lngC2 = _objApp.ActiveCell.Column
                    ' By default the key column is the one immediately left of the target column;
                    ' a referenced address or street replaces it below.
                    lngC1 = lngC2 - 1
                    If Option1.Checked = True And TestAddress(txtAddress1.Text) = True Then
                        lngC1 = _objApp.Range(txtAddress1.Text).Column
                    End If
                    If Option2.Checked = True And TestAddress(txtStreet.Text) = True Then
                        lngC1 = _objApp.Range(txtStreet.Text).Column
                    End If

                    ' Zero happens only when the active cell is in column A and no reference was
                    ' given. The message overwrites the formula just written, and the dialog stays
                    ' open.
                    If lngC1 = 0 Then
                        _objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
                        Exit Sub
                    End If

                    ' Version is text such as 16.0. Where the decimal separator is a comma it
                    ' becomes 16,0, so the comparison with 12 parses under the local format.
                    ' Version 12 and later has 1,048,576 rows; earlier versions have 65,536.
                    Dim sVersion As String = _objApp.Version
                    If Common.DecimalSeparator = "," Then sVersion = Replace(sVersion, ".", ",")
                    If sVersion >= 12 Then
                        lngCt = 1048576
                    Else
                        lngCt = 65536
                    End If

                    ' The scan starts on the row below the active cell and stops at the first
                    ' blank key cell. For example, with the active cell C2, key column B, B3:B10
                    ' filled and B11 empty, the scan stops at row 11, so lngEnd = 10. If B3 is
                    ' already blank, lngEnd = 2 and only C2 is filled.
                    intR = _objApp.ActiveCell.Row
                    For intC As Integer = 1 To lngCt
                        ' This check runs before any cell is read, so the scan never addresses a
                        ' row past the sheet's last row. A start on the last row gives lngEnd =
                        ' that row.
                        If intR + intC = lngCt + 1 Then
                            lngEnd = lngCt
                            Exit For
                        End If
                        If Trim(_objApp.ActiveWorkbook.ActiveSheet.Cells(intR + intC, lngC1).Value) = "" Then
                            lngEnd = intR + intC - 1
                            Exit For
                        End If
                    Next

                    ' The fill range is selected because the next lines act on Selection; it stays
                    ' selected after the dialog closes.
                    _objApp.ActiveWorkbook.ActiveSheet.Range(_objApp.ActiveWorkbook.ActiveSheet.Cells(intR, lngC2),
                        _objApp.ActiveWorkbook.ActiveSheet.Cells(lngEnd, lngC2)).Select()
                    ' Excel adjusts relative references from the top-left cell, so each row reads
                    ' its own key: A2 in row 2 becomes A3 in row 3.
                    _objApp.Selection.Formula = SendData
                    ' Values replace the formulas so later recalculation sends no new requests.
                    If CheckBox2.Checked = True Then
                        ' Pasting values over the same cells replaces each formula with its
                        ' current result. Clearing CutCopyMode ends the copy marquee.
                        _objApp.Selection.copy()
                        _objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
                        _objApp.CutCopyMode = False
                    End If
                End If
            End If
            ' Reached only when every step succeeded; any exception leaves the dialog open with
            ' the message shown.
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' True when Excel accepts the text as an address or a defined name.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        Dim d As Excel.Range = _objApp.Range(argCell)
        TestAddress = d IsNot Nothing
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Fills the lists, then restores the saved choices (first run: single-line, Best Match,
    ''' ambiguity on, autocopy and text off).
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, JALRARENDataFeed As String)
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed

        cmbCountry.Items.Clear()
        cmbFindOption.Items.Clear()
        cmbFindOption.Items.AddRange(New Object() {"Best Match", "Latitude", "Longitude", "Latitude|Longitude", "Street", "City",
                                     "State (Region)", "Zip (Postal Code)", "County", "Country", "Confidence", "Insert Location Map"})
        cmbCountry.Items.AddRange(New Object() {"United States", "Canada", "United Kingdom", "Austria", "Belgium", "Denmark", "Finland",
                                  "France", "Germany", "Italy", "Luxembourg", "Netherlands", "Norway", "Portugal", "Spain", "Sweden", "Switzerland"})

        ' Defaults are written only when a value is missing, so later runs keep what GetData
        ' saved.
        If RegistryHelper.GetValue("LocateTypeBing") = "" Then RegistryHelper.SetValue("LocateTypeBing", "0")
        If RegistryHelper.GetValue("LocateOptBing") = "" Then RegistryHelper.SetValue("LocateOptBing", "0")
        If RegistryHelper.GetValue("LocateAmbBing") = "" Then RegistryHelper.SetValue("LocateAmbBing", "1")
        If RegistryHelper.GetValue("LocateAutoBing") = "" Then RegistryHelper.SetValue("LocateAutoBing", "0")
        If RegistryHelper.GetValue("LocateTextBing") = "" Then RegistryHelper.SetValue("LocateTextBing", "0")

        ' Setting Option2 to the opposite runs its CheckedChanged handler when the value changes,
        ' which enables the matching inputs.
        Option1.Checked = RegistryHelper.GetValue("LocateTypeBing") = "0"
        Option2.Checked = Not Option1.Checked
        ' Setting the index runs cmbFindOption_SelectedIndexChanged, which sets Label2 for the
        ' restored choice.
        cmbFindOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("LocateOptBing")))
        Check1.Checked = RegistryHelper.GetValue("LocateAmbBing") = "1"
        ' Autocopy first: its handler sets the text box, which is then restored.
        CheckBox1.Checked = RegistryHelper.GetValue("LocateAutoBing") = "1"
        ' If autocopy was saved on and text off, this change triggers the CheckBox2 warning while
        ' the dialog is being built.
        CheckBox2.Checked = RegistryHelper.GetValue("LocateTextBing") = "1"
    End Sub

    Private Sub Option2_CheckedChanged(sender As Object, e As EventArgs) Handles Option2.CheckedChanged
        ' Single-line and multi-part entry are exclusive: only one set of inputs is enabled at a
        ' time.
        GroupBox2.Enabled = Option2.Checked
        txtAddress1.Enabled = Not Option2.Checked
        Label2.Enabled = Not Option2.Checked
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Opens the route settings modally; Using disposes the form once it closes.
            Using frm As New BingRouteSettings
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.InsertJALRARENLocateBing: " & ex.Message, "Unable To Complete Request",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Checking autocopy turns on conversion to text, and unchecking it turns conversion off.
        ' In the second case the CheckBox2 handler sees autocopy off and shows no warning.
        CheckBox2.Checked = CheckBox1.Checked
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        ' The warning appears only when text is turned off while autocopy stays on.
        If CheckBox1.Checked = True And CheckBox2.Checked = False Then
            MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENLocateBing " &
                   "formulas will result in requests to the Bing Maps Service. If your addresses are not changing set " &
                   "these formulas to text to avoid this and possible additional fees.", MsgBoxStyle.Exclamation, "Warning")
        End If
        ' Text requires autocopy. Re-checking an already checked CheckBox1 raises no event, so the
        ' two handlers do not loop.
        If CheckBox2.Checked = True Then CheckBox1.Checked = True
    End Sub

    Private Sub cmbFindOption_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFindOption.SelectedIndexChanged
        If cmbFindOption.Text = "Insert Location Map" Then
            ' The label changes only to hint at the range option; the 100-location figure is not
            ' checked here.
            Label2.Text = "Single-Line Address  (Enter Excel range for up to 100 locations)"
        Else
            Label2.Text = "Single-Line Address"
        End If
    End Sub
End Class
