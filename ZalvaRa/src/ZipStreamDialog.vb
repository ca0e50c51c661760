' Shows a dialog that lets the user pick a data feed and an ordered list of up to 100 fields, then
' checks where those fields can be written beside a run of index values in the active Excel sheet.
' Load calls BindDataFeeds, which has SetZipDataFeeds fill the feed dropdown according to the
' licence state in UDF and then restores the session's last feed and fields. Choosing a feed runs
' ddlDataFeeds_SelectedIndexChanged, which sets SelectedDataFeed and refills both field lists. The
' add, remove and move buttons edit the selected list. GetData_Click validates the start cell,
' finds where the index run ends, checks that the data area has room, and only when every check
' passes sets Cancelled to False and hides the form.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports AddinExpress.MSO
Imports System.Math
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.ZipStream.Utilities
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.Common

Public Class ZipStreamDialog

    ''' <summary>
    ''' Excel application handed in by the constructor; GetData_Click uses it for the version check,
    ''' address conversion and every cell read.
    ''' </summary>
    Private _objApp As Excel._Application

    ''' <summary>
    ''' One flag per demo notice, set the first time that notice is shown, so each notice appears at
    ''' most once for the life of this form instance.
    ''' </summary>
    Public DemoFlag1, DemoFlag2, DemoFlag3, DemoFlag4, DemoFlag5, DemoFlag6 As Boolean
    Public DemoFlag7, DemoFlag8, DemoFlag9, DemoFlag10, DemoFlag11, DemoFlag12 As Boolean
    Public DemoFlag13, DemoFlag14, DemoFlag15, DemoFlag16 As Boolean

    ''' <summary>
    ''' Session feed whose FeedName matches the dropdown choice once display names are mapped back;
    ''' Nothing when no session feed matches.
    ''' </summary>
    Private _dataFeed As DataFeed
    ''' <summary>
    ''' Stays True until GetData_Click passes every check, so closing or hiding the form by any
    ''' other path reports a cancelled request.
    ''' </summary>
    Private _cancelled As Boolean

    ''' <summary>
    ''' Written only by the feed change handler; the caller reads it after the dialog is hidden.
    ''' </summary>
    Property SelectedDataFeed() As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As DataFeed)
            _dataFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Set to True at the start of feed loading and of GetData_Click, and to False only at the end
    ''' of a fully validated GetData_Click.
    ''' </summary>
    Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Prefills the start-cell box with the reference passed by the caller; GetData_Click reads it
    ''' back from the box, so the user may change it first.
    ''' </summary>
    Sub New(ByVal objApp As Excel._Application, ByVal firstIndexLocation As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _objApp = objApp

        txtFirstIndexLocation.Text = firstIndexLocation

    End Sub

    ''' <summary>
    ''' DisplayMember must be set before any DataField is added so that the list shows each item's
    ''' FieldName rather than its type name.
    ''' </summary>
    Private Sub ZipStreamDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lstbSelectedFields.DisplayMember = "FieldName"

        BindDataFeeds()

    End Sub

    ''' <summary>
    ''' Fills the feed dropdown, then restores the feed and fields last held in UserSession, with
    ''' the wait cursor on for the duration.
    ''' </summary>
    Private Sub BindDataFeeds()

        Dim ActiveFeed As String

        Try
            ' The Finally restores the cursor even when loading fails, and the failure itself is
            ' reported to the user.
            Cursor = Cursors.WaitCursor

            ' Clearing first means a second call does not list any feed twice.
            ddlDataFeeds.Items.Clear()
            ddlDataFeeds.ValueMember = "FeedName"
            ddlDataFeeds.DisplayMember = "FeedName"

            ' Adds the feeds this licence allows and sets the dropdown text, which may already
            ' raise the change handler and fill the field lists.
            SetZipDataFeeds()


            'need to load previously selected datafeed selection
            lstbSelectedFields.Items.Clear()

            ' Without a saved feed, the dropdown keeps the default chosen by SetZipDataFeeds and
            ' the selected list stays empty.
            If UserSession.ActiveDataFeed Is Nothing = False Then

                ActiveFeed = UserSession.ActiveDataFeed.FeedName

                ' The session keeps the plain census feed names, while the dropdown shows them
                ' with " (2000)" appended, and the premium ZIP table as JALRARENZipCode;
                ' SelectedIndexChanged maps them back the other way.
                If ActiveFeed = "JALRARENCensus" Then ActiveFeed = "JALRARENCensus (2000)"
                ' The mapping runs before the assignment because a name not in the dropdown's
                ' items leaves the selection unchanged.
                If ActiveFeed = "JALRARENCensus2" Then ActiveFeed = "JALRARENCensus2 (2000)"
                If ActiveFeed = "JALRARENZipCodePremium" Then ActiveFeed = "JALRARENZipCode"

                ' Changing the selection raises SelectedIndexChanged, which clears the selected
                ' list and fills it with the feed's default fields.
                ddlDataFeeds.SelectedItem = ActiveFeed

                ' The saved fields are added after the change handler has run, so they end up
                ' after any default fields rather than being cleared by it.
                If UserSession.ActiveDataFeed.SelectedDataFields Is Nothing = False Then
                    For Each field In UserSession.ActiveDataFeed.SelectedDataFields
                        lstbSelectedFields.Items.Add(field)
                    Next
                End If

            End If

        Catch ex As Exception
            ' Any failure while loading is shown as a warning and the form stays open with
            ' whatever was listed before the error.
            MessageBox.Show("The data feeds could not be loaded. " & ex.Message, "Data Feeds", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Finally

            Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Returns False and warns when adding the highlighted fields would exceed 100 selected fields;
    ''' for example, with 95 already selected and 6 highlighted, 95 + 6 = 101 is refused.
    ''' </summary>
    Private Function ValidateAddField() As Boolean

        ' Highlighting more than 100 available fields is refused on its own, whatever the selected
        ' list holds.
        If Me.lstbAvailableFields.SelectedItems.Count > 100 Then
            MessageBox.Show("A maximum of 100 fields can be selected.  Please select up to 100 fields and try again.", "Field Limit Reached", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' A full list of 100 is refused even when nothing is highlighted, which is what stops
        ' AddBlank at the limit.
        If Me.lstbSelectedFields.Items.Count >= 100 Then
            MessageBox.Show("A maximum of 100 fields can be selected. You must remove items from the Selected Fields List before you can add any other fields.", "Field Limit Reached", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' The sum rule covers cases where neither count alone reaches the limit.
        If Me.lstbSelectedFields.Items.Count + Me.lstbAvailableFields.SelectedItems.Count > 100 Then
            MessageBox.Show("A maximum of 100 fields can be selected.  Your selection would add too many fields.  Please remove the necessary fields from your selection and try again.", "Field Limit Reached", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True

    End Function

    Private Function ValidateForm(ByVal Return_book As String, Return_sheet As String, ByVal Col_sel As Integer, ByVal Row_sel As Integer) As Boolean

        Cursor = Cursors.WaitCursor

        Cursor = Cursors.Default

        Return True


    End Function

    ''' <summary>
    ''' Chooses the feed names to offer from UDF's registration and feed-level values, always
    ''' listing the ZipCode entry and always ending with it as the dropdown text.
    ''' </summary>
    Private Sub SetZipDataFeeds()

        ' Resets the result flag so a dialog closed straight after loading counts as cancelled.
        Cancelled = True

        'Validate DataFeed option for available fields
        If UDF.IsRegistered Then
            ' Strings.Left(…, 20) makes any UserDataFeeds value that begins with "Premium ZipCode
            ' Data" qualify, while the Express and Population tiers must match exactly.
            If Strings.Left(UDF.UserDataFeeds, 20) = "Premium ZipCode Data" Or UDF.UserDataFeeds = "Premium Data Express" Or UDF.UserDataFeeds = "Premium Data Population" Then

                If UDF.HasPremiumDataTables Then

                    ddlDataFeeds.Items.Add("JALRARENZipCode")

                    ' The Express and Population tiers stop at the ZipCode entry; every other
                    ' qualifying tier also gets the area, state, county, city, CBSA and census
                    ' feeds.
                    If UDF.UserDataFeeds <> "Premium Data Express" And UDF.UserDataFeeds <> "Premium Data Population" Then 'Full Premium Version

                        ddlDataFeeds.Items.Add("JALRARENAreaCode")
                        ddlDataFeeds.Items.Add("JALRARENState")
                        ddlDataFeeds.Items.Add("JALRARENCounty")
                        ddlDataFeeds.Items.Add("JALRARENCity")
                        ddlDataFeeds.Items.Add("CDXCBSA")

                        ' The 2020 census entry is listed only when UserSession actually holds a
                        ' feed with that name; the older census entries are listed
                        ' unconditionally.
                        Dim dataFeed2020 As DataFeed = (From m As DataFeed In UserSession.DataFeeds Where m.FeedName = "JALRARENCensus2020").FirstOrDefault

                        If dataFeed2020 IsNot Nothing Then
                            ddlDataFeeds.Items.Add("JALRARENCensus2020")
                        End If

                        ddlDataFeeds.Items.Add("JALRARENCensus2010")
                        ddlDataFeeds.Items.Add("JALRARENCensus (2000)")
                        ddlDataFeeds.Items.Add("JALRARENCensus2 (2000)")

                    End If

                    ' Tract data is offered to any premium tier with premium tables, independent
                    ' of the Express or Population limit above.
                    If UDF.HasTractData Then
                        ddlDataFeeds.Items.Add("JALRARENTract")
                    End If

                    ' The ACS feeds are added only when UserDataFeeds equals "Premium ZipCode
                    ' Data" exactly, so longer values that passed the prefix test do not get them.
                    If UDF.UserDataFeeds = "Premium ZipCode Data" Or UDF.IsRegistered = False Then
                        'ACS
                        ddlDataFeeds.Items.Add("CDXACSCBSA")
                        ddlDataFeeds.Items.Add("CDXACSCounty")
                        ddlDataFeeds.Items.Add("CDXACSPlace")
                        ddlDataFeeds.Items.Add("CDXACSState")
                        ddlDataFeeds.Items.Add("CDXACSZCTA")

                    End If


                    ' Setting Text to a listed item selects it, which raises the change handler
                    ' for the ZipCode feed.
                    ddlDataFeeds.Text = "JALRARENZipCode"
                    ddlDataFeeds.Enabled = True
                Else
                    ' A qualifying tier without premium tables on hand gets the ZipCode feed only.
                    ddlDataFeeds.Items.Add("JALRARENZipCode")
                    ddlDataFeeds.Text = "JALRARENZipCode"
                    ddlDataFeeds.Enabled = True
                End If
            Else
                ' Registered users outside the premium tiers get the ZipCode feed only.
                ddlDataFeeds.Items.Add("JALRARENZipCode")
                ddlDataFeeds.Text = "JALRARENZipCode"
                ddlDataFeeds.Enabled = True
            End If
        Else
            ' Unregistered use: the ZipCode entry is always offered, and the full list is added
            ' only when premium tables are present.
            ddlDataFeeds.Items.Add("JALRARENZipCode") 'for DEMO

            If UDF.HasPremiumDataTables Then

                ddlDataFeeds.Items.Add("JALRARENZipCode")
                ddlDataFeeds.Items.Add("JALRARENAreaCode")
                ddlDataFeeds.Items.Add("JALRARENState")
                ddlDataFeeds.Items.Add("JALRARENCounty")
                ddlDataFeeds.Items.Add("JALRARENCity")
                ddlDataFeeds.Items.Add("CDXCBSA")

                Dim dataFeed2020 As DataFeed = (From m As DataFeed In UserSession.DataFeeds Where m.FeedName = "JALRARENCensus2020").FirstOrDefault

                If dataFeed2020 IsNot Nothing Then
                    ddlDataFeeds.Items.Add("JALRARENCensus2020")
                End If

                ddlDataFeeds.Items.Add("JALRARENCensus2010")
                ddlDataFeeds.Items.Add("JALRARENCensus (2000)")
                ddlDataFeeds.Items.Add("JALRARENCensus2 (2000)")

                If UDF.UserDataFeeds = "Premium ZipCode Data" Or UDF.IsRegistered = False Then
                    'ACS
                    ddlDataFeeds.Items.Add("CDXACSCBSA")
                    ddlDataFeeds.Items.Add("CDXACSCounty")
                    ddlDataFeeds.Items.Add("CDXACSPlace")
                    ddlDataFeeds.Items.Add("CDXACSState")
                    ddlDataFeeds.Items.Add("CDXACSZCTA")
                End If

                ddlDataFeeds.Enabled = True
            End If

            ' The ZipCode entry is the default for every unregistered case, with or without
            ' premium tables.
            ddlDataFeeds.Text = "JALRARENZipCode"
        End If


    End Sub

    ''' <summary>
    ''' Maps the chosen display name to a session feed name, stores that feed in SelectedDataFeed,
    ''' and rebuilds the available list and the default selected list from it.
    ''' </summary>
    Private Sub ddlDataFeeds_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlDataFeeds.SelectedIndexChanged

        Dim availFields(300) As DataField

        Try

            Cursor = Cursors.WaitCursor

            Dim DataFeed As String = ddlDataFeeds.SelectedItem
            ' Any entry whose first 15 characters match the ZipCode name is read from the premium
            ' ZIP feed when premium tables are present; the two census names lose their " (2000)"
            ' suffix.
            If Strings.Left(DataFeed, 15) = "JALRARENZipCode" And UDF.HasPremiumDataTables Then DataFeed = "JALRARENZipCodePremium"

            If DataFeed = "JALRARENCensus (2000)" Then DataFeed = "JALRARENCensus"
            If DataFeed = "JALRARENCensus2 (2000)" Then DataFeed = "JALRARENCensus2"

            ' FirstOrDefault gives Nothing when no session feed has this name; the following
            ' member access then throws, and the empty Catch leaves the lists as far as they were
            ' filled.
            SelectedDataFeed = (From m As DataFeed In UserSession.DataFeeds Where m.FeedName = DataFeed).FirstOrDefault

            lstbAvailableFields.DisplayMember = "FieldName"
            lstbAvailableFields.ValueMember = "FieldName"
            lstbAvailableFields.Items.Clear()

            ' The two map entries are pseudo-fields built by name only, offered for any ZipCode
            ' feed in addition to the feed's own fields.
            If Strings.Left(DataFeed, 15) = "JALRARENZipCode" Then
                lstbAvailableFields.Items.Add(New DataField("Map - Google"))
                lstbAvailableFields.Items.Add(New DataField("Map - MapQuest"))
            End If

            availFields = SelectedDataFeed.AvailableDataFields.ToArray

            ' Registered Basic users on the premium ZIP feed see a fixed set of nine fields
            ' instead of everything the feed offers.
            If DataFeed = "JALRARENZipCodePremium" And InStr(UDF.UserDataFeeds, "Basic") > 0 And UDF.IsRegistered Then
                lstbAvailableFields.Items.Add(New DataField("City"))
                lstbAvailableFields.Items.Add(New DataField("CityAliasName"))
                lstbAvailableFields.Items.Add(New DataField("CountyName"))
                lstbAvailableFields.Items.Add(New DataField("Latitude"))
                lstbAvailableFields.Items.Add(New DataField("Longitude"))
                lstbAvailableFields.Items.Add(New DataField("Region"))
                lstbAvailableFields.Items.Add(New DataField("State"))
                lstbAvailableFields.Items.Add(New DataField("StateFullName"))
                lstbAvailableFields.Items.Add(New DataField("ZipCode"))
            ElseIf InStr(UDF.UserDataFeeds, "Population") <> 0 Then
                lstbAvailableFields.Items.Add(New DataField("City"))
                lstbAvailableFields.Items.Add(New DataField("CityAliasName"))
                lstbAvailableFields.Items.Add(New DataField("CountyName"))
                lstbAvailableFields.Items.Add(New DataField("Latitude"))
                lstbAvailableFields.Items.Add(New DataField("Longitude"))
                lstbAvailableFields.Items.Add(New DataField("Region"))
                lstbAvailableFields.Items.Add(New DataField("State"))
                lstbAvailableFields.Items.Add(New DataField("StateFullName"))
                lstbAvailableFields.Items.Add(New DataField("ZipCode"))
                lstbAvailableFields.Items.Add(New DataField("Population"))
                lstbAvailableFields.Items.Add(New DataField("PopulationEstimate"))
            Else
                ' Otherwise each available field is copied into a new DataField built from its
                ' name only.
                For Each field In availFields
                    lstbAvailableFields.Items.Add(New DataField(field.FieldName))
                Next
            End If

            ' Sorting is turned on after filling, so the map entries and fixed fields are ordered
            ' alphabetically with the rest.
            lstbAvailableFields.Sorted = True
            lstbAvailableFields.SelectedIndex = -1

            ' Picking a feed replaces the whole selected list with that feed's defaults,
            ' discarding the earlier choices.
            lstbSelectedFields.Items.Clear()

            If SelectedDataFeed.DefaultDataFields IsNot Nothing Then

                For Each field In SelectedDataFeed.DefaultDataFields
                    lstbSelectedFields.Items.Add(New DataField(field.FieldName))
                Next
            End If

            ' Demo notices apply only to unregistered "Basic ZipCode Data" use and only while the
            ' form is visible.
            If UDF.IsRegistered = False And UDF.UserDataFeeds = "Basic ZipCode Data" And Me.Visible = True Then

                Select Case DataFeed
                    Case "JALRARENZipCode"
                        ' Each case shows its message only when its flag is still False, then sets
                        ' the flag, so switching back to a feed does not repeat the notice.
                        If DemoFlag1 = False Then
                            MsgBox("The demo includes complete city and state data for all zip codes but only supplies demographic data for zip codes 90210, 90272, 06830 and 78746. ")
                        End If
                        DemoFlag1 = True
                    Case "JALRARENAreaCode"
                        If DemoFlag2 = False Then
                            MsgBox("The demo only includes data for area codes 203, 310 and 512.")
                        End If
                        DemoFlag2 = True
                    Case "JALRARENState"
                        If DemoFlag3 = False Then
                            MsgBox("The demo only includes data for NJ and MA.")
                        End If
                        DemoFlag3 = True
                    Case "CDXCBSA"
                        If DemoFlag4 = False Then
                            MsgBox("The demo only includes data for CBSA numbers 12420, 14860, and 31100.")
                        End If
                        DemoFlag4 = True
                    Case "JALRARENCounty"
                        If DemoFlag5 = False Then
                            MsgBox("The demo only includes data for the counties Los Angeles|CA, Travis|TX and Fairfield|CT.")
                        End If
                        DemoFlag5 = True
                    Case "JALRARENCity"
                        If DemoFlag6 = False Then
                            MsgBox("The demo only includes data for the cities Beverly Hills|CA, Pacific Grove|CA, Austin|TX and Greenwich|CT.")
                        End If
                        DemoFlag6 = True
                    Case "JALRARENCensus"
                        If DemoFlag7 = False Then
                            MsgBox("The demo only includes complete census data for zip codes 90210, 90272, 06830 and 78746.")
                        End If
                        DemoFlag7 = True
                    Case "JALRARENCensus2"
                        If DemoFlag8 = False Then
                            MsgBox("The demo only includes complete census data for zip codes 90210, 90272, 06830 and 78746.")
                        End If
                        DemoFlag8 = True
                    Case "CDXACSCBSA"
                        If DemoFlag9 = False Then
                            MsgBox("The demo only includes data for CBSA numbers 12420, 14860, and 31080.")
                        End If
                        DemoFlag9 = True
                    Case "CDXACSPlace"
                        If DemoFlag11 = False Then
                            MsgBox("The demo only includes data for the cities Beverly Hills|CA, Austin|TX and Bridgeport|CT.")
                        End If
                        DemoFlag11 = True
                    Case "CDXACSState"
                        If DemoFlag12 = False Then
                            MsgBox("The demo only includes data for NJ and MA.")
                        End If
                        DemoFlag12 = True
                    Case "JALRARENCensus2010"
                        If DemoFlag13 = False Then
                            MsgBox("The demo only includes complete census data for zip codes 90210, 90272, 06830 and 78746.")
                        End If
                        DemoFlag13 = True
                    Case "JALRARENTract"
                        If DemoFlag14 = False Then
                            MsgBox("The demo only includes complete tract data for 34027045701, 06037700801, 36061002100.")
                        End If
                        DemoFlag14 = True
                    Case "CDXACSZCTA"
                        If DemoFlag15 = False Then
                            MsgBox("The demo only supplies data for zip codes 90210, 90272, 06830 and 78746. ")
                        End If
                        DemoFlag15 = True
                    Case "JALRARENCensus2020"
                        If DemoFlag16 = False Then
                            MsgBox("The demo only includes complete census data for zip codes 90210, 90272, 06830 and 78746.")
                        End If
                        DemoFlag16 = True
                End Select

            End If


        Catch ex As Exception

        Finally
            ' Runs on success and after a swallowed exception alike, so the wait cursor never
            ' stays on.
            Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Appends the highlighted available fields, in list order, to the end of the selected list
    ''' after the 100-field checks pass.
    ''' </summary>
    Private Sub Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Add.Click

        Dim DataField As DataField

        'Return true if all validations pass
        If ValidateAddField() = False Then Exit Sub
        ' With nothing highlighted there is nothing to add; this check follows the limit checks,
        ' so a full list still warns.
        If lstbAvailableFields.SelectedItems.Count = 0 Then Exit Sub

        'Add item to the list
        For i As Integer = 0 To lstbAvailableFields.SelectedItems.Count - 1
            ' The same DataField object is put in both lists, and nothing stops a field already
            ' selected from being added again.
            DataField = CType(lstbAvailableFields.SelectedItems(i), DataField)
            lstbSelectedFields.Items.Add(DataField)
        Next

        'Deselect items in the first list
        lstbAvailableFields.SelectedItems.Clear()

    End Sub

    ''' <summary>
    ''' Appends every available field, whether highlighted or not, to the selected list.
    ''' </summary>
    Private Sub AddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAll.Click

        Dim DataField As DataField

        'Return true if all validations pass
        If ValidateAddField() = False Then Exit Sub
        ' ValidateAddField counts only the highlighted fields, so this second check is needed for
        ' the whole list; for example, 60 selected plus 45 available = 105 is refused.
        If Me.lstbSelectedFields.Items.Count + Me.lstbAvailableFields.Items.Count > 100 Then
            MessageBox.Show("A maximum of 100 fields can be selected.  Your selection would add too many fields.  Please remove the necessary fields from your selection and try again.", "Field Limit Reached", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'Add item to the list
        For i As Integer = 0 To lstbAvailableFields.Items.Count - 1
            DataField = CType(lstbAvailableFields.Items(i), DataField)
            lstbSelectedFields.Items.Add(DataField)
        Next

        'Deselect items in the first list
        lstbAvailableFields.SelectedItems.Clear()

    End Sub

    ''' <summary>
    ''' Appends a "- - -" placeholder field, which counts toward the 100-field limit like any other
    ''' field.
    ''' </summary>
    Private Sub AddBlank_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBlank.Click

        If ValidateAddField() = False Then Exit Sub

        'Add item to the list
        lstbSelectedFields.Items.Add(New DataField("- - -"))

        'Deselect items in the first list
        lstbAvailableFields.SelectedItems.Clear()

    End Sub

    ''' <summary>
    ''' Removes every highlighted field from the selected list; the available list is not touched.
    ''' </summary>
    Private Sub Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Remove.Click

        If lstbSelectedFields.SelectedItems.Count = 0 Then Exit Sub

        ' Walking from the end keeps the indexes still to be visited valid: removing item 2 of 5
        ' shifts only items 3 and 4, which have already been visited.
        For i As Integer = lstbSelectedFields.Items.Count - 1 To 0 Step -1
            If lstbSelectedFields.GetSelected(i) Then
                lstbSelectedFields.Items.RemoveAt(i)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Empties the selected list one item at a time.
    ''' </summary>
    Private Sub RemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAll.Click

        For i As Integer = 0 To lstbSelectedFields.Items.Count - 1
            ' The count is taken once when the loop starts, and each pass removes the current
            ' first item, so N passes remove all N items.
            lstbSelectedFields.Items.Remove(lstbSelectedFields.Items(0))
        Next

    End Sub

    ''' <summary>
    ''' Moves the single selected field up one place; with none or several selected it does nothing.
    ''' </summary>
    Private Sub MoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUp.Click

        '----------------------------------------------------------------
        'reorders items in the list
        '----------------------------------------------------------------

        Dim sourceIndex As Short
        Dim FieldName As DataField

        ' Exactly one selection is required because the indexes below are worked out from
        ' SelectedIndex alone.
        If lstbSelectedFields.SelectedItems.Count <= 0 Or lstbSelectedFields.SelectedItems.Count > 1 Then Exit Sub

        Try
            ' A copy is inserted one place higher, which pushes the original down one place, so it
            ' is then removed from sourceIndex + 1; for example, selecting index 3 inserts at 2
            ' and removes at 4. For the first item the insert at -1 throws and the Catch leaves
            ' the list unchanged.
            sourceIndex = CShort(lstbSelectedFields.SelectedIndex)

            'save the item

            FieldName = CType(lstbSelectedFields.SelectedItem, DataField)

            'add the item up one level
            lstbSelectedFields.Items.Insert(sourceIndex - 1, New DataField(FieldName.FieldName))

            'remove the original item
            lstbSelectedFields.Items.RemoveAt(sourceIndex + 1)

            'reselect the item
            lstbSelectedFields.SetSelected(sourceIndex - 1, True)

        Catch ex As Exception
            'integrity error, let's just quit

        End Try

    End Sub

    ''' <summary>
    ''' Moves the single selected field down one place; the last item stays where it is.
    ''' </summary>
    Private Sub MoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDown.Click

        '----------------------------------------------------------------
        'reorders items in the list
        '----------------------------------------------------------------

        Dim sourceIndex As Short
        Dim fieldName As DataField

        If lstbSelectedFields.SelectedItems.Count <= 0 Or lstbSelectedFields.SelectedItems.Count > 1 Then Exit Sub

        Try
            sourceIndex = CShort(lstbSelectedFields.SelectedIndex)

            ' Without this check the insert after the last item would fail.
            If sourceIndex = lstbSelectedFields.Items.Count - 1 Then Exit Sub 'is at the end already

            'save the item
            fieldName = CType(lstbSelectedFields.Items(lstbSelectedFields.SelectedIndex), DataField)

            'remove the original item
            lstbSelectedFields.Items.RemoveAt(sourceIndex)

            'add the item down one level
            lstbSelectedFields.Items.Insert(sourceIndex + 1, New DataField(fieldName.FieldName))

            'reselect the item
            lstbSelectedFields.SetSelected(sourceIndex + 1, True)

            ' The inserted item is a copy built from the name, so the original DataField object is
            ' put back in its place, followed by reselecting that slot; for example, moving index
            ' 2 of 5 removes it, inserts at 3, and then restores the original object at 3.
            lstbSelectedFields.Items(lstbSelectedFields.SelectedIndex) = fieldName
            lstbSelectedFields.SetSelected(sourceIndex + 1, True)

        Catch ex As Exception
            'integrity error, let's just quit

        End Try

    End Sub

    ''' <summary>
    ''' Opens the settings dialog modally; the Using block disposes it when it closes.
    ''' </summary>
    Private Sub Settings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Settings.Click

        Using objSettings As New Settings

            objSettings.ShowDialog()
        End Using

    End Sub

    ''' <summary>
    ''' Marks the request as cancelled and closes the form, unlike the other exit paths, which only
    ''' hide it.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click

        Cancelled = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Validates the start cell, finds the end of the index run, checks that the data area fits and
    ''' is free, confirms large requests and merged cells, then sets Cancelled to False and hides
    ''' the form; every failure jumps to Exit_Label with Cancelled still True.
    ''' </summary>
    Private Sub GetData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetData.Click

        Dim firstIndexLocationRow As Integer
        Dim lastIndexLocationRow As Integer
        Dim firstIndexLocationColumn As Integer
        Dim lastIndexLocationColumn As Integer

        Dim firstIndexLocationColumnStr As String = ""

        Dim first_index_ref As String = ""
        Dim first_index_address As String = ""

        ' Version is a string such as "16.0"; under a comma decimal separator the dot becomes a
        ' comma so that CDbl can parse it in that locale.
        Dim excelVersion = _objApp.Version
        Dim localeCultureSetting As Boolean = Common.DecimalSeparator() = ","
        If localeCultureSetting Then
            excelVersion = Replace(excelVersion, ".", ",")
        End If

        Cancelled = True

        Dim maxRow As Long
        Dim maxColumn As Long

        ' Version 12 and later use the 1048576 x 16384 grid, older versions the 65536 x 256 grid;
        ' these limits bound the scans and the room checks below.
        If CDbl(excelVersion) >= 12 Then
            maxRow = 1048576
            maxColumn = 16384
        Else
            maxRow = 65536
            maxColumn = 256
        End If

        ' A blank feed or a blank start cell stops the request, and focus goes to the field that
        ' needs input.
        If ddlDataFeeds.Text = "" Then
            MessageBox.Show("Please select a data feed to continue.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ddlDataFeeds.Focus()
            GoTo Exit_Label
        ElseIf Trim(txtFirstIndexLocation.Text) = "" Then
            MessageBox.Show("You must specify the cell location of the first index.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtFirstIndexLocation.Focus()
            txtFirstIndexLocation.SelectionStart = 0
            txtFirstIndexLocation.SelectionLength = 1000
            GoTo Exit_Label
        Else
            If (Trim(txtFirstIndexLocation.Text) <> "") Then
                ' Upper-casing lets lower-case input such as "a1" or "r2c3" match the "R"/"C"
                ' tests below.
                first_index_ref = UCase(Trim(txtFirstIndexLocation.Text))
                Try
                    With _objApp
                        If Mid(first_index_ref, 1, 1) = "R" Then
                            ' Text starting with R is treated as R1C1 when a C appears anywhere
                            ' from the third to the tenth character; for example, "R10C3" has C at
                            ' position 4 and is converted, while "R5" has no C and is read as an
                            ' A1 cell in column R.
                            If Mid(first_index_ref, 3, 1) = "C" Or Mid(first_index_ref, 4, 1) = "C" Or Mid(first_index_ref, 5, 1) = "C" Or Mid(first_index_ref, 6, 1) = "C" Or Mid(first_index_ref, 7, 1) = "C" Or Mid(first_index_ref, 8, 1) = "C" Or Mid(first_index_ref, 9, 1) = "C" Or Mid(first_index_ref, 10, 1) = "C" Then
                                ' ConvertFormula turns the R1C1 reference into A1 style; Range
                                ' then validates it and returns the address in A1 style.
                                first_index_address = _objApp.ConvertFormula(first_index_ref, CType(2, Excel.XlReferenceStyle), 1)
                                first_index_address = _objApp.Range(first_index_address).Address(, , Excel.XlReferenceStyle.xlA1)
                            Else
                                ' Range throws on text it cannot read as a reference, which lands
                                ' in the Catch below.
                                first_index_address = _objApp.Range(first_index_ref).Address(, , Excel.XlReferenceStyle.xlA1)
                            End If
                        Else
                            first_index_address = _objApp.Range(first_index_ref).Address(, , Excel.XlReferenceStyle.xlA1)
                        End If
                    End With

                Catch ex As Exception
                    ' Any failure in the conversion is reported as an invalid reference, with the
                    ' text selected so that it can be retyped.
                    MessageBox.Show("You must specify a valid cell location of the first index. (Example notation: A1, $A$1, R1C1, R[1]C[1])", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtFirstIndexLocation.Focus()
                    txtFirstIndexLocation.SelectionStart = 0
                    txtFirstIndexLocation.SelectionLength = 1000
                    GoTo Exit_Label

                End Try
            End If

        End If

        ' Names are taken from the active workbook and sheet, so the start cell is read on
        ' whichever sheet is active when the button is pressed.
        Dim mybook As String = _objApp.ActiveWorkbook.Name  'define active book and sheet
        Dim mysheet As String = _objApp.ActiveSheet.Name

        ' Resolved against the active sheet; only its row and column numbers are used from here
        ' on.
        Dim first_index_var = _objApp.Range(first_index_address)

        firstIndexLocationRow = first_index_var.row
        firstIndexLocationColumn = first_index_var.Column

        ' A1 is selected first and then the start cell, so the start cell ends up as the selection
        ' when the checks below run.
        With _objApp.Workbooks(mybook).Worksheets(mysheet)
            .Range("A1").Select()
        End With

        _objApp.Workbooks(mybook).Worksheets(mysheet).Cells(firstIndexLocationRow, firstIndexLocationColumn).Select()

        With _objApp.Workbooks(mybook).Worksheets(mysheet)
            ' Trim of an empty cell's value yields "", so both blank and whitespace-only cells
            ' count as empty.
            If Trim(.Cells(firstIndexLocationRow, firstIndexLocationColumn).Value) = "" Then
                MessageBox.Show("The specified location is empty.  Please select the cell location that contains the first index.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtFirstIndexLocation.Focus()
                txtFirstIndexLocation.SelectionStart = 0
                txtFirstIndexLocation.SelectionLength = 1000
                GoTo Exit_Label
            End If
            ' With no fields selected there is nothing to write, so focus moves to the available
            ' list.
            If lstbSelectedFields.Items.Count = 0 Then
                'is there are no data fields to be filled in then exit sub
                MessageBox.Show("You must choose at least one data field.", "Data Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                lstbAvailableFields.Focus()
                GoTo Exit_Label
            End If
            If ValidateForm(mybook, mysheet, firstIndexLocationColumn, firstIndexLocationRow) = False Then Exit Sub

            'Trap for protected worksheets
            Try
                ' Unprotect is tried with an empty password; a sheet protected with a real
                ' password throws, and the user is asked to unprotect it first.
                If .ProtectContents = True Then .Unprotect("")
            Catch ex As Exception
                MessageBox.Show("The worksheet is password protected.  Please un-protect and select ZalvaRa again.", "Worksheet Protected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Hide()
                GoTo Exit_Label
            End Try

            'Get the first index location
            first_index_ref = UCase(Trim(txtFirstIndexLocation.Text))
            ' The address is worked out again through Common.RefAddress_chk rather than reusing
            ' the result from the conversion above.
            first_index_address = Common.RefAddress_chk(_objApp, first_index_ref)
            Dim first_index_for_rng = _objApp.Range(first_index_address)
            firstIndexLocationRow = first_index_for_rng.row
            firstIndexLocationColumn = first_index_for_rng.Column

            'Get last location
            'loop until we find the last location
            If UserSession.IndexList = UserSession.IndexType.Columns Then
                For i = 1 To CInt(maxRow)
                    ' Reaching one past the last row means every cell down to the edge held a
                    ' value, so the last index is the last row of the sheet.
                    If firstIndexLocationRow + i = maxRow + 1 Then
                        lastIndexLocationRow = CInt(maxRow)
                        Exit For
                    End If

                    ' For example, with values in rows 5 to 9 and row 10 blank, i = 5 hits the
                    ' blank and the last index row is 5 + 5 - 1 = 9.
                    If Trim(.Cells(firstIndexLocationRow + i, firstIndexLocationColumn).Value) = "" Then
                        lastIndexLocationRow = firstIndexLocationRow + i - 1
                        Exit For
                    End If
                Next
            Else
                For i = 1 To CInt(maxColumn)
                    If firstIndexLocationColumn + i = maxColumn + 1 Then
                        lastIndexLocationColumn = CInt(maxColumn)
                        Exit For
                    End If

                    If Trim(.Cells(firstIndexLocationRow, firstIndexLocationColumn + i).Value) = "" Then
                        lastIndexLocationColumn = firstIndexLocationColumn + i - 1
                        Exit For
                    End If
                Next
            End If

            Dim numOfItemsReq As Integer

            'Check to see how many index values are being requested
            If UserSession.IndexList = UserSession.IndexType.Columns Then
                ' Counts are inclusive: rows 5 to 9 give 9 - 5 + 1 = 5 requests.
                numOfItemsReq = lastIndexLocationRow - firstIndexLocationRow + 1
            Else
                numOfItemsReq = lastIndexLocationColumn - firstIndexLocationColumn + 1
            End If

            ' More than 300 indexes need an explicit OK; any other answer cancels and hides the
            ' form.
            If numOfItemsReq > 300 Then
                If MessageBox.Show("Requests for " & numOfItemsReq & " indices will be obtained. This may take a long time to process. Press OK to proceed or cancel to quit.", "Alert", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) <> DialogResult.OK Then
                    Cancelled = True
                    Me.Hide()
                    GoTo Exit_Label
                End If
            End If

            'quantify the data range for the data fields
            Dim firstDataFieldLocationRow As Integer
            Dim lastDataFieldLocationRow As Integer
            Dim firstDataFieldLocationColumn As Integer
            Dim lastDataFieldLocationColumn As Integer

            ' In columns mode the data sits beside the index, one column per selected field,
            ' across the same rows as the index.
            If UserSession.IndexList = UserSession.IndexType.Columns Then

                firstDataFieldLocationRow = firstIndexLocationRow
                lastDataFieldLocationRow = lastIndexLocationRow

                lastDataFieldLocationColumn = lstbSelectedFields.Items.Count
                firstDataFieldLocationColumn = firstIndexLocationColumn + 1

                ' For example, an index in column C (3) with 4 fields gives data columns 4 to 3 +
                ' 4 = 7, that is D to G.
                lastDataFieldLocationColumn = firstIndexLocationColumn + lastDataFieldLocationColumn

                ' Refused when the last data column would fall past the sheet's last column.
                If lastDataFieldLocationColumn > maxColumn Then
                    MessageBox.Show("There is no room to place the data to the right of the index list.  Please move the index list and try again.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Hide()
                    GoTo Exit_Label
                End If

                ' In Nearest mode the whole planned data block must be empty; the first cell
                ' holding any value stops the request.
                If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
                    If lastDataFieldLocationColumn > maxColumn Then
                        MessageBox.Show("There is no room to place the data in a range that does not already contain data.  Please clear data from your worksheet and try again.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Hide()
                        GoTo Exit_Label
                    End If

                    Dim row_count As Integer = firstIndexLocationRow
                    ' Each data column is scanned over the index rows, so one filled cell anywhere
                    ' in the block is enough to refuse.
                    For i = firstDataFieldLocationColumn To lastDataFieldLocationColumn
                        For j = row_count To lastDataFieldLocationRow
                            If .Cells(j, i).Value Is Nothing = False Then
                                lastDataFieldLocationColumn = lastDataFieldLocationColumn + (j - firstDataFieldLocationColumn) + 1 'reset the last column
                                firstDataFieldLocationColumn = j + 1 'reset the first column
                                MessageBox.Show("There is no room to place the data in a range that does not already contain data.  Please clear data from your worksheet and try again.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Me.Hide()
                                GoTo Exit_Label
                            End If
                        Next
                    Next
                End If

            Else

                ' In rows mode the data sits below the index, one row per selected field, across
                ' the index's columns.
                lastDataFieldLocationColumn = lastIndexLocationColumn

                lastDataFieldLocationRow = lstbSelectedFields.Items.Count
                firstDataFieldLocationRow = firstIndexLocationRow + 1

                ' For example, an index in row 2 with 3 fields gives data rows 3 to 2 + 3 = 5.
                lastDataFieldLocationRow = firstIndexLocationRow + lastDataFieldLocationRow

                ' Refused when the last data row would fall past the sheet's last row.
                If lastDataFieldLocationRow > maxRow Then
                    MessageBox.Show("There is no room to place the data below the index list.  Please move the index list and try again.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Hide()
                    GoTo Exit_Label
                End If

                ' Nearest mode in rows mode: any non-empty cell in the planned rows across the
                ' index columns stops the request.
                If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
                    If lastDataFieldLocationRow > maxRow Then
                        MessageBox.Show("There is no room to place the data in a range that does not already contain data.  Please clear data from your worksheet and try again.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Hide()
                        GoTo Exit_Label
                    End If

                    Dim column_count As Integer = firstIndexLocationColumn
                    For i = firstDataFieldLocationRow To lastDataFieldLocationRow
                        For j = column_count To lastDataFieldLocationColumn
                            If .Cells(i, j).Value Is Nothing = False Then
                                lastDataFieldLocationRow = lastDataFieldLocationRow + (i - firstDataFieldLocationRow) + 1 'reset the last row
                                firstDataFieldLocationRow = i + 1 'reset the first row
                                MessageBox.Show("There is no room to place the data in a range that does not already contain data.  Please clear data from your worksheet and try again.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Me.Hide()
                                GoTo Exit_Label
                            End If
                        Next
                    Next

                End If
            End If
            Dim index_alert As Integer = 0

            ' Walks the data area looking for merged cells; each one found asks for OK, and Cancel
            ' stops the request with Cancelled still True.
            For i = firstDataFieldLocationRow To lastDataFieldLocationRow 'we need to loop though each item
                For j = firstDataFieldLocationColumn To lastDataFieldLocationColumn  'loop through each excel column the number of fields requested

                    'check for merged cells
                    If UserSession.IndexList = UserSession.IndexType.Rows Then
                        If .Cells(i, j + 1).MergeCells = True Then
                            index_alert = 1
                            If MessageBox.Show("Merged cells will be unmerged in the data area.  This may change the appearance of your worksheet. (Note: The Undo command will NOT re-merge cells.) Press OK to proceed or cancel to quit.", "Merged Cells", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) <> DialogResult.OK Then
                                Me.Hide()
                                GoTo Exit_Label
                            End If
                        End If
                    Else
                        If .Cells(i + 1, j).MergeCells = True Then
                            index_alert = 1
                            If MessageBox.Show("Merged cells will be unmerged in the data area.  This may change the appearance of your worksheet. (Note: The Undo command will NOT re-merge cells.) Press OK to proceed or cancel to quit.", "Merged Cells", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) <> DialogResult.OK Then
                                Me.Hide()
                                GoTo Exit_Label
                            End If
                        End If
                    End If

                Next j
            Next i

            ' Only this path reports success; the form is hidden rather than closed, so the caller
            ' can still read Cancelled and SelectedDataFeed.
            Cancelled = False
            Me.Hide()

        End With

' Every early exit lands here with Cancelled still True.
Exit_Label:

    End Sub

End Class
