' A dialog that builds a JALRARENZip4 worksheet formula and writes it into the active Excel cell.
' The formula takes the chosen output option and either a single-line address or separate street,
' city, state and zip fields. The constructor fills the option list and restores the last choices
' from the registry, and GetData saves them back before building the formula. Entries that resolve
' as Excel ranges go in as bare references, and other text is quoted. With autofill on, the
' formula is filled down to where a key column's data ends and can be turned into plain values.
Option Explicit On

Imports System.Windows
Imports System.Data.SqlClient
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Data.Entities.ZipStream

Public Class InsertJALRARENZip4

	Private _dataFeed As DataFeed
	Private _cancelled As Boolean

#Region "Properties"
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
#End Region

	''' <summary>
	''' Excel application passed to the constructor; every Range, ActiveCell and Selection call in
	''' this form goes through it.
	''' </summary>
	Private _objApp As Excel._Application


	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
		GetData()
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Checks run in order (API key, then required fields), and any failure exits with the dialog
	''' still open. The Finally block still restores the cursor on those exits. The form closes only
	''' after the formula has been written.
	''' </summary>
	Private Sub GetData()

		Try
			Me.Cursor = Cursors.WaitCursor


			Dim strFormula As String
			Dim formulaCol As Long
			Dim strCell As String

			' strQ1 pairs with the single-line address or the street, strQ2 with city, strQ3 with
			' state and strQ4 with zip.
			Dim strQ1 As String = """"
			Dim strQ2 As String = """"
			Dim strQ3 As String = """"
			Dim strQ4 As String = """"

			'JALRARENGeoData license key is required
			If UDF.JALRARENGeoDataKey = "" Then
				MsgBox("You must have a JALRARENGeoData API key to proceed.  Enter this in ""JALRARENGeoData Key""." _
				, MsgBoxStyle.Exclamation, "Missing Required Data")
				Exit Sub
			End If

			'check for required fields
			If Option1.Checked = True Then
				If txtAddress1.Text = "" Then
					MsgBox("You must enter an address to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
					txtAddress1.Focus()
					Exit Sub
				End If
			Else
				' This fails only when all four fields are empty, so any one filled field is
				' enough to continue.
				If txtStreet.Text = "" And txtCity.Text = "" And txtState.Text = "" And txtZip.Text = "" Then
					MsgBox("You must enter a street, city, state or zip to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
					txtStreet.Focus()
					Exit Sub
				End If

			End If

			Dim strSLAdd As String
			Dim strStreet As String
			Dim strCity As String
			Dim strState As String
			Dim strZip As String

			' The Select Case numbers follow the order the constructor adds the items, so iFind
			' equals the list position. Text matching no case leaves iFind at the Integer default
			' of 0.
			Dim iFind As Integer

			'find selected option
			Select Case cmbFindOption.Text
				Case "addressIn"
					iFind = 0
				Case "cityStateZipIn"
					iFind = 1
				Case "addressOut"
					iFind = 2
				Case "streetAddressOut"
					iFind = 3
				Case "cityStateZipOut"
					iFind = 4
				Case "fullAddressOut"
					iFind = 5
				Case "city"
					iFind = 6
				Case "state"
					iFind = 7
				Case "zipcode"
					iFind = 8
				Case "zip4"
					iFind = 9
				Case "addressType"
					iFind = 10
				Case "county"
					iFind = 11
				Case "countyFIPs"
					iFind = 12
				Case "stateFIPs"
					iFind = 13
				Case "timeZone"
					iFind = 14
				Case "dpbc"
					iFind = 15
				Case "congressionalDistrict"
					iFind = 16
				Case "nineDigitZipcode"
					iFind = 17
				Case "boxTypes"
					iFind = 18
				Case "boxType"
					iFind = 19
				Case "boxNumber"
					iFind = 20
				Case "preferredCity"
					iFind = 21
				Case "preferredState"
					iFind = 22

			End Select


			'set the registry
			RegistryHelper.SetValue("JALRARENZip4Opt", cmbFindOption.SelectedIndex)


			'single vs multi
			If Option1.Checked = True Then
				' 0 means single-line address and 1 means separate fields; the constructor reads
				' this back to restore the choice.
				RegistryHelper.SetValue("JALRARENZip4Type", 0)
			Else
				RegistryHelper.SetValue("JALRARENZip4Type", 1)

			End If

			If CheckBox1.Checked Then
				RegistryHelper.SetValue("JALRARENZip4Auto", 1)
			Else
				RegistryHelper.SetValue("JALRARENZip4Auto", 0)
			End If

			If CheckBox2.Checked Then
				RegistryHelper.SetValue("JALRARENZip4Text", 1)
			Else
				RegistryHelper.SetValue("JALRARENZip4Text", 0)
			End If

			'Create Formula and set to Active Cell
			strSLAdd = txtAddress1.Text
			If Option1.Checked = True Then
				'If Address is a range use Value in first cell otherwise
				'Set Quotes
				If TestAddress(txtAddress1.Text) Then
					' An entry that resolves as a range is written unquoted so Excel evaluates the
					' referenced cell instead of passing the literal text.
					strQ1 = ""
					strSLAdd = _objApp.Range(txtAddress1.Text).Cells(1, 1).Text
				End If

				' Each quote variable holds one double quote and is emptied when its field is a
				' cell reference or range name. For example, B2 gives =JALRARENZip4(5,B2), while 1
				' Main St gives =JALRARENZip4(5,"1 Main St").
				strFormula = "=JALRARENZip4(" & iFind & "," & strQ1 & txtAddress1.Text & strQ1 & ")"

			Else
				strStreet = txtStreet.Text
				If TestAddress(txtStreet.Text) Then
					strQ1 = ""
					strStreet = _objApp.Range(txtStreet.Text).Cells(1, 1).Text
				End If

				strCity = txtCity.Text
				If TestAddress(txtCity.Text) Then
					strQ2 = ""
					strCity = _objApp.Range(txtCity.Text).Cells(1, 1).Text
				End If

				strState = txtState.Text
				If TestAddress(txtState.Text) Then
					strQ3 = ""
					strState = _objApp.Range(txtState.Text).Cells(1, 1).Text
				End If

				strZip = txtZip.Text
				If TestAddress(txtZip.Text) Then
					strQ4 = ""
					strZip = _objApp.Range(txtZip.Text).Cells(1, 1).Text
				End If

				' For example, option 5 with fields A2, C2, D2 and E2 that all resolve as ranges
				' gives =JALRARENZip4(5,A2,C2,D2,E2).
				strFormula = "=JALRARENZip4(" & iFind & "," & strQ1 & txtStreet.Text & strQ1 _
					& "," & strQ2 & txtCity.Text & strQ2 _
					& "," & strQ3 & txtState.Text & strQ3 _
					& "," & strQ4 & txtZip.Text & strQ4 & ")"
			End If


			' Assigning text that starts with "=" to Value makes Excel store it as a formula.
			If Not CheckBox1.Checked Then
				'Enter the Formula and exit
				_objApp.ActiveCell.Value = strFormula
			Else

				'Enter Formula
				_objApp.ActiveCell.Value = strFormula
				'Now Auto Fill Do A Copy Down
				Dim lFormulaRow As Long		'Formula Row Position
				Dim lLastRow As Long		'Last Row In Sheet
				Dim lEndRow As Long		   ' End Row Position at Data End
				Dim lCol As Long			 'Col Position
				Dim i As Integer			 ' General variable
				Dim keyCol As Long		'Col Checked For Data End
				Dim rRow, rBelow, rPaste As Object 'Range Variables in Code

				'Get Active Col
				formulaCol = _objApp.ActiveCell.Column

				'Set LastCol To Get To Last Row
				keyCol = formulaCol - 1

				'Check if address was from multi-cell range
				'if it was change the col to eliminate looping through large table
				If Option1.Checked Then

					' By default the key column is the one just left of the formula, so a formula
					' in D5 checks column C. A referenced input column replaces it so the fill
					' follows the input data.
					If TestAddress(txtAddress1.Text) Then
						keyCol = _objApp.Range(txtAddress1.Text).Column
					End If
				End If
				If Option2.Checked Then
					If TestAddress(txtStreet.Text) Then
						keyCol = _objApp.Range(txtStreet.Text).Column
					End If
				End If
				' Zero is reached only when the formula sits in column A and no reference
				' overrides it. The message replaces the formula in that cell, and the dialog
				' stays open.
				If keyCol = 0 Then
					_objApp.ActiveCell.Value = "Error: Autocopy can't be used in Column A"
					Exit Sub
				End If
				'Get Last Row
				Dim s As String

				' Version is text such as "16.0". Under a comma decimal separator CDbl would
				' misread the dot, so it is swapped first.
				s = _objApp.Version
				If Common.DecimalSeparator() = "," Then
					s = Replace(s, ".", ",")
				End If
				' From version 12 the grid is 1,048,576 rows by 16,384 columns; earlier versions
				' have 65,536 by 256.
				If CDbl(s) >= 12.0 Then
					lLastRow = 1048576
					lCol = 16384
				Else
					lLastRow = 65536
					lCol = 256
				End If


				'Get Row Of Formula
				lFormulaRow = _objApp.ActiveCell.Row
				'Check each cell to find where data stops
				For i = 1 To lLastRow
					'Check if we are at the end
					If lFormulaRow + i = lLastRow + 1 Then
						' Reaching past the sheet's last row stops the fill there. A formula
						' placed in the last row stops at i = 1 with lEndRow equal to that row.
						lEndRow = lLastRow
						Exit For
					End If
					If Microsoft.VisualBasic.Trim(_objApp.ActiveWorkbook.ActiveSheet.Cells(lFormulaRow + i, keyCol).Value) = "" Then
						' lEndRow is the row above the first blank key cell. With the formula in
						' row 2 and the key column filled in rows 3 to 10, i = 9 gives lEndRow =
						' 10. A blank directly below gives lEndRow equal to the formula row, so
						' only that cell is filled.
						lEndRow = lFormulaRow + i - 1
						Exit For
					End If
				Next i
				' Setting Formula on the whole column range makes Excel shift relative references
				' row by row, so A2 in the first row becomes A3 in the next.
				rRow = _objApp.ActiveWorkbook.ActiveSheet.Range(_objApp.ActiveWorkbook.ActiveSheet.Cells(lFormulaRow, formulaCol), _
				_objApp.ActiveWorkbook.ActiveSheet.Cells(lEndRow, formulaCol))
				'Select Range To Paste
				rRow.Select()
				'Paste Formula In Range
				_objApp.Selection.Formula = strFormula

				' Copying the range and pasting values replaces the formulas with their results so
				' later recalculation does not call the service again. Setting CutCopyMode to 0
				' then ends copy mode.
				If CheckBox2.Checked Then
					_objApp.Selection.copy()
					_objApp.Selection.PasteSpecial(Excel.XlPasteType.xlPasteValues)
					_objApp.CutCopyMode = 0
				End If

			End If

			Me.Close()

		Catch ex As Exception
			MessageBox.Show(ex.Message)
		Finally
			'Return cursor to default
			Me.Cursor = Cursors.Default
		End Try

	End Sub

	''' <summary>
	''' On Error Resume Next leaves rData as Nothing when Range rejects the text. So cell addresses
	''' and defined names return True, while free text such as a street address returns False.
	''' </summary>
	Private Function TestAddress(ByVal argCell As String) As Boolean

		Dim rData As Excel.Range

		On Error Resume Next
		rData = _objApp.Range(argCell)
		TestAddress = (rData IsNot Nothing)

		On Error GoTo 0

	End Function

	''' <summary>
	''' With nothing stored, the defaults are single-line entry, option 5 (fullAddressOut), autofill
	''' on and values on, and each default is written to the registry.
	''' </summary>
	Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		'Store application object local
		_objApp = objApp
		FeedName = JALRARENDataFeed

		'Add Find Options
		cmbFindOption.Items.Clear()
		With cmbFindOption.Items
			.Add("addressIn")
			.Add("cityStateZipIn")
			.Add("addressOut")
			.Add("streetAddressOut")
			.Add("cityStateZipOut")
			.Add("fullAddressOut")
			.Add("city")
			.Add("state")
			.Add("zipcode")
			.Add("zip4")
			.Add("addressType")
			.Add("county")
			.Add("countyFIPs")
			.Add("stateFIPs")
			.Add("timeZone")
			.Add("dpbc")
			.Add("congressionalDistrict")
			.Add("nineDigitZipcode")
			.Add("boxTypes")
			.Add("boxType")
			.Add("boxNumber")
			.Add("preferredCity")
			.Add("preferredState")
		End With
		cmbFindOption.SelectedValue = "fullAddressOut"

		'Set Defaults From Registry

		'Type (Single or Multi)
		If RegistryHelper.GetValue("JALRARENZip4Type") = "" Then
			RegistryHelper.SetValue("JALRARENZip4Type", "0")
			Option1.Checked = True
		Else
			If RegistryHelper.GetValue("JALRARENZip4Type") = "0" Then
				Option1.Checked = True
				Option2.Checked = False
			Else
				Option1.Checked = False
				Option2.Checked = True
			End If
		End If

		'Option #
		If RegistryHelper.GetValue("JALRARENZip4Opt") = "" Then
			RegistryHelper.SetValue("JALRARENZip4Opt", "5")
			cmbFindOption.SelectedIndex = 5
		Else
			' The stored value is the SelectedIndex that GetData saved, read back through CSng and
			' then CInt.
			cmbFindOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("JALRARENZip4Opt")))
		End If

		'Autofill Down
		If RegistryHelper.GetValue("JALRARENZip4Auto") = "" Then
			RegistryHelper.SetValue("JALRARENZip4Auto", "1")
			CheckBox1.Checked = True
		Else
			If RegistryHelper.GetValue("JALRARENZip4Auto") = "1" Then
				CheckBox1.Checked = True
			Else
				CheckBox1.Checked = False
			End If
		End If

		' This is restored after the autofill flag because setting CheckBox1 copies its state onto
		' CheckBox2 through its handler. Restoring CheckBox2 last keeps the saved value. Restoring
		' it as 0 while autofill is on shows the warning from CheckBox2's handler during
		' construction.
		If RegistryHelper.GetValue("JALRARENZip4Text") = "" Then
			RegistryHelper.SetValue("JALRARENZip4Text", "1")
			CheckBox2.Checked = True
		Else
			If RegistryHelper.GetValue("JALRARENZip4Text") = "1" Then
				CheckBox2.Checked = True
			Else
				CheckBox2.Checked = False
			End If
		End If

	End Sub

	''' <summary>
	''' Separate-field entry enables GroupBox2 and disables the single-line box and its label;
	''' clearing it does the reverse.
	''' </summary>
	Private Sub Option2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option2.CheckedChanged
		If Option2.Checked = True Then
			GroupBox2.Enabled = True
			txtAddress1.Enabled = False
			Label2.Enabled = False
		Else
			GroupBox2.Enabled = False
			txtAddress1.Enabled = True
			Label2.Enabled = True

		End If
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Try
			' Launch the datafeed settings form
			Using frm As New JALRARENGeoDataSettings
				' The settings form is shown modally, and Using disposes it once it closes.
				frm.ShowDialog()
			End Using

		Catch ex As Exception
			MessageBox.Show("ZalvaRa.InsertJALRARENZip4: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try

	End Sub

	Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
		' Turning autofill off also turns off value conversion, because conversion only happens
		' inside the autofill branch of GetData.
		CheckBox2.Checked = CheckBox1.Checked
	End Sub

	Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
		' The warning appears only when autofill stays on and its results are left as live
		' formulas.
		If CheckBox1.Checked = True And CheckBox2.Checked = False Then
			MsgBox("Please be aware that additional sorting or filtering on a range with existing JALRARENZip4 formulas will result in requests to the JALRARENGeoData Service. If your data is not changing set these formulas to text to avoid this and possible additional token usage.", MsgBoxStyle.Exclamation, "Warning")
		End If
		' Checking value conversion forces autofill on, keeping the two boxes consistent with
		' GetData.
		If CheckBox2.Checked = True Then
			CheckBox1.Checked = True
		End If
	End Sub

	Private Sub cmbFindOption_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFindOption.SelectedIndexChanged
		' The label gains the range hint only when the combo text is exactly "Insert Location
		' Map".
		If cmbFindOption.Text = "Insert Location Map" Then
			Label2.Text = "Single-Line Address" & " " & " (Enter Excel range for up to 100 locations)"
		Else
			Label2.Text = "Single-Line Address"
		End If
	End Sub

	Private Sub InsertJALRARENZip4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

	End Sub

	Private Sub Option1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option1.CheckedChanged

	End Sub
End Class
