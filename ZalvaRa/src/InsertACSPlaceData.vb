Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel


''' <summary>
''' Dialog that writes a CDXACSPlace formula into the current selection. The constructor needs the
''' Excel application and the feed name, and the lists are filled on Load.
''' </summary>
Public Class InsertACSPlaceData

#Region "PRIVATE VARIABLES"

    Private _objApp As Excel._Application
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String

#End Region

#Region "PUBLIC PROPERTIES"


    ''' <summary>
    ''' The selected data feed
    ''' </summary>
    Public Property SelectedDataFeed() As JALRAREN.Data.Entities.ZipStream.DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As JALRAREN.Data.Entities.ZipStream.DataFeed)
            _dataFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the selection was cancelled
    ''' </summary>
    Public Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' The feed name associated with this record set
    ''' </summary>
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
    ''' The OKButton clicked
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub


    ''' <summary>
    ''' The CancelButton clicked
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#Region "FORM LOADING"

    ''' <summary>
    ''' The load event
    ''' </summary>
    Private Sub InsertACSPlaceData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Bind the data feed to the combos
        BindDataFeeds()
    End Sub

#End Region


#Region "GETTING DATA"

    ''' <summary>
    ''' Get the data for the field or function requested
    ''' </summary>
    Private Sub GetData()
        Try
            ' The Finally block resets the cursor even when a check below exits early.
            Cursor = Cursors.WaitCursor

            Dim strFunc As String
            Dim strQuote As String = """"


            'Ensure that the state has been selected
            If cmbState.Text = "" Then
                System.Windows.Forms.MessageBox.Show("Please select a state to continue.", _
                "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbState.Focus()
                Exit Sub
            End If

            'Ensure that the place has been selected
            If cmbPlace.Text = "" Then
                System.Windows.Forms.MessageBox.Show("Please select a place to continue.", _
                "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbPlace.Focus()
                Exit Sub
            End If

            'Ensure that a data item has been selected
            If CFListBox.SelectedItem = "" Then
                System.Windows.Forms.MessageBox.Show("Please select a data item to continue.", _
                "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CFListBox.Focus()
                Exit Sub
            End If


            ' Place and state travel as one quoted argument joined by a pipe. For example, place
            ' Springfield, state IL and field Population give
            ' =CDXACSPlace("Springfield|IL","Population").
            strFunc = CStr("=CDXACSPlace(" & strQuote & cmbPlace.Text & "|" & cmbState.Text & strQuote & ",""" & CFListBox.SelectedItem & """)")
            ' Assigning to Selection puts the same formula in every selected cell. If the
            ' selection is not a range, the error is caught below and the dialog stays open.
            _objApp.Selection.Formula = strFunc
            ' The dialog closes only after the formula is written. Any failure above leaves it
            ' open with a message.
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Bind the list of available fields to the CFListBox
    ''' </summary>
    Private Sub BindDataFeeds()
        Dim mylist(300) As JALRAREN.Data.Entities.ZipStream.DataField
        Dim intCounter As Integer = 0

        Try

            Cursor = Cursors.WaitCursor
            SelectedDataFeed = (From m In UserSession.DataFeeds
                                Where m.FeedName = FeedName).FirstOrDefault()


            'Place the fields in the list box
            CFListBox.Items.Clear()
            ' If no feed matches FeedName, SelectedDataFeed is Nothing here and the exception is
            ' shown by the Catch.
            mylist = SelectedDataFeed.AvailableDataFields.ToArray

            CFListBox.DisplayMember = "FieldName"
            CFListBox.ValueMember = "FieldName"

            For Each fld As JALRAREN.Data.Entities.ZipStream.DataField In mylist
                CFListBox.Items.Add(fld.FieldName)
            Next

            ' Setting Sorted after the adds sorts the items already in the list. A SelectedIndex
            ' of -1 forces the user to pick one.
            CFListBox.Sorted = True
            CFListBox.SelectedIndex = -1

            Dim strSQL As New System.Text.StringBuilder("SELECT Distinct State From CDXACSPlace Order By State ASC")
            Dim myClient As New JALRAREN.ZipStream.DataClient.FeedManager
            Dim table As DataTable = myClient.ExecuteSql(strSQL.ToString)
            Dim message As Object = "Unknown Request Error"

            cmbState.Items.Clear()
            'Fill the state combo
            If table.Rows.Count > 0 Then
                For intCounter = 0 To table.Rows.Count - 1
                    ' Item(0) is State, the only column the query returns.
                    cmbState.Items.Add(table.Rows(intCounter).Item(0).ToString)
                Next

                cmbState.Sorted = True
                cmbState.SelectedIndex = -1

            Else

            End If


            Me.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Handle state selection
    ''' </summary>
    Private Sub cmbState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbState.SelectedIndexChanged
        Dim intCounter As Integer = 0

        Try
            Cursor = Cursors.WaitCursor
            ' The place combo starts disabled in the designer and becomes usable only after a
            ' state is chosen.
            cmbPlace.Enabled = True

            SelectedDataFeed = (From m In UserSession.DataFeeds
                Where m.FeedName = FeedName).FirstOrDefault()

            ' Single quotes are doubled so a state name containing an apostrophe stays inside the
            ' SQL string literal.
            Dim strSQL As New System.Text.StringBuilder(String.Format("SELECT Distinct Name from CDXACSPlace WHERE State = '{0}' Order By Name ASC", _
                        Convert.ToString(cmbState.SelectedItem).Replace("'", "''")))
            Dim myClient As New JALRAREN.ZipStream.DataClient.FeedManager
            Dim table As DataTable = myClient.ExecuteSql(strSQL.ToString)
            Dim message As Object = "Unknown Request Error"

            ' The list is cleared so places from the previously chosen state do not remain.
            cmbPlace.Items.Clear()

            'Fill the combo
            If table.Rows.Count > 0 Then
                For intCounter = 0 To table.Rows.Count - 1
                    cmbPlace.Items.Add(table.Rows(intCounter).Item(0).ToString)
                Next

                cmbPlace.Sorted = True
                cmbPlace.SelectedIndex = -1

            Else

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

#End Region

#Region "PRIVATE FEED DATA"

    ''' <summary>
    ''' Verify that the cell address is not in use
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean

        On Error Resume Next

        Dim objRange As Excel.Range

        ' An address Excel cannot parse raises an error that is skipped, leaving objRange Nothing,
        ' so the result is False.
        objRange = _objApp.Range(argCell)
        TestAddress = Not (objRange Is Nothing)
        On Error GoTo 0

    End Function


#End Region

    ''' <summary>
    ''' Handler for when the user double-clicks a field name
    ''' </summary>
    Private Sub CFListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CFListBox.DoubleClick
        ' Double-clicking a field acts the same as pressing OK.
        GetData()
    End Sub

    ''' <summary>
    ''' Declare our object for use
    ''' </summary>
    ''' <param name="objApp">The Excel application</param>
    ''' <param name="JALRARENDataFeed">The name of the data feed</param>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed
    End Sub

End Class
