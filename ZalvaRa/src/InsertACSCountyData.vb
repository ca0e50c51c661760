' Presents a dialog where the user picks a state, a county and a data field, then writes a
' CDXACSCounty worksheet formula into the current Excel selection. The constructor stores the
' Excel application and the feed name. On load, that feed name is used to find the feed in
' UserSession.DataFeeds and fill the field list, and a distinct-state query through FeedManager
' fills the state box. Choosing a state runs a second query to fill the county box. OK, or a
' double-click on the field list, validates the three choices, builds the formula and closes the
' form.
Imports System.Text
Imports JALRAREN.Data.Entities.ZipStream
Partial Public Class InsertACSCountyData

    ''' <summary>
    ''' The demo notice is shown only while this is False and is set to True afterwards, so the
    ''' notice appears at most once while the flag stays set.
    ''' </summary>
    Public DemoFlag1 As Boolean
    ''' <summary>
    ''' Excel application that receives the formula and resolves addresses in TestAddress; it comes
    ''' from the constructor.
    ''' </summary>
    Private _objApp As Excel._Application

#Region "Fields"
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String
#End Region

#Region "Properties"
    Public Property SelectedDataFeed As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal v As DataFeed)
            _dataFeed = v
        End Set
    End Property

    Public Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal v As Boolean)
            _cancelled = v
        End Set
    End Property

    Public Property FeedName As String
        Get
            Return _FeedName
        End Get
        Set(ByVal v As String)
            _FeedName = v
        End Set
    End Property
#End Region

#Region "Methods"

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub InsertACSCountyData_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        BindDataFeeds()
    End Sub

    Private Sub GetData()
        Try
            Cursor = Cursors.WaitCursor
            ' Holds a double-quote character, used to wrap the county|state key inside the formula
            ' text.
            Dim qt As String = CStr(Chr(34))
            Dim State As String
            Dim County As String
            Dim Formula As String
            Dim Name As String

            State = cmbState.Text
            County = cmbCounty.Text

            If State = "" Then
                MessageBox.Show("Please select a state to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbState.Focus()
                Exit Sub
            End If
            If County = "" Then
                MessageBox.Show("Please select a county to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbCounty.Focus()
                Exit Sub
            End If
            ' Each of the three checks returns early and focuses the missing control, so no
            ' formula is written until state, county and field are all chosen.
            If CFListBox.SelectedItem = "" Then
                MessageBox.Show("Please select a data item to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                CFListBox.Focus()
                Exit Sub
            End If

            ' For county Travis, state TX and field X, this builds =CDXACSCounty("Travis|TX","X");
            ' the doubled quotes in the literal put plain quotes around the field name.
            Formula = "=CDXACSCounty(" & qt & cmbCounty.Text & "|" & cmbState.Text & qt & ",""" & CFListBox.SelectedItem & """)"

            ' The same county|state key without quotes, used only for the demo comparison below.
            Name = cmbCounty.Text & "|" & cmbState.Text

            ' Applies only to unregistered users on the "Basic ZipCode Data" feed; a county
            ' outside the three listed still gets its formula inserted, only the notice differs.
            If UDF.IsRegistered = False And UDF.UserDataFeeds = "Basic ZipCode Data" Then
                If Name <> "Los Angeles|CA" And _
                   Name <> "Travis|TX" And _
                   Name <> "Fairfield|CT" Then
                    If DemoFlag1 = False Then
                        MsgBox("The demo only includes data for the counties Los Angeles|CA, Travis|TX and Fairfield|CT.")
                    End If
                    DemoFlag1 = True
                End If
            End If

            ' Assigning Formula to the selection puts the same formula in every selected cell.
            _objApp.Selection.Formula = Formula

            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub BindDataFeeds()

        Dim _DataFeeds(300) As DataField
        Dim i As Integer = 0
        Dim row(100)

        Try
            Cursor = Cursors.WaitCursor

            ' FirstOrDefault yields Nothing when no feed has this name; the field lookup on the
            ' next lines then throws, and the Catch shows the message.
            SelectedDataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = Me.FeedName).FirstOrDefault

            CFListBox.Items.Clear()
            _DataFeeds = SelectedDataFeed.AvailableDataFields.ToArray

            CFListBox.DisplayMember = "FieldName"
            CFListBox.ValueMember = "FieldName"

            For Each _DataField As DataField In _DataFeeds
                CFListBox.Items.Add(_DataField.FieldName)
            Next
            ' Sorting after the items are added orders the list alphabetically, and index -1
            ' leaves nothing selected so the user must choose.
            CFListBox.Sorted = True
            CFListBox.SelectedIndex = -1

            Dim builder As New StringBuilder("SELECT Distinct State From CDXACSCounty Order By State ASC")
            Dim manager As New JALRAREN.ZipStream.DataClient.FeedManager
            Dim dt As DataTable = manager.ExecuteSql(builder.ToString)

            Dim ErrorMessage As Object
            ErrorMessage = "Unknown Request Error"

            cmbState.Items.Clear()
            ' When the query returns no rows, the state box stays empty.
            If dt.Rows.Count > 0 Then
                For i = 0 To dt.Rows.Count - 1
                    cmbState.Items.Add(dt.Rows(i).Item(0).ToString)
                Next
                cmbState.Sorted = True
                cmbState.SelectedIndex = -1
            End If

            ' Shows the form from within its own Load handler once the lists are filled.
            Me.Show()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub cmbState_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbState.SelectedIndexChanged

        Dim _DataFeeds(300) As DataField
        Dim i As Integer = 0

        Try
            Cursor = Cursors.WaitCursor

            ' Counties become selectable only after a state has been chosen; each change clears
            ' and refills the county list.
            cmbCounty.Enabled = True

            SelectedDataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = Me.FeedName).FirstOrDefault

            ' Single quotes in the state are doubled so the value stays inside the SQL literal,
            ' e.g. O'X becomes 'O''X'.
            Dim builder As New StringBuilder(String.Format("SELECT Distinct County From CDXACSCounty WHERE State = '{0}' Order By County ASC", Replace(CStr(cmbState.SelectedItem), "'", "''")))
            Dim manager As New JALRAREN.ZipStream.DataClient.FeedManager
            Dim dt As DataTable = manager.ExecuteSql(builder.ToString)
            Dim ErrorMessage As Object
            ErrorMessage = "Unknown Request Error"

            cmbCounty.Items.Clear()
            If dt.Rows.Count > 0 Then
                For i = 0 To dt.Rows.Count - 1
                    cmbCounty.Items.Add(dt.Rows(i).Item(0).ToString)
                Next
                cmbCounty.Sorted = True
                cmbCounty.SelectedIndex = -1
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns True when Excel resolves argCell to a range; if the Range call fails, Resume Next
    ''' leaves r as Nothing and the result is False.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        ' Set range object.
        Dim r As Excel.Range

        r = _objApp.Range(argCell)
        TestAddress = Not (r Is Nothing)
        On Error GoTo 0

    End Function

    Private Sub CFListBox_DoubleClick(sender As Object, e As EventArgs) Handles CFListBox.DoubleClick
        GetData()
    End Sub

    ''' <summary>
    ''' FeedName must be set here, before the form loads, because BindDataFeeds filters the session
    ''' feeds by it.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the designer.
        InitializeComponent()

        _objApp = objApp

        Me.FeedName = JALRARENDataFeed

        ' Add any initialization after the InitializeComponent() call.

    End Sub


End Class
