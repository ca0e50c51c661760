' A form lets the user narrow zip code data by state, county and city, then puts a JALRARENZipList
' formula or a list of rows into the active Excel sheet. Loading fills the state list. Choosing a
' state fills the counties, and choosing a county fills the cities. Each list comes from a SQL
' query through FeedManager against the table named by UserSession.FeedDataTableName, joined by
' UNION with the Canada table when UDF.Canada_flg is set. OK runs GetData, which checks the input,
' builds the formula and, for the array and text report outputs, queries the matching rows to size
' or fill the target range, then saves the options to the registry that the constructor reads
' back.
Imports System.Data.SqlClient
Imports System.Text
Imports JALRAREN.ZipStream
Imports JALRAREN.ZipStream.DataClient
Imports System.Linq
Imports JALRAREN.Data.Entities.ZipStream

Public Class InsertZipList
	''' <summary>
	''' Set only by the constructor; GetData reads the Excel version, the active cell and the active
	''' sheet through it, so the form needs it before OK is pressed.
	''' </summary>
	Private _objApp As Excel._Application
	''' <summary>
	''' Refreshed by both combo handlers from UserSession.DataFeeds by matching FeedName;
	''' FirstOrDefault leaves it Nothing when no feed matches.
	''' </summary>
	Private _dataFeed As DataFeed
	Private _cancelled As Boolean
	Private _FeedName As String
	''' <summary>
	''' Set in the constructor when any database setting is flagged international; here it changes
	''' only the captions in BindDataFeeds.
	''' </summary>
	Private isInternational As Boolean = False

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

    Public Property FeedName As String
        Get
            Return _FeedName
        End Get
        Set(ByVal value As String)
            _FeedName = value
        End Set
    End Property

	''' <summary>
	''' On Error Resume Next skips any failing registry write silently. The options are saved
	''' whether GetData wrote output or returned early on a validation message.
	''' </summary>
	Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
		On Error Resume Next
		Call GetData()
		If chkShowZip.Checked = True Then
			' Stored as 1 or 0; the constructor treats only the text "1" as checked.
			RegistryHelper.SetValue("ShowZip", 1)
		Else
			RegistryHelper.SetValue("ShowZip", 0)
		End If
		' The index is stored rather than the text, and the constructor restores it through
		' SelectedIndex.
		RegistryHelper.SetValue("ZipListOut", cmbResultOut.SelectedIndex)
		RegistryHelper.SetValue("ZipListMaxNum", txtNumber.Text)

	End Sub
	
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
	    Me.Close()
	End Sub
	
	''' <summary>
	''' Only the state list is filled here; the county and city lists wait for the selection
	''' handlers.
	''' </summary>
	Private Sub InsertZipList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Call BindDataFeeds()
	End Sub
	
	Private Sub GetData()
		Dim InputString As String
		Dim mystartingrow, mystartingcolumn, myendingrow, myendingcolumn As Long
        Dim SQLString As String
        Dim Quote As String
        Dim arrayAddress As Object
        Dim answer As Object

		Dim feednamesource As String

        ' Picks the premium table or the standard one; every query compares it in upper case, so
        ' the letter case of the setting does not matter.
        feednamesource = UserSession.FeedDataTableName

		Try
			Me.Cursor = Cursors.WaitCursor

			' Chr(34) is the double quote that wraps each formula argument as a string literal.
			Quote = Chr(34)
			If cmbState.Text = "" Then
				MessageBox.Show("Please select a state to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				cmbState.Focus()
				Exit Sub
			End If
			' Together with the next check this rejects text, zero and negatives; fractions such
			' as 2.4 pass and are rounded further down.
			If (IsNumeric(txtNumber.Text) = False) Then
				MessageBox.Show("You must enter a positive value for the number of returned zip codes in order to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				txtNumber.Focus()
				Exit Sub
			End If
			If CDbl(txtNumber.Text) < 1 Then
				MessageBox.Show("You must enter a numeric value > 1 in order to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				txtNumber.Focus()
				Exit Sub
			End If

			Dim x_version As String
			x_version = _objApp.Version
			' A version string such as "12.0" would not parse with CDbl under a comma-decimal
			' culture, so the dot becomes "12,0", which gives 12.
			If Common.DecimalSeparator() = "," Then
				x_version = Replace(x_version, ".", ",")
			End If

			' Version 12 and later allow up to 1,000,000 rows and older versions 65000, both below
			' the grid sizes used in the bounds check further down.
			If CDbl(x_version) >= 12 Then
                If CDbl(txtNumber.Text) > 1000000 Then
                    MessageBox.Show("You must enter a numeric value <= 1,000,000 for Maximum Rows in order to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtNumber.Focus()
                    Exit Sub
                End If
            Else
                If CDbl(txtNumber.Text) > 65000 Then
                    MessageBox.Show("You must enter a numeric value <= 65000 for Maximum Rows in order to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtNumber.Focus()
                    Exit Sub
                End If
            End If

			' Math.Round on a Double rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4;
			' the rounded value is what later sizes the range.
			txtNumber.Text = Math.Round(CDbl(txtNumber.Text))


			' returnFlag 1 asks the formula for zip codes only. columnInsert counts the columns
			' after the first: 3 gives zip, city, state and county, and 0 gives the zip column
			' alone.
			Dim returnFlag As Integer 
            returnFlag = 0
			Dim columnInsert As Integer 
            columnInsert = 3
            If chkShowZip.Checked = True Then
                returnFlag = 1
                columnInsert = 0
            End If

			Dim output As Integer 
            output = 0
            ' The formula's fourth argument is 0 for the array output and 1 for any other choice.
            If cmbResultOut.Text <> "Array Formula" Then output = 1

            ' With default options the formula gets only three arguments. Example:
            ' =JALRARENZipList("Ohio","","").
            If output = 0 And returnFlag = 0 Then
                InputString = "=JALRARENZipList(" & Quote & cmbState.Text & Quote & "," & Quote & cmbCounty.Text & Quote & "," &  Quote & cmbCity.Text & Quote & ")"
            Else
                ' Example: state Ohio, no county or city, Text Report, zip only checked gives
                ' =JALRARENZipList("Ohio","","",1,1).
                InputString = "=JALRARENZipList(" & Quote & cmbState.Text & Quote & "," & Quote & cmbCounty.Text & Quote & "," & Quote & cmbCity.Text & Quote & "," & output & "," & returnFlag & ")"
            End If


            ' Only these two outputs query the database here; any other choice puts the formula in
            ' the active cell and leaves the worksheet function to compute it.
            If cmbResultOut.Text = "Array Formula" Or cmbResultOut.Text = "Text Report" Then
                Dim selectedCity, sTemp, selectedState, countyname As String
                Dim sWhereClause As StringBuilder = New StringBuilder()


                ' Each condition is wrapped in parentheses, and a trailing ")" tells the next
                ' condition to add " And ". State is required above, so the clause always gets at
                ' least the state condition. Single quotes are doubled to keep each value inside
                ' its SQL literal.
                sWhereClause.Append("WHERE ")

                If cmbCity.Text <> "" Then
                    selectedCity = cmbCity.Text.Replace("'", "''")
                    ' The city list is filled from CityAliasName, so a chosen alias must match
                    ' either column.
                    sTemp = "(City = '" & selectedCity & "' OR CityAliasName = '" & selectedCity & "')"
                    sWhereClause.Append(sTemp)
                End If

                If cmbState.Text <> "" Then
                    ' The state list shows StateFullName, so the value is compared with both the
                    ' code column and the full name.
                    selectedState = cmbState.Text.Replace("'", "''")

                    If (Strings.Right(sWhereClause.ToString(), 1) = ")") Then
                        sTemp = " And (State = '" & selectedState & "' OR StateFullName = '" & selectedState & "')"
                        sWhereClause.Append(sTemp)
                    Else
                        sTemp = "(State = '" & selectedState & "' OR StateFullName = '" & selectedState & "')"
                        sWhereClause.Append(sTemp)
                    End If
                End If

                If cmbCounty.Text <> "" Then
                    countyname = cmbCounty.Text.Replace("'", "''")

                    If (Strings.Right(sWhereClause.ToString(), 1) = ")") Then
                        sTemp = " And (CountyName = '" & countyname & "')"
                        sWhereClause.Append(sTemp)
                    Else
                        sTemp = "(CountyName = '" & countyname & "')"
                        sWhereClause.Append(sTemp)
                    End If
                End If

                ' With the Canada flag the same WHERE clause goes to both tables, and UNION merges
                ' them with one ZipCode sort.
                If UDF.Canada_flg Then
                    If UCase(feednamesource) = "JALRARENZIPCODEPREMIUM" Then
                        SQLString = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCodePremium " & sWhereClause.ToString() & " Union Select Distinct ZipCode, City, State, CountyName From JALRARENCanada " & sWhereClause.ToString() & " Order By ZipCode Asc"
                    Else
                        SQLString = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCode " & sWhereClause.ToString() & " Union Select Distinct ZipCode, City, State, CountyName From JALRARENCanada " & sWhereClause.ToString() & " Order By ZipCode Asc"
                    End If
                Else
                    If UCase(feednamesource) = "JALRARENZIPCODEPREMIUM" Then
                        SQLString = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCodePremium " & sWhereClause.ToString() & " Order By ZipCode Asc"
                    Else
                        SQLString = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCode " & sWhereClause.ToString() & " Order By ZipCode Asc"
                    End If

                End If

                Dim manager As JALRAREN.ZipStream.DataClient.FeedManager = New FeedManager()
                Dim dt As DataTable
                dt = manager.ExecuteSql(SQLString.ToString())
                Dim ErrorString As Object = "Unknown Request Error"

                ' The requested count is cut to the rows found, so 500 requested with 120 found
                ' gives 120. With no rows it stays at the requested number, so the array range is
                ' sized by the request.
                Dim maxnum As Long = CDbl(txtNumber.Text)
				If dt.Rows.Count > 0 Then
					If maxnum > dt.Rows.Count Then maxnum = dt.Rows.Count
				End If

				'support 1,000,000 rows for Office 2007 (xl exl12.exe): txtNumber Max value 1,000,000
				Dim numrows As Long
				Dim numcols_z As Long
				x_version = _objApp.Version
				If Common.DecimalSeparator() = "," Then
					x_version = Replace(x_version, ".", ",")
				End If

                ' These are the full sheet grid sizes, used only for the bounds check below.
                If CDbl(x_version) >= 12 Then
                    numrows = 1048576 '1048576 rows for Excel2007 (xl exl12.exe)
                    numcols_z = 16384 '16384 columns for Excel2007 (xl exl12.exe)
                Else
                    numrows = 65536 '65536 rows for Excel2003
                    numcols_z = 256 '256 columns for Excel2003
                End If

				' Example: active cell at row 10, column 2, with 120 rows and four columns gives
				' rows 10 to 129 and columns 2 to 5.
				mystartingrow = _objApp.ActiveCell.Row
				mystartingcolumn = _objApp.ActiveCell.Column
				myendingcolumn = mystartingcolumn + columnInsert
                myendingrow = mystartingrow + maxnum - 1

				' Going past the grid closes the form without writing anything.
				If myendingcolumn > numcols_z Or myendingrow > numrows Then
					MsgBox("Out of bounds range specfied, please try again")
					Me.Close()
					Exit Sub
				End If

				' Only the starting cell is tested. When it belongs to an array, the whole
				' CurrentArray is cleared, because Excel will not overwrite part of an array
				' formula.
				If _objApp.ActiveSheet.Cells(mystartingrow, mystartingcolumn).HasArray = True Then
					answer = MsgBox("This operation will overwrite an Excel formula array in the specified range. Do you wish to proceed?", MsgBoxStyle.YesNo, "Alert")
					' No closes the dialog without writing anything.
					If answer = vbNo Then
						Me.Close()
						Exit Sub
					Else
						arrayAddress = _objApp.ActiveSheet.Cells(mystartingrow, mystartingcolumn).CurrentArray.Address
						_objApp.ActiveSheet.Range(arrayAddress).ClearContents()
					End If
				End If

				'Excel 2003 does not support more than 65536 rows ==> fill up cell values to the active sheet
				'Excel 2003 does not support the JALRARENZipList's Array formula for more than 65536 rows.
				If maxnum > 65000 Or cmbResultOut.Text = "Text Report" Then
                    ' Values are written cell by cell. The leading apostrophe makes Excel store
                    ' the zip code as text, so leading zeros are kept.
                    For i As Long = 0 To Math.Min(maxnum, dt.Rows.Count) - 1
                        _objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn) = "'" & dt.Rows(i).Item(0).ToString 'ZIP code

						If chkShowZip.Checked = False Then
							_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn + 1) = dt.Rows(i).Item(1).ToString 'City
							_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn + 2) = dt.Rows(i).Item(2).ToString 'State
							_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn + 3) = dt.Rows(i).Item(3).ToString 'County Name
						End If
						'9/14/07: Demo limited export to 1000 rows
						If Not UDF.IsRegistered And i > 999 Then
							_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn) = "Demo Limited to 1000 Rows. No Limit in Registered Version"
							If chkShowZip.Checked = False Then
								_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn + 1) = "Demo Limited to 1000 Rows. No Limit in Registered Version" 'City
								_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn + 2) = "Demo Limited to 1000 Rows. No Limit in Registered Version" 'State
								_objApp.ActiveSheet.Cells(mystartingrow + i, mystartingcolumn + 3) = "Demo Limited to 1000 Rows. No Limit in Registered Version" 'County Name
							End If
						End If
					Next
				Else
					' The whole target block is selected and given one array formula, so the
					' worksheet function fills it; here the query result only sizes the block.
					_objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(mystartingrow, mystartingcolumn), _objApp.ActiveSheet.Cells(myendingrow, myendingcolumn)).Select()
					_objApp.Selection.FormulaArray = InputString
				End If

			Else
				' Other outputs put the formula text in the active cell only, with no range sizing
				' or overwrite check.
				_objApp.ActiveCell.Value = InputString
			End If

			' The form closes only on this path; a thrown error shows its message and the form
			' stays open.
			Me.Close()

		Catch ex As Exception
			MessageBox.Show(ex.Message)
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub
	
	''' <summary>
	''' Sets the captions for Canadian or international data, then loads the distinct full state
	''' names into the state combo.
	''' </summary>
	Private Sub BindDataFeeds()
		Dim feedsource As String
        feedsource = UserSession.FeedDataTableName


        Dim datafields(300) As JALRAREN.Data.Entities.ZipStream.DataField
		
		Dim i As Integer 
        i = 0
		
        Try
            Me.Cursor = Cursors.WaitCursor

            If UDF.Canada_flg Or isInternational Then
                Label1.Text = "State/" & vbNewLine & "Province:"
                chkShowZip.Text = "Only Show Postal Codes"
                Me.Text = "Create Zip (Postal Code) List"
            Else
                Label1.Text = "State:"
                chkShowZip.Text = "Only Show Zip Codes"
                Me.Text = "Create Zip Code List"
            End If

            Dim Sql As StringBuilder = New StringBuilder()

            If UDF.Canada_flg Then
                If UCase(feedsource) = "JALRARENZIPCODEPREMIUM" Then
                    Sql.Append("SELECT Distinct StateFullName From JALRARENZipCodePremium Union Select Distinct StateFullName From JALRARENCanada Order By StateFullName Asc")
                Else
                    Sql.Append("SELECT Distinct StateFullName From JALRARENZipCode Union Select Distinct StateFullName From JALRARENCanada Order By StateFullName Asc")
                End If
            Else
                If UCase(feedsource) = "JALRARENZIPCODEPREMIUM" Then
                    Sql.Append("SELECT Distinct StateFullName From JALRARENZipCodePremium Order By StateFullName ASC")
                Else
                    Sql.Append("SELECT Distinct StateFullName From JALRARENZipCode Order By StateFullName ASC")
                End If
            End If

            Dim manager As JALRAREN.ZipStream.DataClient.FeedManager = New FeedManager()
            Dim dt As DataTable
            dt = manager.ExecuteSql(Sql.ToString())

            Dim ErrorString As Object

			ErrorString = "Unknown Request Error"

			cmbState.Items.Clear()
			'StateFullName
			If dt.Rows.Count > 0 Then
				For i = 0 To dt.Rows.Count - 1
					' Blank names are skipped. Setting Sorted sorts the list again after the SQL
					' ordering, and index -1 leaves no state chosen, so the user must pick one.
					If dt.Rows(i).Item(0).ToString <> "" Then cmbState.Items.Add(dt.Rows(i).Item(0).ToString)
				Next i
				cmbState.Sorted = True
				cmbState.SelectedIndex = -1
			End If

			' The form is shown from inside its own Load handler once the state list is filled.
			MyBase.Show()
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		Finally
			Me.Cursor = Cursors.Default
		End Try
		
	End Sub
	
    ''' <summary>
    ''' A new state clears the county and city. The county combo is enabled, while the city stays
    ''' disabled until a county is chosen, except in the N/A case below.
    ''' </summary>
    Private Sub cmbState_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbState.SelectedIndexChanged
        Dim feedsource As String
        feedsource = UserSession.FeedDataTableName

        Dim ErrorString As Object
        Dim r As Integer = 0

        Try
            Me.Cursor = Cursors.WaitCursor

            cmbCounty.Enabled = True
            cmbCounty.Text = Nothing
            cmbCity.Enabled = False
            cmbCity.Items.Clear()
            cmbCity.Text = Nothing
            SelectedDataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = FeedName).FirstOrDefault

            Dim Sql As StringBuilder = New StringBuilder()
            ' The selected item is used, not the typed text, with quotes doubled for the SQL
            ' literal.
            Dim stateText As String = Replace(CStr(cmbState.SelectedItem), "'", "''")

            'County

            'Cause display only counties that are available on the selected state.
            If UDF.Canada_flg Then
                If UCase(feedsource) = "JALRARENZIPCODEPREMIUM" Then
                    Sql.Append(String.Format("SELECT Distinct CountyName From JALRARENZipCodePremium WHERE StateFullName = '{0}' Union Select Distinct CountyName From JALRARENCanada WHERE StateFullName = '{0}' Order By CountyName ASC", stateText))
                Else
                    Sql.Append(String.Format("SELECT Distinct CountyName From JALRARENZipCode WHERE StateFullName = '{0}' Union Select Distinct CountyName From JALRARENCanada WHERE StateFullName = '{0}' Order By CountyName ASC", stateText))
                End If
            Else
                If UCase(feedsource) = "JALRARENZIPCODEPREMIUM" Then
                    Sql.Append(String.Format("SELECT Distinct CountyName From JALRARENZipCodePremium WHERE StateFullName = '{0}' Order By CountyName ASC", stateText))
                Else
                    Sql.Append(String.Format("SELECT Distinct CountyName From JALRARENZipCode WHERE StateFullName = '{0}' Order By CountyName ASC", stateText))
                End If
            End If

            Dim manager As JALRAREN.ZipStream.DataClient.FeedManager = New FeedManager()
            Dim dt As DataTable
            dt = manager.ExecuteSql(Sql.ToString())

            ErrorString = "Unknown Request Error"

            cmbCounty.Items.Clear()

            If dt.Rows.Count > 0 Then
                For r = 0 To dt.Rows.Count - 1
                    ' County names are added in proper case, and that text is what the city query
                    ' and GetData later send as CountyName.
                    cmbCounty.Items.Add(StrConv(dt.Rows(r).Item(0).ToString, VbStrConv.ProperCase))
                Next r
                cmbCounty.Sorted = True
                cmbCounty.SelectedIndex = -1
            End If

            ' A state whose first county after sorting is "N/A" goes straight to the city list,
            ' which is enabled while the county shows N/A. If the query returns no counties,
            ' Items(0) throws and the Catch shows its message.
            If cmbCounty.Items(0) = "N/A" Then
                cmbCity.Items.Clear()
                cmbCity.Enabled = True
                cmbCounty.Text = "N/A"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
	
	''' <summary>
	''' Returns True when the text resolves to a range. Under On Error Resume Next a bad address
	''' fails the assignment, leaving rng Nothing, so the result is False.
	''' </summary>
	Private Function TestAddress(ByVal argCell As String) As Boolean
		On Error Resume Next
		Dim rng As Excel.Range
		rng = _objApp.Range(argCell)
		TestAddress = (Not (rng Is Nothing))
		On Error GoTo 0
	End Function
	
	''' <summary>
	''' Runs the same output path as OK but does not save the options to the registry.
	''' </summary>
	Private Sub CFListBox_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Call GetData()
	End Sub
	
	''' <summary>
	''' Restores the saved options, writing defaults on first use: zip only off, 65000 rows, first
	''' output choice. On Error Resume Next lets a bad stored value skip just its own step, so the
	''' rest still loads.
	''' </summary>
	Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
		MyBase.New()
		On Error Resume Next
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		_objApp = objApp
		FeedName = JALRARENDataFeed
        If RegistryHelper.GetValue("ShowZip") = "" Then
            RegistryHelper.SetValue("ShowZip", 0)
            chkShowZip.Checked = False
        Else
            If RegistryHelper.GetValue("ShowZip") = "1" Then
                chkShowZip.Checked = True
            Else
                chkShowZip.Checked = False
            End If
        End If

        If RegistryHelper.GetValue("ZipListMaxNum") = "" Then
            RegistryHelper.SetValue("ZipListMaxNum", 65000)
            txtNumber.Text = "65000"
        Else
            txtNumber.Text = RegistryHelper.GetValue("ZipListMaxNum")
        End If

        If RegistryHelper.GetValue("ZipListOut") = "" Then
            RegistryHelper.SetValue("ZipListOut", 0)
            cmbResultOut.SelectedIndex = 0
        Else
            ' The stored index is parsed as a number and then made an Integer for SelectedIndex.
            cmbResultOut.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("ZipListOut")))
        End If

        Dim settings As IList(Of DatabaseSetting) = UserSession.DatabaseSettings
        ' Any one international database setting is enough to switch the captions set in
        ' BindDataFeeds.
        Dim current As DatabaseSetting = settings.Where(Function(m) m.IsInternational = True).FirstOrDefault

        If Not current Is Nothing Then
            isInternational = True
        End If

	End Sub
	
	''' <summary>
	''' A new county clears and enables the city combo, then fills it with the distinct city alias
	''' names for that county and state.
	''' </summary>
	Private Sub cmbCounty_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbCounty.SelectedIndexChanged
		Dim feedsource As String
        feedsource = UserSession.FeedDataTableName

        Dim ErrorString As Object
        Dim r As Integer = 0

        Try
            Me.Cursor = Cursors.WaitCursor

            cmbCity.Enabled = True
			cmbCity.Items.Clear()
			cmbCity.Text = Nothing
			SelectedDataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = FeedName).FirstOrDefault

            Dim Sql As StringBuilder = New StringBuilder()
            ' Both values come from the combos' Text, not the selected items, with single quotes
            ' doubled.
            Dim countyText As String = cmbCounty.Text.Replace("'", "''")
            Dim stateText As String = cmbState.Text.Replace("'", "''")

            'City (AliasCityName)
            If UDF.Canada_flg Then
                If UCase(feedsource) = "JALRARENZIPCODEPREMIUM" Then
                    Sql.Append(String.Format("SELECT Distinct CityAliasName From JALRARENZipCodePremium WHERE CountyName = '" & countyText & "' And StateFullName = '" & stateText & "' Union Select Distinct CityAliasName From JALRARENCanada WHERE StateFullName = '" & stateText & "' And CountyName = '" & countyText & "' Order By CityAliasName ASC", cmbState.SelectedItem))
                Else
                    Sql.Append(String.Format("SELECT Distinct CityAliasName From JALRARENZipCode WHERE CountyName = '" & countyText & "' And StateFullName = '" & stateText & "' Union Select Distinct CityAliasName From JALRARENCanada WHERE StateFullName = '" & stateText & "' And CountyName = '" & countyText & "' Order By CityAliasName ASC", cmbState.SelectedItem))
                End If
            Else
                If UCase(feedsource) = "JALRARENZIPCODEPREMIUM" Then
                    Sql.Append(String.Format("SELECT Distinct CityAliasName From JALRARENZipCodePremium WHERE CountyName = '" & countyText & "' And StateFullName = '" & stateText & "' Order By CityAliasName ASC", cmbState.SelectedItem))
                Else
                    Sql.Append(String.Format("SELECT Distinct CityAliasName From JALRARENZipCode WHERE CountyName = '" & countyText & "' And StateFullName = '" & stateText & "' Order By CityAliasName ASC", cmbState.SelectedItem))

                End If
            End If

            Dim manager As JALRAREN.ZipStream.DataClient.FeedManager = New FeedManager()
            Dim dt As DataTable
            dt = manager.ExecuteSql(Sql.ToString())

            ErrorString = "Unknown Request Error"

			If dt.Rows.Count > 0 Then
				For r = 0 To dt.Rows.Count - 1
					cmbCity.Items.Add(StrConv(dt.Rows(r).Item(0).ToString, VbStrConv.ProperCase))
				Next r
				' No city is preselected; an empty city adds no city condition in GetData, and the
				' formula gets "" for it.
				cmbCity.Sorted = True
				cmbCity.SelectedIndex = -1
			End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
