Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' Dialog that writes the lookup formula of one keyed feed into the current selection, e.g.
''' =JALRARENZipCode(B2,"City"). The key is typed or is a cell reference; the field comes from the
''' feed's AvailableDataFields.
''' </summary>
Public Class InsertCFData

    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String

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

    ''' <summary>
    ''' The worksheet function that reads the feed. Each function carries its feed's name, except
    ''' the premium ZIP table, which JALRARENZipCode reads as well.
    ''' </summary>
    Private ReadOnly Property FunctionName() As String
        Get
            If FeedName = "JALRARENZipCodePremium" Then Return "JALRARENZipCode"
            Return FeedName
        End Get
    End Property

    ''' <summary>
    ''' What the first argument of the feed's function holds.
    ''' </summary>
    Private ReadOnly Property KeyName() As String
        Get
            Select Case FeedName
                Case "JALRARENAreaCode" : Return "Area Code"
                Case "JALRARENState", "CDXACSState" : Return "State"
                Case "CDXCBSA", "CDXACSCBSA" : Return "CBSA"
                Case "CDXACSZCTA" : Return "ZCTA"
                Case "JALRARENTract" : Return "Census Tract"
                Case Else : Return "Zip Code"
            End Select
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Cancelled = True
        Me.Close()
    End Sub

    Private Sub InsertCFData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Insert " & FunctionName & " Function"
        lblKey.Text = KeyName & ":"
        BindDataFeeds()
    End Sub

    Private Sub GetData()
        Try
            Cursor = Cursors.WaitCursor

            Dim strQuote As String = """"
            Dim strKey As String = Trim(txtKey.Text)

            If strKey = "" Then
                MessageBox.Show("Please enter a " & LCase(KeyName) & " or a cell reference to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtKey.Focus()
                Exit Sub
            End If

            If CFListBox.SelectedItem = "" Then
                MessageBox.Show("Please select a data item to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CFListBox.Focus()
                Exit Sub
            End If

            ' A cell reference goes in unquoted, so each selected cell reads its own key; typed text
            ' stays a string literal, which keeps leading zeros such as "06830".
            If TestAddress(strKey) Then strQuote = ""

            _objApp.Selection.Formula = "=" & FunctionName & "(" & strQuote & strKey & strQuote & ",""" & CFListBox.SelectedItem & """)"

            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills CFListBox with the feed's fields. An unknown feed leaves SelectedDataFeed Nothing and
    ''' the Catch reports it.
    ''' </summary>
    Private Sub BindDataFeeds()
        Try
            Cursor = Cursors.WaitCursor

            SelectedDataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = FeedName).FirstOrDefault

            CFListBox.Items.Clear()
            For Each fld As DataField In SelectedDataFeed.AvailableDataFields
                CFListBox.Items.Add(fld.FieldName)
            Next
            CFListBox.Sorted = True
            CFListBox.SelectedIndex = -1
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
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

    Private Sub CFListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CFListBox.DoubleClick
        GetData()
    End Sub

    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the designer.
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed
    End Sub

End Class
