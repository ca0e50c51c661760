' Shows a dialog where the user picks a state or province and then a city, and writes a
' JALRARENFindZip worksheet formula into the current Excel selection. On load it fills the state
' list with distinct state names from the session's feed data table, adding names from
' JALRARENCanada when UDF.Canada_flg is set. Picking a state fills the city list the same way. OK
' builds the formula from the combo text and closes the form, and Cancel only closes it. The Excel
' application passed to the constructor is where the formula is written.
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Data.Entities.ZipStream
Imports Excel = Microsoft.Office.Interop.Excel
Public Class InsertFindZip

    ''' <summary>
    ''' Set only in the constructor; GetData writes through its Selection, so it must refer to a
    ''' live Excel application before OK is clicked.
    ''' </summary>
    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String
    ''' <summary>
    ''' Set in New when any database setting is international; it only changes the label and title
    ''' in BindDataFeeds, not which tables are queried.
    ''' </summary>
    Private isInternational As Boolean = False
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
    Public Property FeedName() As String
        Get
            Return _FeedName
        End Get
        Set(ByVal value As String)
            _FeedName = value
        End Set
    End Property
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub InsertFindZip_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BindDataFeeds()

    End Sub

    ''' <summary>
    ''' Checks the state first, then the city; a failed check warns, focuses that combo and leaves
    ''' the form open. Exit Sub inside Try still runs Finally, so the cursor is restored on every
    ''' path.
    ''' </summary>
    Private Sub GetData()
        Try
            Cursor = Cursors.WaitCursor
            Dim Formula As String
            Dim quote As Char = Chr(34) ' Double quote.
            If cmbState.Text = "" Then
                MessageBox.Show("Please select a state to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbState.Focus()
                Exit Sub
            End If
            If cmbCity.Text = "" Then
                MessageBox.Show("Please select a city to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbCity.Focus()
                Exit Sub
            End If
            ' Uses the combo text, so typed values pass as well as picked ones. City comes first,
            ' then state, e.g. city Springfield and state Illinois give
            ' =JALRARENFindZip("Springfield","Illinois").
            Formula = "=JALRARENFindZip(" & quote & cmbCity.Text & quote & "," & quote & cmbState.Text & quote & ")"
            ' Assigning Formula to a multi-cell selection puts the same formula in every selected
            ' cell. If the selection cannot take a formula, the error is shown and the form stays
            ' open.
            _objApp.Selection.Formula = Formula
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try


    End Sub

    Private Sub BindDataFeeds()
        Dim dataFields(300) As DataField
        Dim ctr As Integer = 0
        Try
            Cursor = Cursors.WaitCursor

            Dim dataTableName As String = UserSession.FeedDataTableName
            ' The label reads State/Province when either flag is set, but the Canadian table is
            ' added to the query only when UDF.Canada_flg is set.
            If UDF.Canada_flg Or isInternational Then
                Label1.Text = "State/" & vbCrLf & "Province:"
                Me.Text = "Find Zip (Postal Code)"
            Else
                Label1.Text = "State:"
                Me.Text = "Find Zip Code"
            End If
            '=================================================================
            'Begin Populating Form Drop-down Lists with SQL Server Data
            '=================================================================
            Dim SQLstmt As New Text.StringBuilder

            If UDF.Canada_flg Then
                ' UNION removes duplicates, so a name found in both tables is listed once.
                SQLstmt.Append("SELECT Distinct StateFullName From " & dataTableName &
                               " Union Select Distinct StateFullName From JALRARENCanada Order By StateFullName ASC")
            Else
                SQLstmt.Append("SELECT Distinct StateFullName From " & dataTableName & " Order By StateFullName ASC")
            End If

            Dim feedManager As New FeedManager
            Dim dt As DataTable = feedManager.ExecuteSql(SQLstmt.ToString())

            Dim ResponseMessage As Object = "Unknown Request Error"
            cmbState.Items.Clear()
            If dt.Rows.Count > 0 Then
                For ctr = 0 To dt.Rows.Count - 1
                    Dim StateFull As String
                    StateFull = dt.Rows(ctr)(0).ToString
                    ' Empty names are skipped; a DBNull value turns into an empty string through
                    ' ToString, so null rows are skipped as well.
                    If StateFull = "" Then
                    Else
                        cmbState.Items.Add(dt.Rows(ctr)(0).ToString)

                    End If

                Next
                ' Sorted makes the combo reorder its items alphabetically whatever the SQL order
                ' was. An index of -1 leaves no state selected, so the city list stays empty until
                ' the user picks one.
                cmbState.Sorted = True 'sorted alphabetically
                cmbState.SelectedIndex = -1
            End If
            Me.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub cmbState_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbState.SelectedIndexChanged
        Dim dataFields(300) As DataField
        Dim ctr As Integer = 0
        Try
            Cursor = Cursors.WaitCursor
            cmbCity.Enabled = True

            Dim dataTableName As String = UserSession.FeedDataTableName
            '=================================================================
            'Begin Populating Form Drop-down Lists with SQL Server Data
            '=================================================================

            Dim SQLstmt As New Text.StringBuilder
            ' Doubling single quotes keeps an apostrophe inside the SQL string literal, e.g.
            ' O'Brien becomes O''Brien.
            Dim stateName As String = Convert.ToString(cmbState.SelectedItem).Replace("'", "''")
            If UDF.Canada_flg Then
                SQLstmt.Append(String.Format("SELECT Distinct CityAliasName From " & dataTableName & " WHERE StateFullName = '{0}' Union Select Distinct CityAliasName From JALRARENCanada WHERE StateFullName = '{0}' Order By CityAliasName Asc", stateName))
            Else
                SQLstmt.Append(String.Format("SELECT Distinct CityAliasName From " & dataTableName & " WHERE StateFullName = '{0}' Order By CityAliasName ASC", stateName))
            End If


            Dim feedManager As New FeedManager
            Dim dt As DataTable = feedManager.ExecuteSql(SQLstmt.ToString())

            Dim ResponseMessage As Object = "Unknown Request Error"
            ' Cleared before the result check, so a state with no rows leaves the city list empty
            ' instead of keeping the previous state's cities.
            cmbCity.Items.Clear()
            If dt.Rows.Count > 0 Then
                For ctr = 0 To dt.Rows.Count - 1
                    ' Proper case turns SAN JOSE into San Jose, and the formula later uses this
                    ' converted text, not the stored casing.
                    cmbCity.Items.Add(StrConv(dt.Rows(ctr)(0).ToString, vbProperCase))
                Next
                cmbCity.Sorted = True 'sorted alphabetically
                cmbCity.SelectedIndex = -1
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' On Error Resume Next makes a bad address leave rRange as Nothing, so the function returns
    ''' False instead of raising; GoTo 0 then restores normal error handling.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        Dim rRange As Excel.Range
        rRange = _objApp.Range(argCell)
        TestAddress = (Not rRange Is Nothing)
        On Error GoTo 0
    End Function
    ''' <summary>
    ''' Has no Handles clause; when attached to a control's DoubleClick event, it does the same as
    ''' OK.
    ''' </summary>
    Private Sub CFListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        GetData()
    End Sub
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'Bind the appropriate application object reference
        _objApp = objApp
        FeedName = JALRARENDataFeed
        Dim dbSettings = UserSession.DatabaseSettings
        ' FirstOrDefault returns Nothing when no setting is international, so isInternational
        ' stays False.
        Dim defaultFeed = dbSettings.Where(Function(x) x.IsInternational).FirstOrDefault()
        If defaultFeed IsNot Nothing Then
            isInternational = True
        End If
        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
