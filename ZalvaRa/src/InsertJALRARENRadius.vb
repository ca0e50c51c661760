Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' Dialog that writes =JALRARENRadius(center, radius[, unit[, output[, table]]]). The center is a
''' zip code or a "lat|lon" pair, and it and the radius can be typed or be cell references. The
''' array output is sized by Common.Radius_Count, which also leaves the result for the formula.
''' </summary>
Public Class InsertJALRARENRadius
    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String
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

    Public Property FeedName() As String
        Get
            Return _FeedName
        End Get
        Set(ByVal value As String)
            _FeedName = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Cancelled = True
        Close()
    End Sub

    Private Sub GetData()
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim strCenter As String = Trim(txtZipCode1.Text)
            Dim strMiles As String = Trim(txtMileage.Text)
            Dim centerValue As String = strCenter
            Dim milesValue As String = strMiles

            If strCenter = "" Then
                If UDF.Canada_flg Or isInternational Then
                    MsgBox("You must enter a Zip (Postal Code), a latitude|longitude or a cell reference in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                Else
                    MsgBox("You must enter a zip code, a latitude|longitude or a cell reference in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                End If
                txtZipCode1.Focus()
                Exit Sub
            End If

            ' A cell reference is written unquoted and its current value is what the count below
            ' uses; other text is a quoted literal, or a plain number for the radius.
            Dim centerArg As String = """" & strCenter & """"
            If TestAddress(strCenter) Then
                centerArg = strCenter
                centerValue = Common.RangeCheck(_objApp.Range(strCenter))
            End If

            Dim milesArg As String = ""
            If TestAddress(strMiles) Then
                milesArg = strMiles
                milesValue = Common.RangeCheck(_objApp.Range(strMiles))
            End If

            If Not IsNumeric(milesValue) OrElse CDbl(milesValue) <= 0 Then
                MsgBox("You must enter a radius greater than 0, or a cell holding one, in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                txtMileage.Focus()
                Exit Sub
            End If

            ' Worksheet formulas take "." as the decimal mark whatever the culture.
            If milesArg = "" Then milesArg = CDbl(milesValue).ToString(System.Globalization.CultureInfo.InvariantCulture)

            RegistryHelper.SetValue("ZipCodeRadius", CStr(cmbDistanceIn.SelectedIndex))
            RegistryHelper.SetValue("RadiusOut", CStr(cmbResultOut.SelectedIndex))

            ' Miles is the function's default unit ("").
            Dim unit As String = ""
            If cmbDistanceIn.Text = "distance in kilometers" Then unit = "KM"
            If cmbDistanceIn.Text = "distance in nautical miles" Then unit = "NM"

            ' OutputType 0 returns two columns (zip, distance), 1 one "|zip,distance|" string.
            Dim output As Integer = 0
            If cmbResultOut.Text = "Single String" Then output = 1

            ' DB_Type 0 searches both tables, 1 the zip table, 2 only JALRARENCanada. It only
            ' counts when Canadian data is installed; otherwise the function uses the zip table.
            Dim dbType As Integer = 0
            If UDF.Canada_flg And cmbTable.SelectedIndex > 0 Then dbType = cmbTable.SelectedIndex

            ' Trailing defaults are left out: 10 miles round 90210 as a list is
            ' =JALRARENRadius("90210",10), in kilometres as one string =JALRARENRadius("90210",10,"KM",1).
            Dim strFunc As String = "=JALRARENRadius(" & centerArg & "," & milesArg
            If unit <> "" Or output <> 0 Or dbType <> 0 Then strFunc = strFunc & ",""" & unit & """"
            If output <> 0 Or dbType <> 0 Then strFunc = strFunc & "," & output
            If dbType <> 0 Then strFunc = strFunc & "," & dbType
            strFunc = strFunc & ")"

            If output = 1 Then
                _objApp.ActiveCell.Value = strFunc
            Else
                ' Radius_Count returns the number of zips found (1 for an unknown zip, text on an
                ' error), which sets how many rows the array formula covers.
                Dim found As Object = Common.Radius_Count(centerValue, CDbl(milesValue), unit, dbType)
                Dim rows As Long = 1
                If IsNumeric(found) Then rows = CLng(found)
                If rows < 1 Then rows = 1
                ' The function returns at most 65001 rows.
                If rows > 65001 Then rows = 65001

                Dim startRow As Long = _objApp.ActiveCell.Row
                Dim startColumn As Long = _objApp.ActiveCell.Column
                _objApp.ActiveSheet.Range(_objApp.ActiveSheet.Cells(startRow, startColumn), _objApp.ActiveSheet.Cells(startRow + rows - 1, startColumn + 1)).Select()
                _objApp.Selection.FormulaArray = strFunc

                ' The formula normally consumes the result Radius_Count left; when it returns a
                ' message first (trial, tier, demo cap) the result must not serve a later call.
                UDF.Radius_set = 0
            End If

            Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' True when Excel resolves the text as a range; text that Range rejects leaves r Nothing.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        Dim r As Excel.Range
        r = _objApp.Range(argCell)
        TestAddress = Not (r Is Nothing)
        On Error GoTo 0
    End Function

    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the designer.
        InitializeComponent()

        _objApp = objApp
        FeedName = JALRARENDataFeed

        Dim DbSet = UserSession.DatabaseSettings.Where(Function(x) x.IsInternational).FirstOrDefault
        If DbSet IsNot Nothing Then
            isInternational = True
        End If

        If UDF.Canada_flg Or isInternational Then
            lblInstructions.Text = "List the Zips (Postal Codes) within a radius."
            Label1.Text = "Zip (Postal Code) or Lat|Lon"
        Else
            lblInstructions.Text = "List the zip codes within a radius."
            Label1.Text = "Zip Code or Lat|Lon"
        End If

        ' The table choice only matters with Canadian data.
        Label5.Visible = UDF.Canada_flg
        cmbTable.Visible = UDF.Canada_flg
        cmbTable.SelectedIndex = 0

        If RegistryHelper.GetValue("ZipCodeRadius") = "" Then
            RegistryHelper.SetValue("ZipCodeRadius", CStr(0))
            cmbDistanceIn.SelectedIndex = 0
        Else
            cmbDistanceIn.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("ZipCodeRadius")))
        End If

        If RegistryHelper.GetValue("RadiusOut") = "" Then
            RegistryHelper.SetValue("RadiusOut", CStr(0))
            cmbResultOut.SelectedIndex = 0
        Else
            cmbResultOut.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("RadiusOut")))
        End If
    End Sub

End Class
