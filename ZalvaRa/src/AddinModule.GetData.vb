' Lays out a block beside a list of index values on the active worksheet, then fills it with
' values through LoadData or with formulas through InsertFormulas. GetData first checks Excel's
' state, then finds where the list ends by scanning from the selected cell to the first blank
' cell. It sizes a block of NumberOfFields columns for a vertical list, or rows for a horizontal
' one, next to the list, and can move the block past occupied cells. It then unmerges the block,
' writes and styles heading labels from UserSession.FieldList, formats the data cells and draws an
' outline border. Every setting is read from UserSession, and screen updating stays off from the
' first sheet change until the end or a caught error.
Imports System
Imports Microsoft.VisualBasic
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Data
Imports System.Collections.Generic
Imports JALRAREN.Common
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.Data.Entities.ZipStream


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Works from the active cell of objExcel, and every later cell reference goes through the
    ''' workbook and sheet names captured at the start. Errors thrown inside the Try are caught and
    ''' shown in a message box, not passed to the caller.
    ''' </summary>
    Public Function GetData(ByRef objExcel As Excel.Application,
                            Optional ByVal RunUpdate As Boolean = True) As Boolean

        Dim firstColumnWarned As Boolean
        ' Number of index values, counted from the selected cell through the last non-blank cell
        ' before the first blank one.
        Dim lRowCount As Long

        Dim strRngFIL As String
        Dim objRngFIL As Excel.Range
        Dim lFILRowStart As Long
        Dim lFILColStart As Long
        Dim lHeadingCol As Long
        Dim lHeadingRow As Long
        ' Bounds of the block to fill. When headings are requested they first take in the heading
        ' row or column, which is split off after the merge check.
        Dim lDFLRowStart As Long
        Dim lDFLRowEnd As Long
        Dim lDFLColStart As Long
        Dim lDFLColEnd As Long
        Dim lDFLRowCurrent As Long
        Dim lDFLColCurrent As Long
        ' lDFLFirstX and lDFLMX are the first and last rows of a vertical index list, and
        ' lDFLFirstY and lDFLMY are the first and last columns of a horizontal one. Only the pair
        ' for the current list direction is set; the other pair stays 0.
        Dim lDFLFirstX As Long
        Dim lDFLFirstY As Long
        Dim lDFLMX As Long
        Dim lDFLMY As Long
        Dim lTmpHeadingRow As Long
        Dim lTmpHeadingCol As Long
        Dim strD As String
        Dim strD2 As String
        Dim lD As Long
        Dim ColLetter2 As String
        Dim ColLetter As String

        ' Block size comes from NumberOfFields, while the heading and formatting loops step
        ' through the entries of the split FieldList.
        Dim FieldCount As Long
        Dim FieldList() As String
        Dim Temp As String
        Dim Temp2 As String
        Dim Temp3 As String
        Dim applyFormatting As Boolean
        Dim showHeadings As Boolean

        ' Sheet grid sizes are 1048576 rows by 16384 columns for Excel version 12 and later, and
        ' 65536 by 256 before that. The list scans below stop at these limits.
        Dim v11Rows As Long = 1048576
        Dim v11Columns As Long = 16384
        Dim v8Rows As Long = 65536
        Dim v8Columns As Long = 256
        Dim currentRows As Long
        Dim currentColumns As Long

        ' *******************************************************************************

        Try

            ' The version is read from ExcelApp rather than objExcel, so the grid limits follow
            ' the add-in's own application object.
            If ExcelApp.Version >= 12 Then
                currentRows = v11Rows
                currentColumns = v11Columns
            Else
                currentRows = v8Rows
                currentColumns = v8Columns
            End If

            ' These three checks exit before ScreenUpdating is turned off, so nothing has to be
            ' restored on these early exits.
            If objExcel.Workbooks.Count < 1 Then
                MsgBox("You must open an Excel workbook to use continue.", MsgBoxStyle.Critical,
                       "Workbook Not Found")
                Exit Function
            End If

            ' The code treats a disabled Open control on the Standard command bar as cell edit
            ' mode and stops before touching the sheet.
            If objExcel.CommandBars("Standard").Controls("Open").Enabled = False Then
                MsgBox("Excel is currently in cell edit mode.  Please complete your cell entry " _
                       & "and try again.", MsgBoxStyle.Critical, "Cell Edit Mode Error")
                Exit Function
            End If

            ' The selected cell is taken as the first entry of the index list, so the text it
            ' displays must not be blank.
            If objExcel.ActiveCell.Text = "" Then
                MsgBox("The selected cell must contain a valid data index." & Chr(13) & Chr(10) _
                           & "Please enter your data (such as zip codes) in a list in the worksheet, " _
                           & "select the first cell in the list, then run ZalvaRa again.",
                           MsgBoxStyle.Exclamation, "Missing Required Data")
                Exit Function
            End If

            ' Turned back on at the end of the Try and again in the Catch, so both the normal path
            ' and a caught error restore it.
            objExcel.ScreenUpdating = False

            ' Captured once. All later sheet access goes through
            ' Workbooks(wbName).Worksheets(wsName), so the same sheet is addressed by name from
            ' here on.
            Dim wbName As String = objExcel.ActiveWorkbook.Name
            Dim wsName As String = objExcel.ActiveSheet.Name

            ' ******************

            FieldList = Split(UserSession.FieldList, ",")

            ' Set current source range data
            ' ***********************
            UserSession.FirstIndexLocation = objExcel.ActiveCell.Address

            ' FieldCount sets the size of the data block.
            FieldCount = UserSession.NumberOfFields
            ' Local copy, so the heading check further down can turn headings off for this run
            ' without changing UserSession.Headings.
            showHeadings = UserSession.Headings
            applyFormatting = UserSession.Formatting

            ' FILRowStart
            ' FILColStart

            strRngFIL = UserSession.FirstIndexLocation
            ' The stored address goes through RefAddress_chk before it becomes a Range. After this
            ' only the row and column of that range are used.
            strRngFIL = RefAddress_chk(objExcel, strRngFIL)
            objRngFIL = objExcel.Range(strRngFIL)

            lFILRowStart = objRngFIL.Row
            lFILColStart = objRngFIL.Column

            ' A vertical (Columns) list runs down one column, so only its starting row is
            ' recorded. A horizontal (Rows) list runs across one row, so only its starting column
            ' is recorded.
            If UserSession.IndexList = UserSession.IndexType.Columns Then
                lDFLFirstX = lFILRowStart
            Else
                lDFLFirstY = lFILColStart
            End If

            If UserSession.IndexList = UserSession.IndexType.Columns Then
                ' Moves down one cell at a time from the row below the first index and stops at
                ' the first cell whose trimmed value is empty. Example: values in B5:B9 with B10
                ' blank give lDFLFirstX = 5. The check at offset 5 reaches row 10, so lDFLMX = 5 +
                ' 5 - 1 = 9.
                For lDFLRowCurrent = 1 To currentRows

                    ' Ends the scan once the next row would pass the last sheet row, so Cells is
                    ' never asked for a row beyond the grid.
                    If Not (lDFLFirstX + lDFLRowCurrent < currentRows + 1) Then
                        lDFLMX = currentRows - 1
                        Exit For
                    End If

                    If Trim(objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lDFLFirstX + lDFLRowCurrent, lFILColStart).Value) = "" Then
                        lDFLMX = lDFLFirstX + lDFLRowCurrent - 1
                        Exit For
                    End If
                Next lDFLRowCurrent

            Else

                ' Same scan, moving right along the index row. Example: values in C4:F4 with G4
                ' blank give lDFLFirstY = 3. Offset 4 reaches column 7, so lDFLMY = 3 + 4 - 1 = 6.
                For lDFLColCurrent = 1 To currentColumns

                    ' End-of-grid stop for the horizontal scan. Here the last sheet column itself
                    ' is taken as the end of the list.
                    If lDFLFirstY + lDFLColCurrent = currentColumns + 1 Then
                        lDFLMY = currentColumns
                        Exit For
                    End If

                    If Trim(objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lFILRowStart, lDFLFirstY + lDFLColCurrent).Value) = "" Then
                        lDFLMY = lDFLFirstY + lDFLColCurrent - 1
                        Exit For
                    End If
                Next lDFLColCurrent

            End If

            If UserSession.IndexList = UserSession.IndexType.Columns Then
                ' Continuing the vertical example: 9 - 5 + 1 = 5 index values.
                lRowCount = lDFLMX - lDFLFirstX + 1
            Else
                lRowCount = lDFLMY - lDFLFirstY + 1
            End If

            ' For a vertical list the block covers the list's rows, plus the row above when
            ' headings are on, and FieldCount columns to the right of the index column. Example:
            ' index B5:B9, FieldCount 3, headings on gives rows 4 to 9 and columns 3 to 5 (C:E).
            If UserSession.IndexList = UserSession.IndexType.Columns Then

                If showHeadings Then
                    lDFLRowStart = lDFLFirstX - 1
                Else
                    lDFLRowStart = lDFLFirstX
                End If

                lDFLRowEnd = lDFLMX
                lDFLColStart = lFILColStart + 1
                lDFLColEnd = lFILColStart + FieldCount

                ' Nearest placement slides the block right past any cell inside it whose Value is
                ' not Nothing. On a hit in column c, the block restarts at c + 1 with the same
                ' width, and the scan begins again from the top. Example: block 3 to 5 with a
                ' value in column 4 gives end = 5 + (4 - 3) + 1 = 7 and start = 5, so the block
                ' becomes E:G.
                If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
Increase_Row_End_Value:

                    For lTmpHeadingCol = lDFLColStart To lDFLColEnd
                        For lTmpHeadingRow = lDFLRowStart To lDFLRowEnd
                            ' Row 0 appears when headings are requested for a list that starts in
                            ' row 1. It is skipped because Cells cannot address row 0.
                            If lTmpHeadingRow <> 0 Then
                                If objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lTmpHeadingRow, lTmpHeadingCol).Value Is Nothing = False Then
                                    lDFLColEnd = lDFLColEnd + (lTmpHeadingCol - lDFLColStart) + 1
                                    lDFLColStart = lTmpHeadingCol + 1
                                    GoTo Increase_Row_End_Value

                                End If
                            End If
                        Next lTmpHeadingRow
                    Next lTmpHeadingCol
                End If
            End If

            ' For a horizontal list the block covers the list's columns, plus the column to the
            ' left when headings are on, and FieldCount rows below the index row.
            If UserSession.IndexList = UserSession.IndexType.Rows Then
                If showHeadings Then
                    lDFLColStart = lFILColStart - 1
                Else
                    lDFLColStart = lFILColStart
                End If

                lDFLColEnd = lDFLMY
                lDFLRowStart = lFILRowStart + 1
                lDFLRowEnd = lFILRowStart + FieldCount

                ' Nearest placement for a horizontal list slides the block down past occupied
                ' rows, keeping its height, with the same restart. Example: rows 5 to 7 with a
                ' value in row 5 give end = 7 + 0 + 1 = 8 and start = 6.
                If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
Increase_Col_End_Value:

                    For lTmpHeadingRow = lDFLRowStart To lDFLRowEnd
                        For lTmpHeadingCol = lDFLColStart To lDFLColEnd
                            If lTmpHeadingCol <> 0 Then
                                If objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lTmpHeadingRow, lTmpHeadingCol).Value Is Nothing = False Then
                                    lDFLRowEnd = lDFLRowEnd + (lTmpHeadingRow - lDFLRowStart) + 1
                                    lDFLRowStart = lTmpHeadingRow + 1
                                    GoTo Increase_Col_End_Value

                                End If
                            End If
                        Next lTmpHeadingCol
                    Next lTmpHeadingRow
                End If
            End If

            ' Walks the whole block, including any heading row or column. It drops headings when
            ' they would land in row 0 or column 0, and it unmerges the block if any cell in it is
            ' merged.
            For lTmpHeadingRow = lDFLRowStart To lDFLRowEnd
                For lTmpHeadingCol = lDFLColStart To lDFLColEnd

                    If lTmpHeadingRow = 0 Then
                        MsgBox("Headings will not be shown since you have a data reference in the first row of the spreadsheet!", MsgBoxStyle.Exclamation, "Headings Will Not Fit")
                        ' Setting the loop variable to 1 moves the walk onto the first real row.
                        ' With showHeadings off, no heading row is split off or written further
                        ' down.
                        lTmpHeadingRow = 1
                        showHeadings = False
                    End If

                    ' The inner loop restarts at column 0 on every row, so firstColumnWarned keeps
                    ' the first-column warning to a single message.
                    If firstColumnWarned = False Then
                        If lTmpHeadingCol = 0 Then
                            firstColumnWarned = True
                            MsgBox("Headings will not be shown since you have a data reference in the first column of the spreadsheet!", MsgBoxStyle.Exclamation, "Headings Will Not Fit")
                            lTmpHeadingCol = 1
                            showHeadings = False
                        End If
                    End If

                    ' One merged cell is enough to act on. The whole block range, for example
                    ' "C4:E9", is unmerged in a single call and the walk ends.
                    If lTmpHeadingCol <> 0 Then
                        If objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lTmpHeadingRow, lTmpHeadingCol).MergeCells = True Then
                            strD = ColumnLetter(lDFLColStart)
                            strD2 = ColumnLetter(lDFLColEnd)
                            objExcel.Workbooks(wbName).Worksheets(wsName).Range(strD & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).MergeCells = False
                            GoTo Merged_Cells_Cleared
                        End If
                    End If
                Next lTmpHeadingCol
            Next lTmpHeadingRow

Merged_Cells_Cleared:

            ' The data block then starts on the row below the heading row.
            If showHeadings = True And UserSession.IndexList = UserSession.IndexType.Columns Then
                ' The heading row keeps the row the block began on. With headings off, the block
                ' start stays on the list's first row.
                lHeadingRow = lDFLRowStart
                lDFLRowStart = lDFLRowStart + 1
            End If

            ' The data block then starts in the column to the right of the heading column.
            If showHeadings = True And UserSession.IndexList = UserSession.IndexType.Rows Then
                lHeadingCol = lDFLColStart
                lDFLColStart = lDFLColStart + 1
            End If

            strD = ColumnLetter(lDFLColStart)
            strD2 = ColumnLetter(lDFLColEnd)

            ' Writes one label per FieldList entry along the heading row, starting at the first
            ' data column; lTmpHeadingRow holds a column number here. A "- - -" entry gets no
            ' label, but its column is still widened to 15, so later labels stay aligned with
            ' their field positions.
            If showHeadings = True And UserSession.IndexList = UserSession.IndexType.Columns Then
                objExcel.Workbooks(wbName).Worksheets(wsName).Rows(lHeadingRow).RowHeight = 18

                For lD = 0 To UBound(FieldList)
                    lTmpHeadingRow = lDFLColStart + lD
                    If Not FieldList(lD) = "- - -" Then
                        objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lHeadingRow, lTmpHeadingRow) = FieldList(lD)
                        objExcel.Workbooks(wbName).Worksheets(wsName).Columns(lTmpHeadingRow).ColumnWidth = 15
                    Else
                        objExcel.Workbooks(wbName).Worksheets(wsName).Columns(lTmpHeadingRow).ColumnWidth = 15
                    End If
                Next lD
            End If

            ' Horizontal counterpart. Labels go down the heading column one row per entry,
            ' lTmpHeadingCol holds a row number, and each of those rows gets height 18.
            If showHeadings = True And UserSession.IndexList = UserSession.IndexType.Rows Then
                objExcel.Workbooks(wbName).Worksheets(wsName).Columns(lHeadingCol).ColumnWidth = 15

                For lD = 0 To UBound(FieldList)
                    lTmpHeadingCol = lDFLRowStart + lD
                    If Not FieldList(lD) = "- - -" Then
                        objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lTmpHeadingCol, lHeadingCol) = FieldList(lD)
                        objExcel.Workbooks(wbName).Worksheets(wsName).Rows(lTmpHeadingCol).RowHeight = 18
                    Else
                        objExcel.Workbooks(wbName).Worksheets(wsName).Rows(lTmpHeadingCol).RowHeight = 18
                    End If
                Next lD
            End If


            ' Styles only the labelled heading cells: bold 7-point text, centered, wrapped,
            ' General number format. Placeholder positions keep whatever style they already had.
            If showHeadings Then
                lTmpHeadingRow = lDFLColStart
                lTmpHeadingCol = lDFLRowStart

                If UserSession.IndexList = UserSession.IndexType.Columns Then
                    For lD = 0 To UBound(FieldList)
                        lTmpHeadingRow = lDFLColStart + lD

                        If Not FieldList(lD) = "- - -" Then
                            With objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lHeadingRow, lTmpHeadingRow).Font
                                .FontStyle = "Bold"
                                .size = 7
                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                                .ColorIndex = xlAutomatic
                            End With

                            With objExcel.Workbooks(wbName).Worksheets(wsName).Cells(lHeadingRow, lTmpHeadingRow)
                                .HorizontalAlignment = xlCenter
                                .VerticalAlignment = xlCenter
                                .WrapText = True
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = False
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With
                        End If
                    Next lD
                Else
                    ' For a horizontal list the heading cells are addressed as letter-plus-row
                    ' strings built from the heading column.
                    strD = ColumnLetter(lHeadingCol)

                    For lD = 0 To UBound(FieldList)
                        lTmpHeadingCol = lDFLRowStart + lD

                        If Not FieldList(lD) = "- - -" Then
                            With objExcel.Workbooks(wbName).Worksheets(wsName).Range(strD & lTmpHeadingCol & vbNullString).Font
                                .FontStyle = "Bold"
                                .size = 7
                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                                .ColorIndex = xlAutomatic
                            End With

                            With objExcel.Workbooks(wbName).Worksheets(wsName).Range(strD & lTmpHeadingCol & vbNullString)
                                .HorizontalAlignment = xlCenter
                                .VerticalAlignment = xlCenter
                                .WrapText = True
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = False
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With
                        End If
                    Next lD
                End If
            End If

            lTmpHeadingRow = lDFLColStart
            lTmpHeadingCol = lDFLRowStart

            ' For a vertical list each field column is formatted over the index rows only, from
            ' lFILRowStart for lRowCount rows, so the heading row keeps its heading style.
            ' Example: list B5:B9 with fields in C:E gives the ranges C5:C9, D5:D9 and E5:E9.
            If applyFormatting Then
                If UserSession.IndexList = UserSession.IndexType.Columns Then
                    For lD = 0 To UBound(FieldList)
                        lTmpHeadingRow = lDFLColStart + lD

                        ColLetter = ColumnLetter(lTmpHeadingRow)

                        If Not FieldList(lD) = "- - -" Then

                            objExcel.Workbooks(wbName).Worksheets(wsName).Columns(lTmpHeadingRow).ColumnWidth = 15

                            With objExcel.Workbooks(wbName).Worksheets(wsName).Range(ColLetter & lFILRowStart & ":" & ColLetter & lFILRowStart + lRowCount - 1 & vbNullString).Font
                                .FontStyle = "Regular"
                                .size = 8
                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                            End With

                            With objExcel.Workbooks(wbName).Worksheets(wsName).Range(ColLetter & lFILRowStart & ":" & ColLetter & lFILRowStart + lRowCount - 1 & vbNullString)
                                .HorizontalAlignment = xlRight
                                .VerticalAlignment = xlCenter
                                .WrapText = False
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = True
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With

                        End If
                    Next lD

                    ' Column A serves only to address whole rows, so every index row gets height
                    ' 18.
                    objExcel.Workbooks(wbName).Worksheets(wsName).Range("A" & lFILRowStart & ":A" & lFILRowStart + lRowCount - 1 & vbNullString).RowHeight = 18
                End If
            End If

            If applyFormatting Then
                ' For a horizontal list each field row is formatted across the index columns, from
                ' lFILColStart for lRowCount columns. Example: list C4:F4 with a field in row 5
                ' gives C5:F5.
                If UserSession.IndexList = UserSession.IndexType.Rows Then
                    For lD = 0 To UBound(FieldList)
                        lTmpHeadingCol = lDFLRowStart + lD

                        If Not FieldList(lD) = "- - -" Then

                            ColLetter = ColumnLetter(lFILColStart)
                            ColLetter2 = ColumnLetter(CInt(lFILColStart + lRowCount - 1))

                            With objExcel.Workbooks(wbName).Worksheets(wsName).Range(ColLetter & lTmpHeadingCol & ":" & ColLetter2 & lTmpHeadingCol & vbNullString).Font
                                .FontStyle = "Regular"
                                .size = 8
                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                            End With

                            With objExcel.Workbooks(wbName).Worksheets(wsName).Range(ColLetter & lTmpHeadingCol & ":" & ColLetter2 & lTmpHeadingCol & vbNullString)
                                .HorizontalAlignment = xlRight
                                .VerticalAlignment = xlCenter
                                .WrapText = False
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = True
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With

                        End If
                    Next lD

                    ' Widens every column that holds an index value to 15, with lDFLRowCurrent
                    ' reused as the column counter.
                    For lDFLRowCurrent = lFILColStart To lFILColStart + lRowCount - 1
                        objExcel.Workbooks(wbName).Worksheets(wsName).Columns(lDFLRowCurrent).ColumnWidth = 15
                    Next lDFLRowCurrent
                End If
            End If

            lTmpHeadingRow = lDFLColStart
            lTmpHeadingCol = lDFLRowStart

            ' Cancels any pending cut or copy in Excel before the block is filled.
            objExcel.CutCopyMode = False

            strD = ColumnLetter(lDFLColStart)
            strD2 = ColumnLetter(lDFLColEnd)
            ' lHeadingCol is only set for row lists with headings, and ColLetter is only used in
            ' that branch.
            ColLetter = ColumnLetter(lHeadingCol)

            ' Borders are drawn only when headings are shown. They form a medium outline around
            ' the heading and data together, with the inner vertical and horizontal lines removed.
            With objExcel.Workbooks(wbName).Worksheets(wsName)

                If (showHeadings = True) And (UserSession.IndexList = UserSession.IndexType.Columns) Then
                    ' Spans from the heading row down to the last data row, across the data
                    ' columns.
                    .Range(strD & lHeadingRow & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = xlMedium
                    .Range(strD & lHeadingRow & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = xlMedium
                    .Range(strD & lHeadingRow & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = xlMedium
                    .Range(strD & lHeadingRow & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(xlEdgeRight).Weight = xlMedium
                    .Range(strD & lHeadingRow & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(xlInsideVertical).LineStyle = Excel.Constants.xlNone
                    .Range(strD & lHeadingRow & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(xlInsideHorizontal).LineStyle = Excel.Constants.xlNone
                End If

                If (showHeadings = True) And (UserSession.IndexList = UserSession.IndexType.Rows) Then
                    ' Spans from the heading column across to the last data column, over the data
                    ' rows.
                    .Range(ColLetter & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = xlMedium
                    .Range(ColLetter & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = xlMedium
                    .Range(ColLetter & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = xlMedium
                    .Range(ColLetter & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(xlEdgeRight).Weight = xlMedium
                    .Range(ColLetter & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(xlInsideVertical).LineStyle = Excel.Constants.xlNone
                    .Range(ColLetter & lDFLRowStart & ":" & strD2 & lDFLRowEnd & vbNullString).Borders(xlInsideHorizontal).LineStyle = Excel.Constants.xlNone
                End If
            End With


            ' Values mode passes LoadData the first index cell's row and column, the list length,
            ' the block's top-left corner, the index address, UserSession.FieldIDs and the
            ' bracketed names. Otherwise InsertFormulas gets the same positions.
            If UserSession.InsertOpt = UserSession.InsertType.Values Then

                Temp = UserSession.FirstIndexLocation
                Temp2 = UserSession.FieldIDs
                ' LoadData takes the field names bracketed, as Master hands them on: "[A],[B]".
                Temp3 = "[" & Replace(UserSession.FieldList, ",", "],[") & "]"

                With ExcelApp.Workbooks(wbName).Worksheets(wsName)
                    ' Selects the first index cell on the named sheet before LoadData runs.
                    .Cells(lFILRowStart, lFILColStart).Select
                End With

                Call LoadData(lFILRowStart, lFILColStart, lRowCount, lDFLRowStart, lDFLColStart, Temp, Temp2, Temp3)

            Else

                Call InsertFormulas(ExcelApp, lRowCount, lDFLRowStart, lDFLColStart, lFILRowStart, lFILColStart)

            End If

            ' Reached only after LoadData or InsertFormulas has returned.
            objExcel.ScreenUpdating = True

        Catch ex As Exception
            ' Any exception from the steps above ends up here. The message is prefixed with the
            ' method name, and screen updating is restored.
            MessageBox.Show("ZalvaRa.GetData: " + ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            objExcel.ScreenUpdating = True

        End Try


    End Function

End Class
