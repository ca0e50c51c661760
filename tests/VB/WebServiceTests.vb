Imports Microsoft.Win32
Imports ZalvaRa

''' <summary>
''' The Bing, HERE, Google and geodata jobs on the web services stand-in: the key dialog, Zip4 and
''' token usage, locate and route for each service, their dialogs and the locate maps of a range.
''' </summary>
<Collection("Excel")>
Public Class WebServiceTests
    Implements IDisposable

    Private Const NotFound As String = "Not Found - Address is ambiguous or invalid."
    Private ReadOnly Session As ExcelSession
    ''' <summary>
    ''' All registry values under TrialKey are snapshotted here. xUnit builds a new instance for
    ''' each test and calls Dispose after it, so every test starts from and returns to this state.
    ''' </summary>
    Private ReadOnly SavedValues As Dictionary(Of String, Object)
    Private ReadOnly SavedKeys As String()

    Public Sub New(session As ExcelSession)
        Me.Session = session
        Using key = Registry.CurrentUser.CreateSubKey(ExcelSession.TrialKey)
            SavedValues = key.GetValueNames().ToDictionary(Function(n) n, Function(n) key.GetValue(n))
        End Using
        ' The four current keys are kept before all of them are set to ServiceKey for the tests.
        SavedKeys = {UDF.BingMapsKey, UDF.HereApiKey, UDF.GoogleApiKey, UDF.JALRARENGeoDataKey}
        SetKeys(ExcelSession.ServiceKey, ExcelSession.ServiceKey, ExcelSession.ServiceKey, ExcelSession.ServiceKey)
        ' A1:A3 are the three route stops, and A4 is a "lat|lon" point. The route, dialog and map
        ' tests read these cells.
        Session.Sheet.Range("A1").Value = "90210"
        Session.Sheet.Range("A2").Value = "Austin, TX"
        Session.Sheet.Range("A3").Value = "10001"
        Session.Sheet.Range("A4").Value = "47.6114|-122.3305"
    End Sub

    ''' <summary>The keys the add-in keeps (registry and UDF) and hands to the session's clients.</summary>
    Private Shared Sub SetKeys(bing As String, here As String, google As String, geoData As String)
        ' Each key is set in its UDF field and in the matching client together, so a formula and
        ' the client it calls use the same key.
        UDF.BingMapsKey = bing
        UserSession.BingMaps.SetUserKey(bing)
        UDF.HereApiKey = here
        UserSession.HereApi.SetUserKey(here)
        UDF.GoogleApiKey = google
        UserSession.GoogleMapsApi.SetUserKey(google)
        UDF.JALRARENGeoDataKey = geoData
        UserSession.JALRARENGeoData.SetUserKey(geoData)
    End Sub

    ''' <summary>Puts back the keys and every registry value of the add-in the test changed.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SetKeys(SavedKeys(0), SavedKeys(1), SavedKeys(2), SavedKeys(3))
        Using key = Registry.CurrentUser.CreateSubKey(ExcelSession.TrialKey)
            ' Names that did not exist at construction are deleted. Rewriting every saved value
            ' then restores changed values and recreates any that a test deleted.
            For Each name In key.GetValueNames().Where(Function(n) Not SavedValues.ContainsKey(n))
                key.DeleteValue(name)
            Next
            For Each value In SavedValues
                key.SetValue(value.Key, value.Value)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Runs the action, answering each message box it shows with its first button (OK or Yes),
    ''' and returns the messages shown (Mono's message box keeps its text in msgbox_text).
    ''' </summary>
    Private Shared Function Answering(action As Action) As List(Of String)
        Dim shown As New List(Of String)
        ' The timer ticks every 100 ms, but only while the action pumps messages, as a modal
        ' message box does. So boxes are answered while action() is still waiting.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each box In Application.OpenForms.Cast(Of Form)().ToList()
                        ' Only forms with the private msgbox_text field are treated as message
                        ' boxes. Other forms, such as the dialog under test, are left alone.
                        Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                        If text IsNot Nothing AndAlso box.Visible Then
                            shown.Add(CStr(text.GetValue(box)))
                            ' Buttons are ordered by their Left position and the leftmost is
                            ' pressed. This closes the box and lets the action go on.
                            box.Controls.OfType(Of Button)().OrderBy(Function(b) b.Left).First().PerformClick()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        ' An empty list means the action showed no message box.
        Return shown
    End Function

    <Fact>
    Public Sub TheBingKeyDialogStoresOnlyAKeyTheServiceAccepts()
        ' The Bing key is cleared first, so the only key that can end up stored is the one this
        ' dialog saves.
        SetKeys("", ExcelSession.ServiceKey, ExcelSession.ServiceKey, ExcelSession.ServiceKey)
        Using dialog As New BingKey()
            dialog.Show()
            dialog.txtKey.Text = "bad-key"
            ' The rejected key gets one message, and the stored key stays empty.
            Assert.Equal({"Bing Maps key entered is not valid!"}, Answering(Sub() dialog.btnOK.PerformClick()))
            Assert.Equal("", UDF.BingMapsKey)

            dialog.txtKey.Text = ExcelSession.ServiceKey
            Assert.Equal({"Bing Maps key has been saved!"}, Answering(Sub() dialog.btnOK.PerformClick()))
        End Using
        ' The accepted key reaches the registry, and a new formula using it returns a ZIP.
        Assert.Equal(ExcelSession.ServiceKey, RegistryHelper.GetValue("BingMapsKey"))
        Assert.Equal("10001", Session.Enter("B1", "=JALRARENLocateBing(7,""350 5th Ave, New York, NY"")"))
    End Sub

    <Fact>
    Public Sub Zip4VerifiesAnAddressAndTheSettingsPageShowsTheTokensUsed()
        ' Usage is read before the call, because one Zip4 call adds exactly one.
        Dim used = UserSession.JALRARENGeoData.ReadUsage(ExcelSession.ServiceKey).Usage.Used
        Assert.Equal("Los Angeles CA 90012", Session.Enter("B1", "=JALRARENZip4(4,""200 N Spring St"",""Los Angeles"",""CA"","""")"))
        Using settings As New JALRARENGeoDataSettings()
            ' For example, if used was 10, the labels read 11 used and 989 remaining out of 1000.
            Assert.Equal(CStr(used + 1), settings.lblUsed.Text)
            Assert.Equal(CStr(1000 - used - 1), settings.lblRemaining.Text)
        End Using

        ' A refused key is remembered, so later cells don't send it again.
        SetKeys(ExcelSession.ServiceKey, ExcelSession.ServiceKey, ExcelSession.ServiceKey, "bad-key")
        Try
            Assert.Equal("Access Key Denied", Session.Enter("B2", "=JALRARENZip4(8,""350 5th Ave, New York, NY"")"))
            ' JALRARENGeoDataKeyDenied is shared and Dispose does not reset it, so Finally clears
            ' it for later tests.
            Assert.True(UDF.JALRARENGeoDataKeyDenied)
        Finally
            UDF.JALRARENGeoDataKeyDenied = False
        End Try
    End Sub

    <Theory>
    <InlineData("Bing", NotFound)>
    <InlineData("Here", NotFound)>
    <InlineData("Google", "Invalid Location")>
    Public Sub LocateFindsAnAddressAndAPointAndNamesAnUnknownPlace(service As String, unknown As String)
        Dim locate = "=JALRARENLocate" & service
        ' Every service gets the same queries. Option 1 takes the address in parts and gives
        ' latitude; option 2 takes it as one string and gives longitude; option 7 gives the ZIP of
        ' an address or of a "lat|lon" point. Only the text for an unknown place differs between
        ' services.
        Assert.Equal(40.7506, CDbl(Session.Enter("B1", locate & "(1,""350 5th Ave"",""New York"",""NY"","""",""US"")")))
        Assert.Equal(-73.9971, CDbl(Session.Enter("B1", locate & "(2,""350 5th Ave, New York, NY"")")))
        Assert.Equal("10001", Session.Enter("B1", locate & "(7,""350 5th Ave, New York, NY"")"))
        Assert.Equal("98101", Session.Enter("B1", locate & "(7,""47.6114|-122.3305"")"))
        Assert.Equal(unknown, Session.Enter("B1", locate & "(1,""Xyzzy Plugh"")"))
    End Sub

    ''' <summary>90210, Austin and 10001 are 2744.6 miles apart by the stand-in's legs, at 50 mph.</summary>
    <Theory>
    <InlineData("=JALRARENRouteBing(0,{0},0,A1:A3)")>
    <InlineData("=JALRARENRouteHere(0,{0},0,A1:A3)")>
    <InlineData("=JALRARENRouteGoogle({0},0,A1:A3)")>
    Public Sub RouteThroughThreeWaypointsGivesDistanceAndTime(formula As String)
        ' {0} is the calculation mode, with 0 for distance and 2 for time.
        Dim miles = CDbl(Session.Enter("B1", String.Format(formula, 0)))
        Assert.Equal(2744.6, miles, 1)
        ' Time is distance at 50 mph in minutes: 2744.6 / 50 × 60 = 3293.52.
        Assert.Equal(miles / 50 * 60, CDbl(Session.Enter("B1", String.Format(formula, 2))), 2)

        ' Under a culture that writes 39,7392 an address located on the way still goes out as "lat,lon".
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma. Denver is geocoded mid-route and must still be
        ' passed on with a dot for the 2464.1-mile total to come out.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal(2464.1, CDbl(Session.Enter("B1", String.Format(formula, 0).Replace("A1:A3", "A1,""Denver, CO"",A3"))), 1)
        Finally
            ' The culture belongs to the whole thread, so it is restored for the tests that
            ' follow.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>The origin and destination went to HERE as via points too, adding empty steps.</summary>
    <Fact>
    Public Sub HereDirectionsHoldOnlyTheRoutesOwnSteps()
        Session.Sheet.Range("H1:H3").FormulaArray = "=JALRARENRouteHere(0,6,0,A1,A3)"
        ' Each step reads: the running distance before the step, a bar, the instruction, then the
        ' step's length for steps before the last. So the second step starts at 0 + 2453.32.
        Assert.Equal("0 |Head toward 40.7506,-73.9971. (2453.32 miles)", Session.Sheet.Range("H1").Value)
        Assert.Equal("2453.32 |Arrive at 40.7506,-73.9971.", Session.Sheet.Range("H2").Value)
    End Sub

    <Fact>
    Public Sub EachServiceDialogWritesItsFormula()
        Session.Sheet.Range("C1").Select()
        Using dialog As New InsertJALRARENLocateBing(Session.App, "JALRARENZipCode")
            dialog.Show()
            dialog.Option1.Checked = True
            dialog.txtAddress1.Text = "A4"
            dialog.cmbFindOption.SelectedIndex = 7
            dialog.CheckBox1.Checked = False
            dialog.btnOK.PerformClick()
        End Using
        ' With CheckBox1 cleared, the formula gets four empty arguments and a trailing 1. Option 7
        ' on A4's point gives 98101.
        Assert.Equal("=JALRARENLocateBing(7,A4,,,,,1)", Session.Sheet.Range("C1").Formula)
        Assert.Equal("98101", Session.Sheet.Range("C1").Value)

        Session.Sheet.Range("D1").Select()
        Using dialog As New InsertJALRARENRouteHere(Session.App, "JALRARENZipCode")
            dialog.Show()
            dialog.txtAddress1.Text = "A1:A3"
            ' The second address is left empty, so the route runs through A1:A3 alone, the same as
            ' the theory above.
            dialog.txtAddress2.Text = ""
            dialog.cmbRouteOption.SelectedIndex = 0
            dialog.cmbRouteCalc.SelectedIndex = 0
            dialog.CheckBox1.Checked = False
            dialog.btnOK.PerformClick()
        End Using
        Assert.Equal("=JALRARENRouteHere(0,0,0,A1:A3)", Session.Sheet.Range("D1").Formula)
        Assert.Equal(2744.6, CDbl(Session.Sheet.Range("D1").Value), 1)

        Session.Sheet.Range("E1").Select()
        Using dialog As New InsertJALRARENRouteGoogle(Session.App, "JALRARENZipCode")
            dialog.Show()
            dialog.txtAddress1.Text = "A1"
            dialog.txtAddress2.Text = "A3"
            dialog.cmbRouteCalc.SelectedIndex = 0
            dialog.cmbTravelType.SelectedIndex = 0
            dialog.CheckBox1.Checked = False
            dialog.btnOK.PerformClick()
        End Using
        Assert.Equal("=JALRARENRouteGoogle(0,0,A1,A3)", Session.Sheet.Range("E1").Formula)
        ' The direct route from A1 to A3 is 2453.3 miles, which agrees with HERE's 2453.32-mile
        ' step.
        Assert.Equal(2453.3, CDbl(Session.Sheet.Range("E1").Value), 1)
    End Sub

    ''' <summary>
    ''' A map of a range mixing addresses and a trailing "lat|lon" goes at the active cell (HERE
    ''' failed to geocode such a range; Google got the point unconverted and at a stale place).
    ''' </summary>
    <Fact>
    Public Sub ALocateMapOfARangeGoesAtTheActiveCell()
        Using dialog As New InsertJALRARENLocateHere(Session.App, "JALRARENZipCode")
            ' Each dialog uses its own cell, so the two pictures can be told apart by position.
            InsertMapOfRange(dialog, dialog.txtAddress1, dialog.cmbFindOption, dialog.btnOK, "F5")
        End Using
        Using dialog As New InsertJALRARENLocateGoogle(Session.App, "JALRARENZipCode")
            InsertMapOfRange(dialog, dialog.txtAddress1, dialog.cmbFindOption, dialog.btnOK, "F25")
        End Using
    End Sub

    Private Sub InsertMapOfRange(dialog As Form, address As TextBox, find As ComboBox, ok As Button, cell As String)
        Dim sheet = Session.Sheet
        ' The cell is selected first because the picture is placed at the active cell.
        sheet.Range(cell).Select()
        Dim count As Integer = sheet.Shapes.Count
        dialog.Show()
        address.Text = "A1:A4"
        ' The map option is found by its text, so the test does not depend on its position in the
        ' list.
        find.SelectedIndex = find.Items.IndexOf("Insert Location Map")
        ' No message box may appear. An error box would be answered and recorded, and the assert
        ' would fail.
        Assert.Empty(Answering(Sub() ok.PerformClick()))
        Assert.Equal(count + 1, CInt(sheet.Shapes.Count))
        ' Shapes is 1-based, so the new picture is item count + 1. Its left and top must equal the
        ' selected cell's.
        Assert.Equal(CDbl(sheet.Range(cell).Left), CDbl(sheet.Shapes(count + 1).Left))
        Assert.Equal(CDbl(sheet.Range(cell).Top), CDbl(sheet.Shapes(count + 1).Top))
    End Sub
End Class
