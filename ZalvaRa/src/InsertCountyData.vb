Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' Dialog that writes a JALRARENCounty formula into the current selection. The county is a name with
''' a state, or a County ID such as Travis|TX on its own; each can be typed or be a cell reference.
''' </summary>
Public Class InsertCountyData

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

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Cancelled = True
        Me.Close()
    End Sub

    Private Sub InsertCountyData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BindDataFeeds()
    End Sub

    Private Sub GetData()
        Try
            Cursor = Cursors.WaitCursor

            Dim strCounty As String = Trim(txtCounty.Text)
            Dim strState As String = Trim(txtState.Text)
            Dim strFunc As String

            If strCounty = "" Then
                MessageBox.Show("Please enter a county or a cell reference to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtCounty.Focus()
                Exit Sub
            End If

            ' JALRARENCounty needs a state unless the county is a County ID; a cell may hold either.
            If strState = "" And InStr(1, strCounty, "|") = 0 And Not TestAddress(strCounty) Then
                MessageBox.Show("Please enter a state, or a County ID such as Travis|TX, to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtState.Focus()
                Exit Sub
            End If

            If CFListBox.SelectedItem = "" Then
                MessageBox.Show("Please select a data item to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CFListBox.Focus()
                Exit Sub
            End If

            ' County Travis, state TX and field Population give =JALRARENCounty("Travis","Population","TX");
            ' cells A2 and B2 give =JALRARENCounty(A2,"Population",B2).
            strFunc = "=JALRARENCounty(" & Argument(strCounty) & ",""" & CFListBox.SelectedItem & """"
            If strState <> "" Then strFunc = strFunc & "," & Argument(strState)
            strFunc = strFunc & ")"

            _objApp.Selection.Formula = strFunc

            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A cell reference is written as it is; other text becomes a string literal.
    ''' </summary>
    Private Function Argument(ByVal text As String) As String
        If TestAddress(text) Then Return text
        Return """" & text & """"
    End Function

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
