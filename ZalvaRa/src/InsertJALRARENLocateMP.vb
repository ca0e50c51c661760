' A Windows Forms dialog over an Excel application object that takes a location either as one
' address or as separate street, city, state, zip and country fields. It then either inserts a
' location map through Common.InsertLocateMap or writes a JALRARENLocateMP worksheet formula into
' the active cell. The constructor fills both combo boxes and restores the last input mode, find
' option and ambiguity flag from the LocateType, LocateOpt and LocateAmb values of RegistryHelper,
' and GetData writes the same three values back after validation passes. Any text field may hold
' literal text or a cell reference, and TestAddress decides which, so a reference goes into the
' formula unquoted and literal text goes in quoted.
Imports Microsoft.Office.Interop


Public Class InsertJALRARENLocateMP

    ''' <summary>
    ''' Excel application that the dialog reads ranges from and writes the map or formula into; it
    ''' is set once in the constructor.
    ''' </summary>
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


    ''' <summary>
    ''' All the work happens in GetData, which closes the dialog itself and only when no exception
    ''' occurs.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    ''' <summary>
    ''' Closes without writing any registry value or touching the workbook.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the input, saves the chosen options, then either inserts a location map or writes
    ''' a JALRARENLocateMP formula into the active cell. The dialog closes only on success; on an
    ''' exception the message is shown and the dialog stays open.
    ''' </summary>
    Private Sub GetData()

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Each quote variable starts as one double-quote character and is cleared to an empty
            ' string when its field is a cell reference. For example, city "Boston" is written as
            ' "Boston", but city "B2" is written as B2.
            Dim sSingleStringQuotes = """"
            Dim sSingleCityQuotes = """"
            Dim sSingleStateQuotes = """"
            Dim sSingleZipQuotes = """"
            Dim sSingleAddress As String
            Dim sStreet As String
            Dim sSingleCity As String
            Dim sSingleState As String
            Dim sSingleZip As String
            Dim sJALRARENLocateMPfx As String
            Dim sCountry As String
            Dim iLoc As Integer

            ' Option1 is single-address mode. In field mode the And chain rejects input only when
            ' all four fields are blank, so a zip alone is enough.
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

            ' Turns the find option text into the numeric first argument of the formula, following
            ' the order of the items added in the constructor, so "County" gives 8. "Insert
            ' Location Map" has no case here and is handled by its own branch below.
            Select Case cmbFindOption.Text
                Case "Best Match"
                    iLoc = 0
                Case "Latitude"
                    iLoc = 1
                Case "Longitude"
                    iLoc = 2
                Case "Latitude|Longitude"
                    iLoc = 3
                Case "Street"
                    iLoc = 4
                Case "City"
                    iLoc = 5
                Case "State (Region)"
                    iLoc = 6
                Case "Zip (Postal Code)"
                    iLoc = 7
                Case "County"
                    iLoc = 8
                Case "Census Tract"
                    iLoc = 9
                Case "MSA"
                    iLoc = 10

            End Select

            ' Saves the list index, not the text, and the constructor restores it through
            ' SelectedIndex, so reordering the list items changes what a saved value selects.
            RegistryHelper.SetValue("LocateOpt", cmbFindOption.SelectedIndex)

            If Option1.Checked = True Then
                RegistryHelper.SetValue("LocateType", 0)
            Else
                RegistryHelper.SetValue("LocateType", 1)
            End If

            If Check1.Checked = True Then
                RegistryHelper.SetValue("LocateAmb", 1)
            Else
                RegistryHelper.SetValue("LocateAmb", 0)
            End If

            ' A reference is replaced by the text shown in the cell, for use by the map insertion.
            ' For example, "C5" holding "1 Main St" passes "1 Main St". Cells(1, 1) takes the
            ' top-left cell when the reference covers several cells.
            sSingleAddress = txtAddress1.Text
            If Option1.Checked = True Then
                If TestAddress(txtAddress1.Text) = True Then
                    sSingleStringQuotes = ""
                    sSingleAddress = _objApp.Range(txtAddress1.Text).Cells(1, 1).Text
                End If
            End If

            If Option2.Checked = True Then
                sStreet = txtStreet.Text
                If TestAddress(txtStreet.Text) = True Then
                    sSingleStringQuotes = ""
                    sStreet = _objApp.Range(txtStreet.Text).Text
                End If
                sSingleCity = txtCity.Text
                If TestAddress(txtCity.Text) = True Then
                    sSingleCityQuotes = ""
                    sSingleCity = _objApp.Range(txtCity.Text).Text
                End If
                sSingleState = txtState.Text
                If TestAddress(txtState.Text) = True Then
                    sSingleStateQuotes = ""
                    sSingleState = _objApp.Range(txtState.Text).Text
                End If
                sSingleZip = txtZip.Text
                If TestAddress(txtZip.Text) = True Then
                    sSingleZipQuotes = ""
                    sSingleZip = _objApp.Range(txtZip.Text).Text
                End If
                ' Only "United States" is shortened to US; any other entry, including text typed
                ' into the combo box, passes through as typed.
                If cmbCountry.Text = "United States" Then
                    sCountry = "US"
                Else
                    sCountry = cmbCountry.Text
                End If

            End If

            ' The map branch uses the resolved cell text gathered above, while the formula branch
            ' below uses the raw field text, so a reference stays a live cell reference in the
            ' formula.
            If cmbFindOption.Text = "Insert Location Map" Then
                If Option1.Checked = True Then
                    Common.InsertLocateMap(_objApp, sSingleAddress, "", "", "", "")
                Else
                    Common.InsertLocateMap(_objApp, sStreet, sSingleCity, sSingleState, sSingleZip, sCountry)
                End If

            Else


                ' Country is always the sixth argument and the ambiguity flag the seventh, with
                ' empty slots when they are absent. Single-line "A2" with ambiguity gives
                ' =JALRARENLocateMP(0,A2,,,,,1). Multi-line street "Main St", other fields blank,
                ' country Canada, no ambiguity gives =JALRARENLocateMP(0,"Main
                ' St","","","","Canada").
                If Option1.Checked = True Then
                    If Check1.Checked = False Then
                        sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtAddress1.Text & sSingleStringQuotes & ")"
                    Else
                        sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtAddress1.Text & sSingleStringQuotes & ",,,,,1)"
                    End If
                Else
                    ' With no country the sixth slot stays empty, so an ambiguity flag is written
                    ' as ",,1" to keep it in the seventh position.
                    If cmbCountry.Text = "" Then
                        If Check1.Checked = False Then
                            sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtStreet.Text & sSingleStringQuotes & "," & sSingleCityQuotes & txtCity.Text & sSingleCityQuotes & "," & sSingleStateQuotes & txtState.Text & sSingleStateQuotes & "," & sSingleZipQuotes & txtZip.Text & sSingleZipQuotes & ")"
                        Else
                            sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtStreet.Text & sSingleStringQuotes & "," & sSingleCityQuotes & txtCity.Text & sSingleCityQuotes & "," & sSingleStateQuotes & txtState.Text & sSingleStateQuotes & "," & sSingleZipQuotes & txtZip.Text & sSingleZipQuotes & ",,1)"
                        End If
                    Else
                        If cmbCountry.Text = "United States" Then
                            If Check1.Checked = False Then
                                sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtStreet.Text & sSingleStringQuotes & "," & sSingleCityQuotes & txtCity.Text & sSingleCityQuotes & "," & sSingleStateQuotes & txtState.Text & sSingleStateQuotes & "," & sSingleZipQuotes & txtZip.Text & sSingleZipQuotes & ",""US"")"
                            Else
                                sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtStreet.Text & sSingleStringQuotes & "," & sSingleCityQuotes & txtCity.Text & sSingleCityQuotes & "," & sSingleStateQuotes & txtState.Text & sSingleStateQuotes & "," & sSingleZipQuotes & txtZip.Text & sSingleZipQuotes & ",""US"",1)"
                            End If
                        Else
                            If Check1.Checked = False Then
                                sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtStreet.Text & sSingleStringQuotes & "," & sSingleCityQuotes & txtCity.Text & sSingleCityQuotes & "," & sSingleStateQuotes & txtState.Text & sSingleStateQuotes & "," & sSingleZipQuotes & txtZip.Text & sSingleZipQuotes & ",""" & sCountry & """)"
                            Else
                                sJALRARENLocateMPfx = "=JALRARENLocateMP(" & iLoc & "," & sSingleStringQuotes & txtStreet.Text & sSingleStringQuotes & "," & sSingleCityQuotes & txtCity.Text & sSingleCityQuotes & "," & sSingleStateQuotes & txtState.Text & sSingleStateQuotes & "," & sSingleZipQuotes & txtZip.Text & sSingleZipQuotes & ",""" & sCountry & """,1)"
                            End If

                        End If
                    End If
                End If
                ' Excel treats a string beginning with "=" assigned to Value as a formula and
                ' evaluates it in the active cell.
                _objApp.ActiveCell.Value = sJALRARENLocateMPfx

            End If

            Me.Close()
        Catch ex As Exception
            ' Any Excel or registry failure is shown and the dialog stays open for another try.
            ' The Finally block restores the cursor on every path, including the early Exit Sub
            ' calls after failed validation.
            MessageBox.Show(ex.Message)
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when Excel accepts the text as a range reference, such as "A1" or "B2:B4".
    ''' Under On Error Resume Next a failed Range call leaves objRange as Nothing, so text like
    ''' "Main St" gives False instead of raising an error.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        Dim objRange As Excel.Range
        On Error Resume Next
        ' This will attempt to set the object (any Excel object) to equal a range ("A1"). If this is successful, Err will be zero.  Otherwise, it will have an error code.
        objRange = _objApp.Range(argCell)
        TestAddress = (objRange IsNot Nothing)
        On Error GoTo 0
    End Function


    ''' <summary>
    ''' Builds both lists before reading the registry, because restoring LocateOpt through
    ''' SelectedIndex needs the find option items to exist already.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _objApp = objApp

        FeedName = JALRARENDataFeed

        cmbCountry.Items.Clear()
        cmbFindOption.Items.Clear()
        With cmbFindOption.Items
            .Add("Best Match")
            .Add("Latitude")
            .Add("Longitude")
            .Add("Latitude|Longitude")
            .Add("Street")
            .Add("City")
            .Add("State (Region)")
            .Add("Zip (Postal Code)")
            .Add("County")
            .Add("Census Tract")
            .Add("MSA")
            .Add("Insert Location Map")
            ' The SelectedIndex set further down from the registry decides the choice that is
            ' shown first.
            cmbFindOption.SelectedValue = "Best Match"
        End With

        With cmbCountry.Items
            .Add("United States")
            .Add("Canada")
            .Add("United Kingdom")
            .Add("Austria")
            .Add("Belgium")
            .Add("Denmark")
            .Add("Finland")
            .Add("France")
            .Add("Germany")
            .Add("Italy")
            .Add("Luxembourg")
            .Add("Netherlands")
            .Add("Norway")
            .Add("Portugal")
            .Add("Spain")
            .Add("Sweden")
            .Add("Switzerland")
        End With

        ' An empty result means nothing is saved yet, so it saves the default of 0 and uses
        ' single-address mode. Any saved value other than "0" chooses field mode.
        If RegistryHelper.GetValue("LocateType") = "" Then
            RegistryHelper.SetValue("LocateType", 0)
            Option1.Checked = True
        Else
            If RegistryHelper.GetValue("LocateType") = "0" Then
                Option1.Checked = True
                Option2.Checked = False
            Else
                Option1.Checked = False
                Option2.Checked = True
            End If
        End If

        If RegistryHelper.GetValue("LocateOpt") = "" Then
            RegistryHelper.SetValue("LocateOpt", 0)
            cmbFindOption.SelectedIndex = 0
        Else
            ' The saved text is parsed through CSng and then CInt, so "3" selects index 3. The
            ' value has to be a valid index among the twelve find options.
            cmbFindOption.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("LocateOpt")))
        End If


        If RegistryHelper.GetValue("LocateAmb") = "" Then
            RegistryHelper.SetValue("LocateAmb", 0)
            Check1.Checked = False
        Else
            ' Only "1" turns the ambiguity flag on; any other saved value leaves it off.
            If RegistryHelper.GetValue("LocateAmb") = "1" Then
                Check1.Checked = True
            Else
                Check1.Checked = False
            End If
        End If

    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub InsertJALRARENLocateMP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click

    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' Enables only the inputs that belong to the chosen mode: the field group when Option2 is
    ''' checked, and the single address box with its label when it is not.
    ''' </summary>
    Private Sub Option2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option2.CheckedChanged
        If Option2.Checked Then
            GroupBox2.Enabled = True
            txtAddress1.Enabled = False
            Label2.Enabled = False

        Else
            GroupBox2.Enabled = False
            txtAddress1.Enabled = True
            Label2.Enabled = True

        End If
    End Sub
End Class
