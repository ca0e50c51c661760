' Builds a JALRARENDistance worksheet formula from two zip or postal code entries and a chosen
' distance unit, then writes it into the active Excel cell. The constructor keeps the Excel
' application, picks postal-code or zip wording, and restores the last unit choice from the
' registry. On OK, GetData checks the input and calls TestAddress for each entry. An entry that
' resolves to a range is left unquoted, and any other entry is quoted as literal text. It then
' saves the unit index, writes the formula and closes the dialog.
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.Utilities.UserSession
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Data.Entities.ZipStream
Public Class InsertJALRARENDistance
    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String
    ''' <summary>
    ''' Set by the constructor when any database setting is international. Together with
    ''' UDF.Canada_flg, it switches the labels and the missing-input message to postal-code wording.
    ''' </summary>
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
        Close()
    End Sub

    Private Sub GetData()
        Dim strOutFunction As String = ""

        Try
            Me.Cursor = Cursors.WaitCursor

            ' Both start as a double-quote character, so a literal entry such as 12345 becomes
            ' "12345" in the formula. Each is cleared when its entry is a cell reference, so A1
            ' stays a reference.
            Dim strQuote1 As String = """"
            Dim strQuote2 As String = """"

            ' Either empty field stops here, before the registry is updated or any cell is
            ' written.
            If txtZipCode1.Text = "" Or txtZipCode2.Text = "" Then
                If UDF.Canada_flg Or isInternational Then
                    MsgBox("You must enter two Zip (Postal Codes) in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                Else
                    MsgBox("You must enter two zip codes in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                End If

                txtZipCode1.Focus()
                Exit Sub
            End If

            If TestAddress(txtZipCode1.Text) Then
                strQuote1 = ""
            End If

            If TestAddress(txtZipCode2.Text) Then
                strQuote2 = ""
            End If

            ' The index is saved before the unit text is checked, so even a choice that builds no
            ' formula is remembered.
            RegistryHelper.SetValue("ZipCodeDistance", CStr(cmbDistanceIn.SelectedIndex))

            ' These comparisons must match the designer's item text exactly. Miles passes no unit
            ' argument, so for cells A1 and B2 in kilometres the result is
            ' =JALRARENDistance(A1,B2,"KM").
            If cmbDistanceIn.Text = "distance in miles" Then
                strOutFunction = "=JALRARENDistance(" & strQuote1 & txtZipCode1.Text & strQuote1 & "," & strQuote2 & txtZipCode2.Text & strQuote2 & "" & ")"
            ElseIf cmbDistanceIn.Text = "distance in kilometers" Then
                strOutFunction = "=JALRARENDistance(" & strQuote1 & txtZipCode1.Text & strQuote1 & "," & strQuote2 & txtZipCode2.Text & strQuote2 & "," & Chr(34) & "KM" & Chr(34) & ")"
            ElseIf cmbDistanceIn.Text = "distance in nautical miles" Then
                strOutFunction = "=JALRARENDistance(" & strQuote1 & txtZipCode1.Text & strQuote1 & "," & strQuote2 & txtZipCode2.Text & strQuote2 & "," & Chr(34) & "NM" & Chr(34) & ")"
            End If

            ' An empty formula means the combo text matched none of the three unit strings.
            If strOutFunction = "" Then
                MsgBox("You must choose a distance unit in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                cmbDistanceIn.Focus()
                Exit Sub
            End If

            ' Excel treats text that starts with "=" as a formula, so the cell shows the computed
            ' distance.
            _objApp.ActiveCell.Value = strOutFunction

            ' The dialog closes only on success. The validation exits keep it open, and Finally
            ' still restores the cursor after an Exit Sub.
            Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Checks whether the text is a cell reference. With On Error Resume Next, a failed Range
    ''' lookup leaves testRange as Nothing, so text that Range rejects returns False instead of
    ''' throwing.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next

        Dim testRange As Excel.Range

        ' If the text is not a valid reference, this call raises an error, which is skipped, and
        ' testRange stays Nothing.
        testRange = _objApp.Range(argCell)

        TestAddress = IIf(testRange Is Nothing, False, True)

        On Error GoTo 0
    End Function

    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _objApp = objApp
        FeedName = JALRARENDataFeed


        ' Only the presence of an international setting matters here; its other values are unused.
        Dim DbSet = UserSession.DatabaseSettings.Where(Function(x) x.IsInternational).FirstOrDefault

        If DbSet IsNot Nothing Then
            isInternational = True
        End If

        If UDF.Canada_flg Or isInternational Then
            lblInstructions.Text = "Calculate distance between two Zips (Postal Codes)."
            Label1.Text = "Zip (Postal Code) 1"
            Label2.Text = "Zip (Postal Code) 2"
        Else
            lblInstructions.Text = "Calculate the distance between two zip codes."
            Label1.Text = "Zip Code 1"
            Label2.Text = "Zip Code 2"
        End If

        ' Set a default
        If RegistryHelper.GetValue("ZipCodeDistance") = "" Then
            RegistryHelper.SetValue("ZipCodeDistance", CStr(0))
            cmbDistanceIn.SelectedIndex = 0
        Else
            ' The stored text, such as "2", goes through CSng and then CInt to become list index
            ' 2.
            cmbDistanceIn.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("ZipCodeDistance")))
        End If
    End Sub

End Class
