' Runs the main data request in the Excel add-in. It checks that a workbook is open and not in
' cell edit mode, then asks the user through a dialog for a data feed, the fields and the first
' index cell. It then lays out a block on the active sheet, beside that index, to hold the
' returned values. The index is a run of filled cells going down a column or across a row,
' depending on UserSession.IndexList, and its length sets how many rows or columns the block
' covers. Choices stored on UserSession decide whether headings, cell formats and borders are
' written, whether the block moves to the nearest free space, and whether LoadData or
' InsertFormulas fills it. Screen updating is switched off during layout and back on at the end or
' in the error handler.
#Region " Imports "

Imports JALRAREN.Data.Entities
Imports JALRAREN.Data.Entities.Deltas
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.Data.Entities.Enterprise
Imports JALRAREN.Data.Entities.Extensions
Imports JALRAREN.Common

Imports System.Drawing
Imports System.Reflection
Imports System.IO.Compression
Imports System.Windows.Forms

#End Region

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "     Macros "


    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs come from the active workbook, the dialog
    ''' and UserSession, and its results are written to the sheet or passed to LoadData or
    ''' InsertFormulas.
    ''' </summary>
    Private Sub Master()
        ' LoadFeeds runs before the workbook check, so it is called even when the method then
        ' stops with a warning.
        LoadFeeds(False) 'macro gets the source feeds

        Dim indexCount As Integer
        Dim w As Integer
        Dim leftInsertCol As String
        Dim rightInsertCol As String
        Dim IDList As String
        Dim FieldNameList As String
        Dim FieldList As String
        Dim i As Integer
        Dim fieldSplit() As String
        Dim startRow As Integer
        Dim startCol As Integer
        Dim MaxCols As Integer
        Dim MaxRows As Integer
        Dim cellValue As String
        Dim blockFirstRow As Integer
        Dim blockLastRow As Integer
        Dim blockLastCol As Integer
        Dim blockFirstCol As Integer
        Dim startFieldRow As Integer
        Dim startFieldCol As Integer
        ' Only the one of these two that matches the index direction is assigned later; the other
        ' stays 0.
        Dim indexStartRow As Integer  'row index
        Dim indexStartCol As Integer  'column index
        Dim ActiveW As String
        Dim sheetName As String
        Dim indexCol As Integer
        Dim j As Integer
        Dim blnHeading As Boolean
        Dim k As Integer
        Dim headRow As Integer
        Dim headCol As Integer
        Dim cellEndIndexAddress As String
        Dim cellStartLastField As String
        Dim cellEndLastField As String
        Dim cellRowIndex As Integer
        Dim refStr As String
        Dim fldIDStr As String
        Dim firstFieldStartRow As Integer
        Dim firstFieldStartCol As Integer
        Dim gstrFirstField As String
        Dim lastIndexPos As Integer
        Dim Excel_Version As String

        If ExcelApp.Workbooks.Count < 1 Then
            MessageBox.Show("You must open an Excel workbook to use ZalvaRa.", "Workbook Not Found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The workbook and sheet are captured by name so that each later cell access goes through
        ' ExcelApp.Workbooks(ActiveW).Worksheets(sheetName), not through whatever happens to be
        ' active at that moment.
        ActiveW = CType(ExcelApp.ActiveWorkbook, Excel._Workbook).Name
        sheetName = CType(ExcelApp.ActiveSheet.Name, String)

        Excel_Version = ExcelApp.Version
        ' The conversion to Double below follows the current culture, so the dot in a version
        ' string such as "12.0" is swapped for a comma where the comma is the decimal separator;
        ' otherwise the text could be misread.
        If Common.DecimalSeparator = "," Then
            Excel_Version = Replace(Excel_Version, ".", ",", , , CompareMethod.Binary)
        End If
        ' Version 12 and later use the larger grid. These limits only bound the index scan below.
        If CType(Excel_Version, Double) >= 12 Then
            MaxRows = 1048576
            MaxCols = 16384
        Else
            MaxRows = 65536
            MaxCols = 256
        End If

        Try
            ' Excel disables the built-in Open control while a cell is being edited, so a disabled
            ' control is taken as edit mode and the method stops before touching the sheet.
            If Not CType(ExcelApp.CommandBars, Office._CommandBars).Item("Standard").Controls("Open").Enabled Then
                MessageBox.Show("Excel is currently in cell edit mode.  Please complete your cell entry and try again.", "Cell Edit Mode Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The active cell holds the request identifier, and its address is passed to the
            ' dialog; an empty cell stops the run here.
            If ExcelApp.ActiveCell.Text = "" Then
                MessageBox.Show("The selected cell must contain a valid data request identifier.", "Missing Required Data", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Using disposes the dialog at End Using, so every value needed from its controls is
            ' copied out inside this block.
            Using dlgZipStream As New ZipStreamDialog(ExcelApp, ExcelApp.ActiveCell.Address)
                dlgZipStream.ShowDialog()
                If dlgZipStream.Cancelled Then
                    ' Screen updating has not been turned off by this method yet; setting it true
                    ' leaves Excel in its normal state on cancel.
                    ExcelApp.ScreenUpdating = True
                    Exit Sub
                End If
                UserSession.ActiveDataFeed = dlgZipStream.SelectedDataFeed 'selected data feed

                ' Makes sure the list exists before the Clear and Add calls below.
                If UserSession.ActiveDataFeed.SelectedDataFields Is Nothing Then
                    UserSession.ActiveDataFeed.SelectedDataFields = New System.Collections.Generic.List(Of DataField)
                End If
                'load fid values and names to strings and arrays
                gstrFirstField = dlgZipStream.txtFirstIndexLocation.Text
                ' When the list box is empty, the stored field list keeps its old contents, and
                ' IDList, FieldNameList and FieldList stay Nothing.
                If dlgZipStream.lstbSelectedFields.Items.Count > 0 Then
                    UserSession.ActiveDataFeed.SelectedDataFields.Clear()

                    For Each dlgField As DataField In dlgZipStream.lstbSelectedFields.Items
                        UserSession.ActiveDataFeed.SelectedDataFields.Add(dlgField)
                        ' Each pass appends a value and a comma. For example, ids 10 and 22 build
                        ' "10,22,", and the Substring after the loop trims this to "10,22".
                        ' FieldNameList and FieldList get the same names: the first feeds headings
                        ' and UserSession, and the second is later rebuilt in bracket form.
                        IDList = IDList & dlgField.FieldId & ","
                        FieldNameList = FieldNameList & dlgField.FieldName.ToString & ","
                        FieldList = FieldList & dlgField.FieldName.ToString & ","
                    Next

                    IDList = IDList.Substring(0, IDList.Length - 1)
                    FieldNameList = FieldNameList.Substring(0, FieldNameList.Length - 1)
                    FieldList = FieldList.Substring(0, FieldList.Length - 1)
                End If
                ' The count comes from the list box itself, so it is 0 when no fields were chosen.
                UserSession.NumberOfFields = dlgZipStream.lstbSelectedFields.Items.Count 'number of fields to be returned from dialog box

            End Using


            ' fieldSplit holds one name per selected field in dialog order. Its length is the
            ' block's width in Columns mode or its height in Rows mode, and entry k maps to column
            ' or row blockFirst plus k.
            fieldSplit = Split(FieldNameList, ",", , CompareMethod.Binary)

            UserSession.FieldList = FieldNameList
            UserSession.FieldIDs = IDList

            ExcelApp.ScreenUpdating = False
            'set first index location to integer variables
            refStr = Trim(gstrFirstField)
            ' The address text is trimmed and upper-cased before RefAddress_chk. Its result must
            ' be an address that Range accepts, because the start row and column are read from it.
            refStr = UCase$(refStr)
            fldIDStr = Common.RefAddress_chk(ExcelApp, refStr)
            'find start cell of query return for dynamic start row and col
            With ExcelApp.Range(fldIDStr)
                firstFieldStartRow = CInt(.row)
                firstFieldStartCol = CInt(.Column)
            End With
            'load values - indexType
            If UserSession.IndexList = UserSession.IndexType.Columns Then
                ' Columns mode means the index runs down a column; Rows mode means it runs across
                ' a row.
                indexStartRow = firstFieldStartRow
            Else
                indexStartCol = firstFieldStartCol
            End If
            If UserSession.IndexList = UserSession.IndexType.Columns Then
                ' The scan walks down the column of the first index cell.
                For i = 1 To MaxRows
                    ' This branch handles an index that reaches the last row of the grid. For
                    ' example, an index starting at row MaxRows-2 with all cells filled reads rows
                    ' MaxRows-1 and MaxRows, and the third pass hits MaxRows+1, giving
                    ' lastIndexPos MaxRows and indexCount 3.
                    If indexStartRow + i = (MaxRows + 1) Then
                        lastIndexPos = MaxRows
                        Exit For


                    Else
                        ' The scan starts one row below the first index cell, and the first empty
                        ' cell ends the index, so lastIndexPos is the last filled row. Example:
                        ' values in rows 5 to 9 with row 10 empty give lastIndexPos 9 and indexCount
                        ' 5.
                        cellValue = CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(indexStartRow + i, firstFieldStartCol).Value

                        ' Cells holding only spaces also end the index. If the cell right below
                        ' the first index cell is empty, lastIndexPos equals indexStartRow and
                        ' indexCount is 1.
                        If Trim(cellValue) = "" Then
                            lastIndexPos = indexStartRow + i - 1
                            Exit For
                        End If


                    End If
                Next

            Else

                ' Rows mode mirrors the scan across the row of the first index cell, with the same
                ' end-of-grid and empty-cell rules.
                For j = 1 To MaxCols
                    If indexStartCol + j = (MaxCols + 1) Then
                        lastIndexPos = MaxCols
                        Exit For

                    Else
                        cellValue = CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(firstFieldStartRow, indexStartCol + j).Value
                        If Trim(cellValue) = "" Then
                            lastIndexPos = indexStartCol + j - 1
                            Exit For
                        End If

                    End If
                Next
            End If

            If UserSession.IndexList = UserSession.IndexType.Columns Then
                indexCount = lastIndexPos - indexStartRow + 1
            Else
                indexCount = lastIndexPos - indexStartCol + 1
            End If

            ExcelApp.ScreenUpdating = False

            ' MaxCols is reused from here on as the number of selected fields, not the sheet's
            ' column limit.
            MaxCols = fieldSplit.Length 'number of cols
            ' In Columns mode the fields take the columns right of the index, and the block's rows
            ' match the index rows; with headings on, the block starts one row higher for the
            ' heading row. Example: an index in column B rows 5 to 9 with 3 fields and headings
            ' gives rows 4 to 9 and columns 3 to 5.
            If UserSession.IndexList = UserSession.IndexType.Columns Then
                If UserSession.Headings Then
                    blockFirstRow = indexStartRow - 1
                Else
                    blockFirstRow = indexStartRow
                End If
                blockLastRow = lastIndexPos
                blockFirstCol = firstFieldStartCol + 1
                blockLastCol = firstFieldStartCol + MaxCols
                ' Nearest mode moves the block right until every cell in it is empty, so existing
                ' data is not overwritten.
                If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then


                    Do While (blockFirstCol <= blockLastCol)
                        For startFieldCol = blockFirstCol To blockLastCol
                            For startFieldRow = blockFirstRow To blockLastRow
                                ' Row 0 only occurs when the index starts in row 1 with headings
                                ' on; it is skipped here and handled by the heading check below.
                                If startFieldRow = 0 Then
                                    Continue For
                                End If


                                ' On finding a filled cell, the block restarts just right of that
                                ' cell's column and keeps its width. Example: for columns 3 to 5,
                                ' a value in column 4 gives blockLastCol 5+1+1=7 and blockFirstCol
                                ' 5, so the new block is 5 to 7. GoTo restarts the scan; Exit Do
                                ' is reached only after a full pass finds nothing.
                                If CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(startFieldRow, startFieldCol).Value Is Nothing = False Then
                                    blockLastCol = blockLastCol + (startFieldCol - blockFirstCol) + 1
                                    blockFirstCol = startFieldCol + 1

                                    GoTo MyLoop1

                                End If
                            Next
                        Next
                        Exit Do
' The label sits at the end of the Do body, so the GoTo carries on with the next pass over the
' moved block.
MyLoop1:
                    Loop

                End If
            End If

            ' In Rows mode the fields take the rows below the index row, and the block's columns
            ' match the index columns; with headings on, it starts one column to the left for the
            ' heading column. Example: an index in row 3 columns 3 to 7 with 2 fields gives
            ' columns 2 to 7 and rows 4 to 5.
            If UserSession.IndexList = UserSession.IndexType.Rows Then 'load values - indexType rows
                If UserSession.Headings Then

                    blockFirstCol = indexStartCol - 1
                Else
                    blockFirstCol = indexStartCol
                End If

                blockLastCol = lastIndexPos
                blockFirstRow = firstFieldStartRow + 1
                blockLastRow = firstFieldStartRow + MaxCols
                If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
                    Do While (blockFirstRow <= blockLastRow)
                        For startFieldRow = blockFirstRow To blockLastRow
                            For startFieldCol = blockFirstCol To blockLastCol
                                ' Column 0 only occurs when the index starts in column A with
                                ' headings on.
                                If startFieldCol = 0 Then
                                    Continue For
                                End If

                                If CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(startFieldRow, startFieldCol).Value Is Nothing = False Then
                                    ' This is the same shift as in Columns mode, applied downward:
                                    ' the block restarts below the filled cell's row and keeps its
                                    ' height.
                                    blockLastRow = blockLastRow + (startFieldRow - blockFirstRow) + 1
                                    blockFirstRow = startFieldRow + 1

                                    GoTo MyLoop2

                                End If
                            Next
                        Next
                        Exit Do
MyLoop2:
                    Loop

                End If

            End If
            'check for heading does not overlap data return range
            For i = blockFirstRow To blockLastRow
                For j = blockFirstCol To blockLastCol
                    ' Row 0 means the heading row would sit above row 1. Moving i to 1 lets the
                    ' inner loop carry on with row 1, so the message shows once and headings are
                    ' turned off.
                    If i = 0 Then
                        MessageBox.Show("Headings will not be shown since you have a data reference in the first row of the spreadsheet!", "Headings Will Not Fit", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        i = 1
                        UserSession.Headings = False
                    End If
                    ' blnHeading keeps the column-0 message to a single showing, because j
                    ' restarts at blockFirstCol on each row.
                    If Not blnHeading Then
                        If j = 0 Then
                            blnHeading = True
                            MessageBox.Show("Headings will not be shown since you have a data reference in the first column of the spreadsheet!", "Headings Will Not Fit", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            j = 1
                            UserSession.Headings = False
                        End If
                    End If
                    If j <> 0 Then
                        ' The first merged cell found unmerges the whole block rectangle at once,
                        ' and GoTo leaves both loops, since that single unmerge covers every cell.
                        If CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(i, j).MergeCells = True Then
                            leftInsertCol = Common.ColumnLetter(blockFirstCol)
                            rightInsertCol = Common.ColumnLetter(blockLastCol)
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(leftInsertCol & blockFirstRow & ":" & rightInsertCol & blockLastRow).MergeCells = False
                            GoTo HeadingCheckDone
                        End If
                    End If
                Next
            Next
HeadingCheckDone:
            If UserSession.Headings Then 'load column headings with concatenated string values

                'find location of index value column

                If UserSession.IndexList = UserSession.IndexType.Columns Then
                    ' The heading row is taken out of the block: cellRowIndex keeps it, and
                    ' blockFirstRow moves to the first data row, which equals indexStartRow.
                    cellRowIndex = blockFirstRow
                    blockFirstRow = blockFirstRow + 1

                Else
                    ' In Rows mode the heading column is taken out instead: indexCol keeps it, and
                    ' blockFirstCol moves to the first data column.
                    indexCol = blockFirstCol
                    blockFirstCol = blockFirstCol + 1

                End If

                leftInsertCol = Common.ColumnLetter(blockFirstCol)
                rightInsertCol = Common.ColumnLetter(blockLastCol)
                If UserSession.IndexList = UserSession.IndexType.Columns Then
                    CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Rows(cellRowIndex).RowHeight = 18
                    For k = 0 To UBound(fieldSplit)
                        headCol = blockFirstCol + k
                        ' A name beginning with "- - -" gets an empty heading cell but still takes
                        ' its column, so the fields after it keep their positions.
                        If Left(fieldSplit(k), 5) <> "- - -" Then

                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(cellRowIndex, headCol) = fieldSplit(k)
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Columns(headCol).ColumnWidth = 15
                        Else
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(cellRowIndex, headCol) = ""
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Columns(headCol).ColumnWidth = 15
                        End If

                    Next


                Else
                    ' In Rows mode the names run down the heading column, one per field row, and
                    ' each of those rows gets height 18.
                    CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Columns(indexCol).ColumnWidth = 15
                    For k = 0 To UBound(fieldSplit)
                        headRow = blockFirstRow + k
                        If Left(fieldSplit(k), 5) <> "- - -" Then

                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(headRow, indexCol) = fieldSplit(k)
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Rows(headRow).RowHeight = 18
                        Else
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(headRow, indexCol) = ""
                            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Rows(headRow).RowHeight = 18
                        End If

                    Next

                End If

            End If
            startRow = blockFirstRow
            startCol = blockFirstCol
            ' Header styling (bold 7 point, centred, wrapped) is applied only to named fields;
            ' cells for "- - -" entries are left as they are.
            If UserSession.Headings Then

                If UserSession.IndexList = UserSession.IndexType.Columns Then
                    For k = 0 To UBound(fieldSplit)
                        startCol = blockFirstCol + k

                        If Left(fieldSplit(k), 5) <> "- - -" Then
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).cells(cellRowIndex, startCol).Font
                                .FontStyle = "Bold"
                                .Size = 7

                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                                .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                            End With
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).cells(cellRowIndex, startCol)
                                .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                                .VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                                .WrapText = True
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = False
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With
                        End If
                    Next

                Else
                    ' Rows-mode heading cells are addressed as letter plus row. For example,
                    ' indexCol 2 and field row 6 give "B6".
                    cellEndIndexAddress = Common.ColumnLetter(indexCol)
                    For k = 0 To UBound(fieldSplit)
                        startRow = blockFirstRow + k
                        If Left(fieldSplit(k), 5) <> "- - -" Then
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(cellEndIndexAddress & startRow).Font
                                .FontStyle = "Bold"
                                .Size = 7

                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                                .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                            End With
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(cellEndIndexAddress & startRow)
                                .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                                .VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                                .WrapText = True
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = False
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With
                        End If
                    Next

                End If
            End If
            startCol = blockFirstCol
            startRow = blockFirstRow
            ' Data cells get regular 8 point text, right alignment and shrink-to-fit; "- - -"
            ' fields are skipped, except for the column widths set in Rows mode.
            If UserSession.Formatting Then
                If UserSession.Formatting And UserSession.IndexList = UserSession.IndexType.Columns Then


                    For k = 0 To UBound(fieldSplit)
                        startCol = blockFirstCol + k
                        cellStartLastField = Common.ColumnLetter(startCol)
                        If Left(fieldSplit(k), 5) <> "- - -" Then
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Columns(startCol)
                                .ColumnWidth = 15
                            End With
                            ' Each field column is formatted over the index rows only, from the
                            ' first index row for indexCount rows.
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(cellStartLastField & indexStartRow & ":" & cellStartLastField & (indexStartRow + (indexCount - 1))).Font
                                .FontStyle = "Regular"
                                .Size = 8

                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                            End With
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(cellStartLastField & indexStartRow & ":" & cellStartLastField & (indexStartRow + (indexCount - 1)))
                                .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                                .VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                                .WrapText = False
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = True
                                .MergeCells = False
                                .NumberFormat = "General"
                            End With
                        End If

                    Next

                    ' RowHeight set through a column A range changes whole rows, so it covers the
                    ' index rows whichever columns the block uses.
                    CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).range("A" & indexStartRow & ":A" & indexStartRow + (indexCount - 1)).RowHeight = 18

                Else
                    For k = 0 To UBound(fieldSplit)
                        startRow = blockFirstRow + k
                        If Left(fieldSplit(k), 5) <> "- - -" Then
                            ' For example, firstFieldStartCol 3 and indexCount 4 give letters "C"
                            ' to "F".
                            cellStartLastField = Common.ColumnLetter(firstFieldStartCol)
                            cellEndLastField = Common.ColumnLetter(firstFieldStartCol + indexCount - 1)
                            ' In Rows mode each field row is formatted over the same columns as
                            ' the index, indexCount columns from the first index column.
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(cellStartLastField & startRow & ":" & cellEndLastField & startRow).Font
                                .FontStyle = "Regular"
                                .Size = 8

                                .Strikethrough = False
                                .Superscript = False
                                .Subscript = False
                                .OutlineFont = False
                                .Shadow = False
                                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                            End With
                            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Range(cellStartLastField & startRow & ":" & cellEndLastField & startRow)
                                .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                                .VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                                .WrapText = False
                                .Orientation = 0
                                .AddIndent = False
                                .ShrinkToFit = True

                                .MergeCells = False
                                .NumberFormat = "General"
                            End With

                        End If
                    Next

                    ' Each index column gets width 15, whatever the field names are.
                    For startCol = firstFieldStartCol To firstFieldStartCol + indexCount - 1
                        With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName)
                            .Columns(startCol).ColumnWidth = 15

                        End With
                    Next
                End If
            End If
            startCol = blockFirstCol
            startRow = blockFirstRow

            ' Clears any pending cut or copy selection before the sheet is filled.
            ExcelApp.CutCopyMode = False
            leftInsertCol = Common.ColumnLetter(blockFirstCol)
            rightInsertCol = Common.ColumnLetter(blockLastCol)
            ' cellEndIndexAddress is only used by the Rows-mode border branch.
            cellEndIndexAddress = Common.ColumnLetter(indexCol)

            If UserSession.Headings Then


                With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName)
                    If UserSession.IndexList = UserSession.IndexType.Columns Then
                        ' A border is drawn only when headings are on. It is a medium outline from
                        ' the heading row down to the last index row across the field columns,
                        ' with inside lines removed.
                        .Range(leftInsertCol & cellRowIndex & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(leftInsertCol & cellRowIndex & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(leftInsertCol & cellRowIndex & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(leftInsertCol & cellRowIndex & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(leftInsertCol & cellRowIndex & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                        .Range(leftInsertCol & cellRowIndex & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    Else
                        ' Rows mode outlines from the heading column to blockLastCol across the
                        ' field rows, again with no inside lines.
                        .Range(cellEndIndexAddress & blockFirstRow & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(cellEndIndexAddress & blockFirstRow & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(cellEndIndexAddress & blockFirstRow & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(cellEndIndexAddress & blockFirstRow & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlMedium
                        .Range(cellEndIndexAddress & blockFirstRow & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                        .Range(cellEndIndexAddress & blockFirstRow & ":" & rightInsertCol & blockLastRow).Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    End If
                End With
            End If

            ' Leaves the user on the first index cell.
            With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(firstFieldStartRow, firstFieldStartCol)
                .Select()
            End With

            ' FieldList is rebuilt in bracket form: "Open,Close" becomes "[Open],[Close]", and a
            ' single field "X" becomes "[X]".
            fieldSplit = Split(FieldList, ",", , CompareMethod.Binary)
            FieldList = "["
            For w = 0 To fieldSplit.Length - 1
                If Not w = fieldSplit.Length - 1 Then
                    FieldList = FieldList & fieldSplit(w) & "],["
                Else
                    FieldList = FieldList & fieldSplit(w) & "]"
                End If
            Next

            ' LoadData gets the index start cell, the index count, the first data cell, the typed
            ' reference text, the comma-separated id list and the bracketed field list.
            ' InsertFormulas gets the same geometry without the field lists.
            If UserSession.InsertOpt = UserSession.InsertType.Values Then

                ' blockFirstRow and blockFirstCol now point at the first data cell, past any
                ' heading row or column.
                LoadData(firstFieldStartRow, firstFieldStartCol, indexCount, blockFirstRow, blockFirstCol, gstrFirstField, IDList, FieldList)
            Else 'insert formulas here

                InsertFormulas(ExcelApp, indexCount, blockFirstRow, blockFirstCol, firstFieldStartRow, firstFieldStartCol)

            End If


            ExcelApp.ScreenUpdating = True


            ' The repeat-last-query controls are only enabled when the run reaches here without an
            ' exception; the Catch path leaves them as they were.
            cmbtnRepeatLastQuery.Enabled = True
            rbtnRepeatLastQuery.Enabled = True
            cellRepeatLastQuery.Enabled = True


        Catch ex As Exception

            ' Any exception raised inside the Try ends here, and its message is shown as is.
            MessageBox.Show(ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Returns the user to the sheet and start cell, and turns alerts and screen updating
            ' back on so Excel is not left frozen after a failure. A failure before the start cell
            ' was found leaves its row at 0, and no cell is selected then.
            CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Activate()

            If firstFieldStartRow > 0 Then
                With CType(ExcelApp.Workbooks(ActiveW), Excel._Workbook).Worksheets(sheetName).Cells(firstFieldStartRow, firstFieldStartCol)
                    .Select()

                End With
            End If
            ExcelApp.DisplayAlerts = True
            ExcelApp.ScreenUpdating = True
        End Try
    End Sub


#End Region

End Class
