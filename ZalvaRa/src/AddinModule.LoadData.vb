' Fills a block of worksheet cells with feed data for a run of key values, either as literal
' values fetched by one SQL query per key (LoadData) or as worksheet formulas that call a function
' named after the feed (InsertFormulas). Both walk Posnum items from the selected cell. The
' session's IndexList setting decides the layout: either items advance down rows with their fields
' spread across columns from Colleft, or items advance across columns with their fields stacked
' down rows from Rowtop. Field names containing "Map -" are not written as data but passed to
' SetMapLink, which pulls the key out of its "(key,..." text, normalises it with FormatZip and
' anchors a map hyperlink in the target cell, using TestAddress to tell a cell reference from a
' literal key.
Option Strict Off
Option Explicit On
Imports System.Text
Imports JALRAREN.Common.Settings
Imports JALRAREN.Common.Norms
Imports JALRAREN.Common.Extensions
Imports JALRAREN.Common.Enums
Imports AddinExpress.MSO
Imports System.Security.Cryptography
Imports Microsoft.Office.Core
Imports JALRAREN.Common.Mapping.Renderers
Imports JALRAREN.Common
Imports ZalvaRa.UserInterface
Imports ZalvaRa.JALRARENLibraryDataSet
Imports JALRAREN.Data.Entities.ZipStream

Partial Public Class AddinModule
	Inherits ADXAddinModule

	''' <summary>
	''' Each pass reads the key from the cell at Row_sel, Col_sel, runs one query for it, and writes
	''' one output cell per name in SelectedFieldNames. Row_sel or Col_sel is then advanced so the
	''' next pass reads the next key.
	''' </summary>
	Private Sub LoadData(Row_sel As Integer, Col_sel As Integer, Posnum As Integer, Rowtop As Integer, Colleft As Integer, FirstSymbolLocation As String, SelectedFieldIDs As String, SelectedFieldNames As String)

		' Captured once so that every later cell write targets the workbook and sheet that were
		' active when the load began.
		Dim ActiveWorkbookName As String = ExcelApp.ActiveWorkbook.Name
		Dim ActiveSheetName As String = ExcelApp.ActiveSheet.Name.ToString()
		Dim selectColumns As String = ""

		Try


			Dim xtr As Integer = 0
			Dim xtc As Integer = 0

			Dim attribarray() As String
			Dim attribcolval As String = ""
			Dim selectedval As String
			Dim frowsel As Integer
			Dim fcolsel As Integer
			Dim fieldidx As Integer

			Dim SelectedFeedTable As String
			Dim SymbolRecordSet As System.Data.DataTable
			Dim sb As StringBuilder
			Dim attribidvals() As String

			xtc = Col_sel
			xtr = Col_sel + Posnum - 1

			' With xlErrorHandler, pressing the cancel key raises a trappable error inside the Try
			' instead of halting, and the Catch recognises it by error number 18.
			ExcelApp.EnableCancelKey = Excel.XlEnableCancelKey.xlErrorHandler


			ExcelApp.DisplayStatusBar = True
			ExcelApp.StatusBar = "Downloading " & UserSession.ActiveDataFeed.FeedName & " Data.  Please wait....."

			If UserSession.IndexList = UserSession.IndexType.Columns Then
				xtc = Row_sel
				xtr = Row_sel + Posnum - 1
			End If

			For ii = 1 To Posnum

				'take attributes and put them in the columns

				selectedval = String.Empty

				If UserSession.IndexList = UserSession.IndexType.Columns Then
					selectedval = ExcelApp.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName).Cells(Row_sel, Col_sel).Text.ToString().Trim
				Else
					selectedval = ExcelApp.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName).Cells(Row_sel, Col_sel).Text.ToString().Trim
				End If

				attribarray = Split(SelectedFieldNames, ",")

				selectColumns = ""
				' Builds the SELECT list from data fields only. For example, "City,[- - -],Map -
				' Google,State" yields "City,State", because placeholders and map entries have no
				' table column.
				For i = 0 To attribarray.Length - 1


					If attribarray(i) <> "[- - -]" And InStr(1, attribarray(i), "Map -") = 0 Then
						selectColumns = selectColumns & attribarray(i) & ","
					End If
				Next
				' Drops the trailing comma. If every name was excluded, selectColumns stays empty.
				If selectColumns <> "" Then selectColumns = Left(selectColumns, Len(selectColumns) - 1)

				SelectedFeedTable = UserSession.ActiveDataFeed.FeedName
				'If the SelectedFeedTable = JALRARENZipCode we need to recheck this.
				If Left(UCase(SelectedFeedTable), 15) = "JALRARENZIPCODE" Then
					SelectedFeedTable = UserSession.FeedDataTableName
				End If
				sb = New StringBuilder("SELECT ")
				sb.Append(selectColumns).Append(" FROM ").Append(SelectedFeedTable)
				' The key is matched against the feed's first available field, with single quotes
				' doubled so a key such as O'Neil stays inside the literal. LIMIT 1 means at most
				' one row comes back.
				sb.Append(" WHERE ").Append(UserSession.ActiveDataFeed.AvailableDataFields.FirstOrNew().FieldName)
				sb.Append(" = '").Append(selectedval.Replace("'", "''")).Append("' LIMIT 1")

				SymbolRecordSet = UserSession.FeedManager.ExecuteSql(sb.ToString)


				attribidvals = Split(SelectedFieldIDs, ",")

				If UserSession.IndexList = UserSession.IndexType.Columns Then

					fcolsel = Colleft
					With ExcelApp.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName)
						fieldidx = 0
						' fieldidx counts only the data fields written so far, so it stays aligned
						' with the SELECT column order while placeholders and map entries are
						' skipped.
						For i = 0 To attribarray.Length - 1


							If attribarray(i).Contains("- - -") Then
								.cells(Row_sel, fcolsel) = String.Empty
							Else
								' "N/A" remains as the cell value when the query returned no row
								' for this key.
								attribcolval = "N/A"
								If attribarray(i).Contains("Map -") Then
									attribcolval = "(" & selectedval & "," & attribarray(i)
									SetMapLink(ExcelApp, attribcolval, Row_sel, fcolsel)
								Else
									If SymbolRecordSet.Rows.Count <> 0 Then
										attribcolval = SymbolRecordSet.Rows(0)(fieldidx).ToString()
									End If
									.Cells(Row_sel, fcolsel) = attribcolval
									fieldidx = fieldidx + 1
								End If
							End If

							fcolsel = fcolsel + 1
						Next
					End With
					' Moves to the next key's row. The field columns restart at Colleft on the
					' next pass.
					Row_sel = Row_sel + 1
				Else
					' In this layout the fields stack downward from Rowtop in the current column,
					' and the next key uses the next column.
					frowsel = Rowtop
					With ExcelApp.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName)
						fieldidx = 0
						For i = 0 To attribarray.Length - 1


							If attribarray(i).Contains("- - -") Then
								.Cells(frowsel, Col_sel) = String.Empty
							Else
								attribcolval = "N/A"
								If attribarray(i).Contains("Map -") Then
									attribcolval = "(" & selectedval & "," & attribarray(i)
									SetMapLink(ExcelApp, attribcolval, frowsel, Col_sel)
								Else
									If SymbolRecordSet.Rows.Count <> 0 Then
										attribcolval = SymbolRecordSet.Rows(0)(fieldidx).ToString()
									End If
									.Cells(frowsel, Col_sel) = attribcolval
									fieldidx = fieldidx + 1
								End If
							End If

							frowsel = frowsel + 1
						Next
					End With
					Col_sel = Col_sel + 1
				End If

			Next

			ExcelApp.StatusBar = ""

		Catch ex As Exception

			' Error 18 is the user-interrupt error that the cancel key raises under
			' xlErrorHandler. Any other failure, including a query error, is reported as
			' unavailable data.
			If Err.Number = 18 Then
				ExcelApp.DisplayStatusBar = False
				MessageBox.Show("ZalvaRa cancelled by user.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
			Else
				MessageBox.Show("Data is not currently available or another data access error occurred.", "Data Source Unavailable", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If


			' Switches off cancel-key trapping, brings the original sheet back to the front and
			' hides the status bar before returning.
			ExcelApp.EnableCancelKey = Excel.XlEnableCancelKey.xlDisabled
			ExcelApp.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName).Activate
			ExcelApp.DisplayStatusBar = False
		Finally

		End Try

	End Sub

	''' <summary>
	''' Writes formulas rather than values, so the worksheet itself recalculates the data. Each item
	''' gets one formula per entry in the session FieldList, referencing that item's key cell.
	''' </summary>
	Private Function InsertFormulas(ByRef objExcel As Excel.Application, ByVal Posnum As Long, ByVal Rowtop As Long, ByVal Colleft As Long, ByVal Row_Sel As Long, ByVal Col_Sel As Long)
		Dim HolderColl As Collection
		Dim Holder As Long
		Dim NumberCols As Long
		Dim ii As Long
		Dim jj As Long
		Dim numbattrib As Long
		Dim attriballarray() As String
		Dim attribarray() As String
		Dim ActiveStockNames As String
		Dim Middle As Long
		Dim SendString As String


		Dim Startpos As Long
		Dim CompanyPos As Long
		Dim ActiveSheetLine As String
		Dim ActiveWorkbookName As String
		Dim ActiveSheetName As String
		Dim SymbolImportGroup As Long

		Dim UseColumn As Long
		Dim SendRow As String

		Dim SendColumn As String
		Dim Sendposition As String
		Dim DiscardCell As String
		Dim ElementPosition As Long

		Dim SelectedFieldIDs As String
		Dim SelectedFieldNames As String
		Dim FeedName As String

		Dim Colstart As Long
		Dim Rowstart As Long
		Dim ColStop As Long
		Dim RowStop As Long

		LoadFeeds(False)

		Try
			objExcel.EnableCancelKey = Excel.XlEnableCancelKey.xlErrorHandler
			ActiveWorkbookName = objExcel.ActiveWorkbook.Name
			ActiveSheetName = objExcel.ActiveSheet.Name
			Dim screenstatus As Boolean
			screenstatus = objExcel.DisplayStatusBar
			objExcel.DisplayStatusBar = True
			objExcel.StatusBar = "Inserting Data.  Please wait....."

			NumberCols = UserSession.NumberOfFields

			attriballarray = Split(UserSession.FieldList, ",")

			FeedName = UserSession.ActiveDataFeed.FeedName

			If UserSession.IndexList = UserSession.IndexType.Columns Then
				Colstart = Row_Sel
				ColStop = Row_Sel + Posnum - 1
			Else
				Colstart = Col_Sel
				ColStop = Col_Sel + Posnum - 1
			End If

			SendString = ""
			For ii = 1 To Posnum
				SendString = ""
				HolderColl = Nothing
				HolderColl = New Collection
				' Builds the formulas for one item into a Collection. Its indexes are 1-based,
				' which is why the write loops below run from 1 and read attriballarray(jj - 1).
				For jj = 0 To NumberCols - 1

					If UserSession.IndexList = UserSession.IndexType.Columns Then
						UseColumn = Col_Sel
						SendRow = Row_Sel + (ii - 1)
					Else
						UseColumn = Col_Sel + (ii - 1)
						SendRow = Row_Sel
					End If

					' Converts a column number to letters. For 28, Int(27 / 26) + 64 gives "A" and
					' (27 Mod 26) + 65 gives "B", so the result is "AB". For 26 the single letter
					' "Z" is used.
					If UseColumn > 26 Then
						SendColumn = Chr(Int((UseColumn - 1) / 26) + (64)) & Chr(((UseColumn - 1) Mod 26) + 65)
					Else
						SendColumn = Chr(UseColumn + 64)
					End If

					Sendposition = SendColumn & SendRow


					If attriballarray(jj) <> "- - -" Then
						' The Basic and Premium feeds share the worksheet function
						' JALRARENZipCode. Every other feed calls a function with the same name as
						' the feed.
						If (FeedName = "JALRARENZipCodeBasic" Or FeedName = "JALRARENZipCodePremium") Then
							HolderColl.Add("=JALRARENZipCode(" & Sendposition & ",""" & attriballarray(jj) & """)", , , )
						Else
							' For example, feed "X", key cell "B5" and field "City" give
							' =X(B5,"City").
							HolderColl.Add("=" & FeedName & "(" & Sendposition & ",""" & attriballarray(jj) & """)", , , )
						End If
					Else
						HolderColl.Add("", , , )
					End If
				Next

				If UserSession.IndexList = UserSession.IndexType.Columns Then
					Colstart = Colleft
					RowStop = Row_Sel + ii - 1

					With objExcel.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName)

						For jj = 1 To NumberCols

							If attriballarray(jj - 1) <> "- - -" Then
								' A formula built from a map field contains "Map -", so it becomes
								' a hyperlink through SetMapLink instead of being entered as a
								' formula.
								If InStr(1, CStr(HolderColl(jj)), "Map -") = 0 Then
									.Cells(RowStop, Colstart) = HolderColl(jj)
								Else
									SetMapLink(objExcel, HolderColl(jj), RowStop, Colstart)
								End If
							End If

							Colstart = Colstart + 1

						Next
					End With
				Else

					Rowstart = Rowtop
					ColStop = Col_Sel + ii - 1

					With objExcel.Workbooks(ActiveWorkbookName).Worksheets(ActiveSheetName)

						For jj = 1 To NumberCols

							If attriballarray(jj - 1) <> "- - -" Then
								If InStr(1, CStr(HolderColl(jj)), "Map -") = 0 Then
									.Cells(Rowstart, ColStop) = HolderColl(jj)
								Else
									SetMapLink(objExcel, HolderColl(jj), Rowstart, ColStop)
								End If
							End If

							Rowstart = Rowstart + 1

						Next
					End With

				End If

				' Lets Excel and the add-in process pending messages between items so the UI keeps
				' responding during long inserts.
				System.Windows.Forms.Application.DoEvents()

			Next
			' Setting StatusBar to False hands the bar back to Excel's own messages, and its
			' visibility is restored to the value saved at the start.
			objExcel.StatusBar = False
			objExcel.DisplayStatusBar = screenstatus
			objExcel.ScreenUpdating = True

		Catch ex As Exception
			MessageBox.Show("ZalvaRa.InsertFormulas: " & ex.Message(), "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Function

	''' <summary>
	''' Any error from Range, such as text that is not an address, is swallowed by Resume Next and
	''' leaves RangeAds as Nothing, so the function returns False.
	''' </summary>
	Private Function TestAddress(ByVal argCell As String) As Boolean
		On Error Resume Next
		Dim RangeAds As Excel.Range
		RangeAds = ExcelApp.Range(argCell)
		TestAddress = Not RangeAds Is Nothing
		On Error GoTo 0
	End Function

	''' <summary>
	''' Any runtime error jumps to ErrTrap, so a malformed MapLink or a failed Hyperlinks.Add leaves
	''' the cell without a link and raises nothing to the caller.
	''' </summary>
	Private Function SetMapLink(ByRef objExcel As Excel.Application, ByVal MapLink As String, ByVal RowNum As Long, ByVal ColNum As Long)

		LoadFeeds(False)

		Dim CleanedNum As String
		Dim Posfirstparen As Integer
		Dim Poscomma As Integer
		Dim cellvalue As String

		On Error GoTo ErrTrap
		Posfirstparen = InStr(1, MapLink, "(")
		Poscomma = InStr(1, MapLink, ",")
		' The cell reference or ZIP is the text between the first "(" and the first ",". From
		' =JALRARENZipCode(B5,"Map - Google") this yields "B5".
		cellvalue = Mid(MapLink, Posfirstparen + 1, Poscomma - Posfirstparen - 1)

		' When the extracted text is a valid address, the key is read from that cell, as with
		' formula input. Otherwise the text is the key itself, as with LoadData's "(key,Map - ..."
		' input.
		If TestAddress(cellvalue) Then
			CleanedNum = Common.FormatZip(objExcel.ActiveSheet.Range(cellvalue).value)
		Else
			CleanedNum = Common.FormatZip(cellvalue)
		End If


		If InStr(1, MapLink, "Map - Google") > 0 Then

			'http://maps.google.com/maps?f=q&hl=en&geocode=&q=70084%20Zip%20Code
			objExcel.ActiveSheet.Hyperlinks.Add( _
				Anchor:=objExcel.ActiveSheet.Cells(RowNum, ColNum), _
				Address:="http://maps.google.com/maps?f=q&hl=en&geocode=&q=" & CleanedNum & " Zip Code", _
				TextToDisplay:="Google Map for " & CleanedNum)
		ElseIf InStr(1, MapLink, "Map - MapQuest") > 0 Then

			' A non-numeric key is shortened to its first three characters followed by characters
			' five to seven, dropping the fourth. For example, "ABC DEF" becomes "ABCDEF".
			If IsNumeric(CleanedNum) = False Then
				objExcel.ActiveSheet.Hyperlinks.Add( _
					Anchor:=objExcel.ActiveSheet.Cells(RowNum, ColNum), _
					Address:="http://www.mapquest.com/maps/" & Mid(CleanedNum, 1, 3) & Mid(CleanedNum, 5, 3), _
					TextToDisplay:="MapQuest Map for " & CleanedNum)
			Else
				objExcel.ActiveSheet.Hyperlinks.Add( _
					Anchor:=objExcel.ActiveSheet.Cells(RowNum, ColNum), _
					Address:="http://www.mapquest.com/maps/" & CleanedNum, _
					TextToDisplay:="MapQuest Map for " & CleanedNum)
			End If

		End If
' Shared exit point for both success and error. The function sets no return value.
ErrTrap:
	End Function

End Class
