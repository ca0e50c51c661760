Imports System.IO
Imports JALRAREN.Data.Entities.ZipStream
Imports ZalvaRa

''' <summary>
''' The data jobs: the main data dialog (values and formulas), Repeat Last Query, the City, County
''' and keyed-feed dialogs, the lookup functions' tier rules, Settings, Diagnostics and the
''' out-of-date data warning. Each test works in its own columns of the shared sheet.
''' </summary>
<Collection("Excel")>
Public Class DataTests
    ''' <summary>
    ''' The shared fixture. Tests keep to separate cells because the sheet is not reset between
    ''' them.
    ''' </summary>
    Private ReadOnly Session As ExcelSession

    Public Sub New(session As ExcelSession)
        Me.Session = session
    End Sub

    <Fact>
    Public Sub TheMainDialogWritesValuesOrFormulasBesideTheZips()
        ' KeptChoices captures the session's request settings and Repeat control state here and
        ' puts them back at End Using, whatever the asserts do.
        Using New KeptChoices(Session)
            ChooseSettings(values:=True, headings:=False)
            Session.Enter("T200", "90210")
            Session.Enter("T201", "99999")
            ' The list starts at T200, so the fields fill the next free columns: City in U,
            ' Population in V.
            RunMainDialog("T200", "City", "Population")
            Assert.Equal("Beverly Hills", Session.Sheet.Range("U200").Text)
            Assert.Equal("21741", Session.Sheet.Range("V200").Text)
            ' 99999 is not in the sample data. In values mode the cell shows N/A.
            Assert.Equal("N/A", Session.Sheet.Range("U201").Text)

            ' Formulas with headings: each heading goes in the row above the first index, here row
            ' 199.
            ChooseSettings(values:=False, headings:=True)
            Session.Enter("Z200", "90210")
            Session.Enter("Z201", "99999")
            RunMainDialog("Z200", "City", "Population")
            Assert.Equal("City", Session.Sheet.Range("AA199").Text)
            ' In formula mode each cell holds a lookup that refers to its index cell and quotes
            ' the field name.
            Assert.Equal("=JALRARENZipCode(Z200,""City"")", Session.Sheet.Range("AA200").Formula)
            Assert.Equal("Beverly Hills", Session.Sheet.Range("AA200").Text)
            Assert.Equal("ZipCode Not Found", Session.Sheet.Range("AA201").Text)
            ' Population for the unknown ZIP shows the demo text, while City for it shows the
            ' not-found text.
            Assert.Equal("Not Available in Demo", Session.Sheet.Range("AB201").Text)
            ' A zero where a heading would go is data too: the block moves past it.
            Session.Enter("AX301", "90210")
            ' With headings on, a list starting in row 301 puts its headings in row 300, where
            ' AY300 holds a zero.
            Session.Enter("AY300", "0")
            RunMainDialog("AX301", "City")
            ' The zero survives and the block starts one column further right, so City lands in
            ' AZ.
            Assert.Equal("0", Session.Sheet.Range("AY300").Text)
            Assert.Equal("City", Session.Sheet.Range("AZ300").Text)
            ' A value already in the data area stops the request, and nothing is written over it;
            ' a value above the list's rows doesn't.
            Session.Enter("AT300", "90210")
            Session.Enter("AU300", "kept")
            RunMainDialog("AT300", "City")
            Assert.Equal("kept", Session.Sheet.Range("AU300").Text)
            ' The next column stays empty too, so the request stopped rather than moving past the
            ' value.
            Assert.Equal("", Session.Sheet.Range("AV300").Text)
            ' This list uses rows 309 and 310 (heading plus one ZIP). The value in AU300 lies
            ' above it, so the request goes ahead.
            Session.Enter("AT310", "90210")
            RunMainDialog("AT310", "City")
            Assert.Equal("Beverly Hills", Session.Sheet.Range("AU310").Text)
        End Using
    End Sub

    <Fact>
    Public Sub RepeatLastQueryFetchesTheSameFieldsForANewList()
        Using New KeptChoices(Session)
            ChooseSettings(values:=True, headings:=False)
            Session.Enter("AE200", "90210")
            ' "- - -" adds a blank column, so the layout is City in AF, blank in AG, Population in
            ' AH. Repeat must keep it.
            RunMainDialog("AE200", "City", "- - -", "Population")
            Session.Enter("AE210", "78746")
            Session.Enter("AE211", "90272")
            ' Repeat Last Query works from the selected cell, the first of the new two-ZIP list.
            Session.Sheet.Range("AE210").Select()
            ' The answer does nothing. Any form still visible a tick later is closed by
            ' WithDialogs.
            WithDialogs(Sub() Assert.True(Session.Addin.ClickControl("rbtnRepeatLastQuery")), Sub(f) Return)
            Assert.Equal("Austin", Session.Sheet.Range("AF210").Text)
            Assert.Equal("Pacific Palisades", Session.Sheet.Range("AF211").Text)
            ' Population lands in AH, which shows the blank AG column was repeated too.
            Assert.Equal("22986", Session.Sheet.Range("AH211").Text)
            ' A zero beside the list is data too: the fields move past it.
            Session.Enter("AE220", "78746")
            ' AF220 is where City would go. The zero there must push the fields one column right.
            Session.Enter("AF220", "0")
            Session.Sheet.Range("AE220").Select()
            WithDialogs(Sub() Assert.True(Session.Addin.ClickControl("rbtnRepeatLastQuery")), Sub(f) Return)
            Assert.Equal("0", Session.Sheet.Range("AF220").Text)
            Assert.Equal("Austin", Session.Sheet.Range("AG220").Text)
        End Using
    End Sub

    <Fact>
    Public Sub TheCityCountyAndKeyedDialogsWriteTheirFormulas()
        Session.Enter("AK300", "90210")
        Session.Enter("AL300", "Austin")
        Session.Enter("AM300", "TX")

        ' Each dialog writes into the selected cell, so the target is selected before the dialog
        ' opens.
        Session.Sheet.Range("AN300").Select()
        Using city As New InsertCityData(Session.App, "JALRARENCity")
            city.Show()
            ' Cell addresses typed in the boxes become references in the formula. The county box's
            ' literal is quoted instead.
            city.txtCity.Text = "AL300"
            city.txtState.Text = "AM300"
            city.CFListBox.SelectedItem = "Population"
            city.btnOK.PerformClick()
        End Using
        Assert.Equal("=JALRARENCity(AL300,""Population"",AM300)", Session.Sheet.Range("AN300").Formula)
        ' The value is checked as well, so the formula must also calculate against the sample
        ' data.
        Assert.Equal(961855.0, Session.Sheet.Range("AN300").Value)

        Session.Sheet.Range("AN301").Select()
        Using county As New InsertCountyData(Session.App, "JALRARENCounty")
            county.Show()
            county.txtCounty.Text = "Travis|TX"
            county.CFListBox.SelectedItem = "CountySeat"
            county.btnOK.PerformClick()
        End Using
        Assert.Equal("=JALRARENCounty(""Travis|TX"",""CountySeat"")", Session.Sheet.Range("AN301").Formula)
        Assert.Equal("Austin", Session.Sheet.Range("AN301").Value)

        Session.Sheet.Range("AN302").Select()
        Using zip As New InsertCFData(Session.App, "JALRARENZipCodePremium")
            zip.Show()
            zip.txtKey.Text = "AK300"
            zip.CFListBox.SelectedItem = "City"
            zip.btnOK.PerformClick()
        End Using
        ' The premium ZIP dialog writes the plain ZIP function name.
        Assert.Equal("=JALRARENZipCode(AK300,""City"")", Session.Sheet.Range("AN302").Formula)
        Assert.Equal("Beverly Hills", Session.Sheet.Range("AN302").Value)
    End Sub

    <Fact>
    Public Sub TheLookupFunctionsKeepTheirTierRules()
        ' The demo tier gives every ZIP its place fields but other fields only for the demo ZIPs.
        Assert.Equal("Premium ZipCode Demo", UDF.DataProvided)
        ' 78701 isn't a demo ZIP, so Population is refused for it.
        Assert.Equal("Not Available in Demo", Session.Enter("AR400", "=JALRARENZipCode(""78701"",""Population"")"))
        ' State lookups keep the same tier: NJ's capital is served, CA's is not.
        Assert.Equal("Not Available in Demo", Session.Enter("AR401", "=JALRARENState(""CA"",""Capital"")"))
        Assert.Equal("Trenton", Session.Enter("AR402", "=JALRARENState(""NJ"",""Capital"")"))
        ' A field the table lacks, and an empty key.
        Assert.Equal("ZipCode Not Found", Session.Enter("AR403", "=JALRARENZipCode(""90210"",""NoSuchField"")"))
        Assert.Equal("State Not Found", Session.Enter("AR404", "=JALRARENState(""NJ"",""NoSuchField"")"))
        ' AR499 is empty, so the key is empty and the ZIP is reported not found.
        Assert.Equal("ZipCode Not Found", Session.Enter("AR405", "=JALRARENZipCode(AR499,""City"")"))
        Assert.Equal("You must specify a City and state unless using a City ID", Session.Enter("AR406", "=JALRARENCity("""",""Population"")"))

        ' DataProvided is shared state read by the lookups. This value makes them answer with the
        ' trial-ended text whatever the key or function.
        UDF.DataProvided = "Trial Period Has Ended"
        Try
            Assert.Equal("Trial Period Has Ended.  Please register JALRAREN ZipStream.", Session.Enter("AR407", "=JALRARENZipCode(""90210"",""City"")"))
            Assert.Equal("Trial Period Has Ended.  Please register JALRAREN ZipStream.", Session.Enter("AR408", "=JALRARENCounty(""Travis|TX"",""Population"")"))
        Finally
            ' Restored in Finally so later tests don't run in the ended-trial state.
            UDF.DataProvided = "Premium ZipCode Demo"
        End Try
    End Sub

    <Fact>
    Public Sub SettingsSavesItsChoicesAndLoadsThemBack()
        Using New KeptChoices(Session)
            ' A new form is made so it loads its controls from the current settings.
            Using settings As New Settings()
                settings.Show()
                settings.optInRows.Checked = True
                settings.optRangeOverride.Checked = True
                settings.chkShowHeadings.Checked = False
                settings.chkDataFormatting.Checked = True
                settings.optValues.Checked = True
                ' OK stores the choices both in UserSession and in UDF's text and number copies
                ' checked below.
                settings.OK.PerformClick()
            End Using
            Assert.Equal(UserSession.IndexType.Rows, UserSession.IndexList)
            Assert.Equal(UserSession.FieldsLocationType.Override, UserSession.DataFieldLocation)
            Assert.Equal(UserSession.InsertType.Values, UserSession.InsertOpt)
            Assert.False(UserSession.Headings)
            Assert.Equal("Rows", UDF.IndexListOrientation)
            ' The values choice is held by UDF as InsertType 1.
            Assert.Equal(1, UDF.InsertType)

            ' The session value is changed behind the form's back. The reopened form must still
            ' show Rows, so it loads the saved choices, not this value.
            UserSession.IndexList = UserSession.IndexType.Columns
            Using settings As New Settings()
                settings.Show()
                Assert.True(settings.optInRows.Checked And settings.optRangeOverride.Checked And settings.optValues.Checked)
                Assert.True(settings.chkDataFormatting.Checked And Not settings.chkShowHeadings.Checked)
            End Using
            ' Only showing and disposing the form, without OK, brings IndexList back to the saved
            ' Rows.
            Assert.Equal(UserSession.IndexType.Rows, UserSession.IndexList)
        End Using
    End Sub

    <Fact>
    Public Sub DiagnosticsShowsTheLogFeedManagerWrites()
        ' The statement goes through the session's FeedManager. The form must show it in its log
        ' as it opens.
        UserSession.FeedManager.ExecuteSql("SELECT 'diagnostics check'")
        Using diagnostics As New Diagnostics()
            diagnostics.Show()
            Assert.Contains("SELECT 'diagnostics check'", diagnostics.txtServiceLog.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TheOutOfDateWarningShowsOnceWhenTheDataIsOld()
        ' CheckForTrial is shared add-in state, saved so Finally can put it back.
        Dim trial = AddinModule.CheckForTrial
        Dim warned As String = Nothing
        ' The warning's state lives in the registry values DataWarn and DataWarnDate.
        UDF.DataWarnDate = "1/1/14"
        UDF.DataWarn = 1
        Try
            ' As after the trial warning's "Use Evaluation Version", on the first data command.
            AddinModule.CheckForTrial = False
            AddinModule.CheckData = True
            ' One answer serves both forms. The warning's text is kept and the warning dismissed;
            ' the city dialog the command opens is cancelled, so nothing is written.
            Dim answer = Sub(f As Form)
                             If TypeOf f Is DataWarn Then
                                 warned = CType(f, DataWarn).Label1.Text
                                 CType(f, DataWarn).btnOK.PerformClick()
                             ElseIf TypeOf f Is InsertCityData Then
                                 CType(f, InsertCityData).btnCancel.PerformClick()
                             End If
                         End Sub
            WithDialogs(Sub() Assert.True(Session.Addin.ClickControl("rbtnJALRARENCity")), answer)
            ' The text must hold the data's date as CDate formats it under the current culture.
            Assert.Contains("last updated on " & CDate("2024-01-15"), warned)
            ' Showing the warning stores the data's own date, which keeps the warning from showing
            ' again.
            Assert.Equal("2024-01-15", UDF.DataWarnDate)

            warned = Nothing
            ' Same command again: no warning form may appear, so warned must stay Nothing.
            WithDialogs(Sub() Assert.True(Session.Addin.ClickControl("rbtnJALRARENCity")), answer)
            Assert.Null(warned)
        Finally
            AddinModule.CheckForTrial = trial
        End Try
    End Sub

    ''' <summary>Runs the Settings form with these choices (indices in a column, nearest free range).</summary>
    Private Shared Sub ChooseSettings(values As Boolean, headings As Boolean)
        ' Every option group is set, so the outcome doesn't depend on what an earlier test saved.
        Using settings As New Settings()
            settings.Show()
            ' Indices in a column with no override send the fields to the nearest free columns
            ' right of the list.
            settings.optInColumns.Checked = True
            settings.optNoRangeOverride.Checked = True
            settings.chkShowHeadings.Checked = headings
            settings.chkDataFormatting.Checked = False
            ' Both radio buttons are set so the pair ends in the chosen state whatever was checked
            ' before.
            settings.optValues.Checked = values
            settings.optFormulas.Checked = Not values
            settings.OK.PerformClick()
        End Using
    End Sub

    ''' <summary>Clicks the main data command on the first index cell and, in its dialog, picks the
    ''' fields ("- - -" for a blank column) and presses Get Data.</summary>
    Private Sub RunMainDialog(firstIndex As String, ParamArray fields As String())
        ' The command works from the selected cell, so the first index cell is selected first.
        Session.Sheet.Range(firstIndex).Select()
        WithDialogs(Sub() Assert.True(Session.Addin.ClickControl("rbtnZalvaRa")),
                    Sub(f)
                        ' Other forms, such as warnings or messages, are skipped here and closed
                        ' by WithDialogs on a later tick.
                        Dim dialog = TryCast(f, ZipStreamDialog)
                        If dialog Is Nothing Then Return
                        ' The dialog can keep fields from a previous run, so the list is emptied
                        ' first.
                        dialog.RemoveAll.PerformClick()
                        For Each field In fields
                            If field = "- - -" Then
                                dialog.AddBlank.PerformClick()
                            Else
                                dialog.lstbAvailableFields.ClearSelected()
                                ' The item is found by FieldName among the DataField entries. A
                                ' missing name gives -1, which leaves nothing selected, so Add
                                ' adds nothing.
                                dialog.lstbAvailableFields.SelectedIndex = dialog.lstbAvailableFields.Items.Cast(Of DataField).ToList().FindIndex(Function(d) d.FieldName = field)
                                dialog.Add.PerformClick()
                            End If
                        Next
                        ' Columns come out in the order of the Add clicks.
                        dialog.GetData.PerformClick()
                    End Sub)
    End Sub

    ''' <summary>Runs a command that opens modal dialogs, answering each dialog once as it shows
    ''' (from a timer, outside the timer's own call); a dialog still open a tick after its answer,
    ''' such as an out-of-date warning or an error message, is closed.</summary>
    Private Shared Sub WithDialogs(command As Action, answer As Action(Of Form))
        ' Forms already answered. A form still visible on a later tick is closed instead of
        ' answered again.
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ' Only visible forms count. ToList copies them so forms can
                                       ' close during the loop.
                                       For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                           ' BeginInvoke posts the answer to run after this Tick
                                           ' returns, not inside it.
                                           If answered.Add(f) Then f.BeginInvoke(Sub() answer(f)) Else f.Close()
                                       Next
                                   End Sub
            timer.Start()
            ' The command blocks while a modal dialog is open. The timer keeps ticking in that
            ' dialog's message loop.
            command()
        End Using
    End Sub

    ''' <summary>Puts back the session's data request choices and the Repeat controls' state.</summary>
    Private NotInheritable Class KeptChoices
        Implements IDisposable
        Private ReadOnly Session As ExcelSession
        ''' <summary>
        ''' Field initializers run as the object is built, so these capture the shared settings at
        ''' the Using line.
        ''' </summary>
        Private ReadOnly IndexList As UserSession.IndexType = UserSession.IndexList
        Private ReadOnly Location As UserSession.FieldsLocationType = UserSession.DataFieldLocation
        Private ReadOnly InsertOpt As UserSession.InsertType = UserSession.InsertOpt
        Private ReadOnly Headings As Boolean = UserSession.Headings
        Private ReadOnly Formatting As Boolean = UserSession.Formatting
        Private ReadOnly Repeat As Boolean

        Public Sub New(session As ExcelSession)
            Me.Session = session
            ' Only the ribbon button's state is read. Dispose gives the same value to the toolbar
            ' and cell-menu controls as well.
            Repeat = session.Control("rbtnRepeatLastQuery").Enabled
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            UserSession.IndexList = IndexList
            UserSession.DataFieldLocation = Location
            UserSession.InsertOpt = InsertOpt
            UserSession.Headings = Headings
            UserSession.Formatting = Formatting
            ' All three Repeat controls get the one saved value, whether or not they matched when
            ' captured.
            For Each name In {"rbtnRepeatLastQuery", "cmbtnRepeatLastQuery", "cellRepeatLastQuery"}
                Session.Control(name).Enabled = Repeat
            Next
        End Sub
    End Class
End Class
