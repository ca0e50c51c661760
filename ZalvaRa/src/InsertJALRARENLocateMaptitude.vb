Imports Microsoft.Office.Interop

''' <summary>
''' Dialog that writes a JALRARENLocateMaptitude formula into the active cell from a single-line
''' address or from street, city, state, zip and country, each typed or given as a cell reference.
''' </summary>
Public Class InsertJALRARENLocateMaptitude

    Private _objApp As Excel._Application
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String

    Public Property SelectedDataFeed() As JALRAREN.Data.Entities.ZipStream.DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As JALRAREN.Data.Entities.ZipStream.DataFeed)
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
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the input, saves the chosen options and writes the formula. The dialog closes only
    ''' on success.
    ''' </summary>
    Private Sub GetData()
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Each field is quoted as a literal unless it names a cell or range; the street and the
            ' single-line address share one pair.
            Dim sStreetQuotes As String = """"
            Dim sCityQuotes As String = """"
            Dim sStateQuotes As String = """"
            Dim sZipQuotes As String = """"
            Dim sFx As String
            Dim iLoc As Integer

            If Option1.Checked = True Then
                If txtAddress1.Text = "" Then
                    MsgBox("You must enter an address to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtAddress1.Focus()
                    Exit Sub
                End If
            Else
                If txtStreet.Text = "" And txtCity.Text = "" And txtState.Text = "" And txtZip.Text = "" Then
                    MsgBox("You must enter a street, city, state or zip to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                    txtStreet.Focus()
                    Exit Sub
                End If
            End If

            ' The items are in the order of the function's DataType: 0 Best Match, 1 Latitude, 2
            ' Longitude, 3 Latitude|Longitude, 4 Street, 5 City, 6 State, 7 Zip, 8 County, 9
            ' Country, 10 Confidence. No selection gives 0.
            iLoc = Math.Max(cmbFindOption.SelectedIndex, 0)

            RegistryHelper.SetValue("LocateOptMaptitude", cmbFindOption.SelectedIndex)
            RegistryHelper.SetValue("LocateTypeMaptitude", If(Option1.Checked, 0, 1))
            RegistryHelper.SetValue("LocateAmbMaptitude", If(Check1.Checked, 1, 0))

            If Option1.Checked = True Then
                If TestAddress(txtAddress1.Text) = True Then sStreetQuotes = ""
                ' Country is the sixth argument and the ambiguity flag the seventh, e.g.
                ' =JALRARENLocateMaptitude(0,A2,,,,,1).
                sFx = "=JALRARENLocateMaptitude(" & iLoc & "," & sStreetQuotes & txtAddress1.Text & sStreetQuotes
                If Check1.Checked = True Then sFx &= ",,,,,1"
            Else
                If TestAddress(txtStreet.Text) = True Then sStreetQuotes = ""
                If TestAddress(txtCity.Text) = True Then sCityQuotes = ""
                If TestAddress(txtState.Text) = True Then sStateQuotes = ""
                If TestAddress(txtZip.Text) = True Then sZipQuotes = ""
                ' For example =JALRARENLocateMaptitude(1,A2,B2,C2,D2,"US",1).
                sFx = "=JALRARENLocateMaptitude(" & iLoc & "," & sStreetQuotes & txtStreet.Text & sStreetQuotes & "," &
                      sCityQuotes & txtCity.Text & sCityQuotes & "," & sStateQuotes & txtState.Text & sStateQuotes & "," &
                      sZipQuotes & txtZip.Text & sZipQuotes
                If cmbCountry.Text = "" Then
                    If Check1.Checked = True Then sFx &= ",,1"
                Else
                    ' United States is sent as the code US; other countries by their listed name.
                    sFx &= ",""" & If(cmbCountry.Text = "United States", "US", cmbCountry.Text) & """"
                    If Check1.Checked = True Then sFx &= ",1"
                End If
            End If
            sFx &= ")"

            _objApp.ActiveCell.Value = sFx
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' True when Excel accepts the text as a range address or name.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        Dim objRange As Excel.Range
        On Error Resume Next
        objRange = _objApp.Range(argCell)
        TestAddress = (objRange IsNot Nothing)
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Fills the lists, then restores the saved choices (first run: single-line, Best Match, no
    ''' ambiguity).
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed

        cmbCountry.Items.Clear()
        cmbFindOption.Items.Clear()
        cmbFindOption.Items.AddRange(New Object() {"Best Match", "Latitude", "Longitude", "Latitude|Longitude", "Street", "City",
                                     "State (Region)", "Zip (Postal Code)", "County", "Country", "Confidence"})
        cmbCountry.Items.AddRange(New Object() {"United States", "Canada", "United Kingdom", "Austria", "Belgium", "Denmark", "Finland",
                                  "France", "Germany", "Italy", "Luxembourg", "Netherlands", "Norway", "Portugal", "Spain", "Sweden", "Switzerland"})

        For Each key As String In {"LocateTypeMaptitude", "LocateOptMaptitude", "LocateAmbMaptitude"}
            If RegistryHelper.GetValue(key) = "" Then RegistryHelper.SetValue(key, 0)
        Next
        Option1.Checked = RegistryHelper.GetValue("LocateTypeMaptitude") = "0"
        Option2.Checked = Not Option1.Checked
        cmbFindOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("LocateOptMaptitude")))
        Check1.Checked = RegistryHelper.GetValue("LocateAmbMaptitude") = "1"
    End Sub

    ''' <summary>
    ''' Also fires when New restores multi-line mode, which enables GroupBox2 (disabled at start).
    ''' </summary>
    Private Sub Option2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option2.CheckedChanged
        GroupBox2.Enabled = Option2.Checked
        txtAddress1.Enabled = Not Option2.Checked
        Label2.Enabled = Not Option2.Checked
    End Sub
End Class
