Imports ZalvaRa

''' <summary>MapPoint and Maptitude: route and locate functions, their dialogs, settings, maps and gates.</summary>
<Collection("Excel")>
Public Class MapTests
    ''' <summary>
    ''' The tests in this class share one Excel session and write to separate cells of the same
    ''' sheet, so one test's results don't feed another's formulas.
    ''' </summary>
    Private ReadOnly Session As ExcelSession

    Public Sub New(session As ExcelSession)
        Me.Session = session
    End Sub

    ''' <summary>Great-circle miles between two points, as the routes' legs are measured.</summary>
    Private Shared Function Miles(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
        Dim rad = Math.PI / 180
        ' This is the haversine form. The degree differences are turned to radians, and h is the
        ' haversine of the central angle between the points. 2·3958.8·asin(√h) then scales that
        ' angle by the Earth's mean radius in miles, so the result is in miles.
        Dim h = Math.Sin((lat2 - lat1) * rad / 2) ^ 2 + Math.Cos(lat1 * rad) * Math.Cos(lat2 * rad) * Math.Sin((lon2 - lon1) * rad / 2) ^ 2
        Return 2 * 3958.8 * Math.Asin(Math.Sqrt(h))
    End Function

    ''' <summary>
    ''' Runs an action that may open a modal dialog: the form it opens is handed to fill, and
    ''' whatever is still open a second later (an error's message box) is closed, so a failure
    ''' can't hang the test.
    ''' </summary>
    Private Shared Sub WithModal(action As Action, Optional fill As Action(Of Form) = Nothing)
        ' This snapshot holds the forms open before the action starts. Only forms the action
        ' itself opens are filled or closed, never the dialog the test already has on screen.
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        ' Windows Forms timers tick on the UI thread only while messages are pumped, as a modal
        ' dialog's loop does. The ticks therefore run inside action() while it waits on a dialog.
        ' When action returns, Using disposes both timers, so no tick fires afterwards.
        Using filler As New Timer With {.Interval = 100}, closer As New Timer With {.Interval = 1000}
            AddHandler filler.Tick, Sub()
                                        ' The filler runs once. It stops itself and starts the
                                        ' closer, so fill sees the first new form about 100 ms in,
                                        ' and the closer sweeps about a second after that.
                                        filler.Stop()
                                        closer.Start()
                                        ' If the action opened nothing, FirstOrDefault gives
                                        ' Nothing and fill is skipped.
                                        Dim opened = Application.OpenForms.Cast(Of Form)().Except(before).FirstOrDefault()
                                        If opened IsNot Nothing AndAlso fill IsNot Nothing Then fill(opened)
                                    End Sub
            AddHandler closer.Tick, Sub()
                                        ' The list is copied before closing because each Close
                                        ' changes OpenForms. The closer keeps ticking every second
                                        ' until action returns, so a box raised by fill's own
                                        ' button click is also closed.
                                        For Each f In Application.OpenForms.Cast(Of Form)().Except(before).ToList()
                                            f.Close()
                                        Next
                                    End Sub
            filler.Start()
            action()
        End Using
    End Sub

    ''' <summary>
    ''' Returns each cell's value in Excel's cell order. For the one-column ranges used here that is
    ''' top to bottom, matching an array formula's rows.
    ''' </summary>
    Private Function Column(range As String) As Object()
        Return CType(Session.Sheet.Range(range), Excel.Range).Cast(Of Excel.Range)().Select(Function(c) c.Value).ToArray()
    End Function

    <Fact>
    Public Sub RouteMPGivesTheDistanceTimeAndOrderOfThreeZips()
        Session.Enter("A201", "90210")
        Session.Enter("A202", "78746")
        Session.Enter("A203", "06830")
        ' The expected distance is the sum of two legs, 90210 to 78746 and 78746 to 06830. Each
        ' leg is measured by Miles and compared to 3 decimal places.
        Dim legs = Miles(34.0901, -118.4065, 30.2957, -97.8156) + Miles(30.2957, -97.8156, 41.0262, -73.6282)
        Dim distance = CDbl(Session.Enter("B201", "=JALRARENRouteMP(0,0,A201:A203)"))
        Assert.Equal(legs, distance, 3)
        ' Quickest route: driven at the interstate speed, in minutes.
        Assert.Equal(distance / UDF.InterstateHighway * 60, CDbl(Session.Enter("B202", "=JALRARENRouteMP(0,2,A201:A203)")), 1)
        ' Mode 8 spread over three cells returns one label per stop. With optimisation off, the
        ' labels keep the order in which the stops were given.
        Session.Sheet.Range("C201:C203").FormulaArray = "=JALRARENRouteMP(0,8,A201:A203)"
        Assert.Equal(New Object() {"Beverly Hills, CA 90210", "Austin, TX 78746", "Greenwich, CT 06830"}, Column("C201:C203"))
        ' A blank value between the stops is skipped.
        Assert.Equal(Miles(34.0901, -118.4065, 30.2957, -97.8156), CDbl(Session.Enter("B204", "=JALRARENRouteMP(0,0,""90210"","""",""78746"")")), 3)
        ' Kilometre directions give a refuel line's miles in km.
        Assert.Equal("Refuel (last refuel was 160.93 km ago)", Common.DirM2KM("Refuel (last refuel was 100 miles ago)"))
    End Sub

    <Fact>
    Public Sub RouteMPReordersFourStopsWhenOptimising()
        ' UDF.RouteOptimize is shared state. It is saved here and put back in Finally, so later
        ' route tests don't have their stops reordered.
        Dim saved = UDF.RouteOptimize
        UDF.RouteOptimize = 1
        Try
            ' Four stops also register and revoke the OLE message filter around the route.
            Session.Sheet.Range("D201:D204").FormulaArray = "=JALRARENRouteMP(0,8,""90210"",""06830"",""78746"",""10001"")"
            ' The stops go in as 90210, 06830, 78746, 10001. The optimised order moves Austin
            ' ahead of Greenwich, while the first and last stops stay in place.
            Assert.Equal(New Object() {"Beverly Hills, CA 90210", "Austin, TX 78746", "Greenwich, CT 06830", "New York, NY 10001"}, Column("D201:D204"))
        Finally
            UDF.RouteOptimize = saved
        End Try
    End Sub

    <Fact>
    Public Sub TheRouteMPDialogWritesItsFormula()
        Session.Enter("A211", "90210")
        Session.Enter("A212", "06830")
        Session.Sheet.Range("B211").Select()
        Using dialog As New InsertJALRARENRouteMP(Session.App, "JALRARENZipCode")
            dialog.Show()
            dialog.txtAddress1.Text = "A211"
            dialog.txtAddress2.Text = "A212"
            dialog.cmbRouteOption.SelectedIndex = 1 ' Shortest Route
            dialog.cmbRouteCalc.SelectedIndex = 1 ' Distance in Kilometers
            ' OK builds the formula from the two cell references and the two combo indexes, then
            ' writes it into the selected B211. Index 1 of each combo becomes the first and second
            ' arguments.
            dialog.btnOK.PerformClick()
        End Using
        Assert.Equal("=JALRARENRouteMP(1,1,A211,A212)", Session.Sheet.Range("B211").Formula)
        ' With a calculation index of 1, the value is the great-circle miles multiplied by UDF.KM,
        ' checked to 2 places.
        Assert.Equal(Miles(34.0901, -118.4065, 41.0262, -73.6282) * UDF.KM, CDbl(Session.Sheet.Range("B211").Value), 2)
    End Sub

    <Fact>
    Public Sub TheRouteDialogsSettingsButtonTurnsOnTheMapPointCommands()
        ' The setting is switched off and applied first, so the command is hidden. The later
        ' Visible checks can then only pass if the dialog turned it back on.
        RegistryHelper.SetValue("MapPointActive", "False")
        Session.Addin.SetMapPointFeatures()
        Assert.False(Session.Control("rbtnJALRARENRouteMP").Visible)
        Try
            Using dialog As New InsertJALRARENRouteMP(Session.App, "JALRARENZipCode")
                dialog.Show()
                ' Button1 opens the settings form modally. WithModal's fill casts the new form to
                ' RouteSettings, ticks the box and presses OK. Any box still open a second later
                ' is closed, so the test can't block.
                WithModal(Sub() dialog.Button1.PerformClick(),
                          Sub(opened)
                              Dim settings = CType(opened, RouteSettings)
                              settings.chkActivateMP.Checked = True
                              settings.btnOK.PerformClick()
                          End Sub)
            End Using
            ' The setting is stored as the text "True", and both the route and locate commands
            ' appear.
            Assert.Equal("True", RegistryHelper.GetValue("MapPointActive"))
            Assert.True(Session.Control("rbtnJALRARENRouteMP").Visible)
            Assert.True(Session.Control("rbtnJALRARENLocateMP").Visible)
        Finally
            ' The off state is restored and re-applied even when an assert fails, so later tests
            ' see the same ribbon.
            RegistryHelper.SetValue("MapPointActive", "False")
            Session.Addin.SetMapPointFeatures()
        End Try
    End Sub

    <Fact>
    Public Sub LocateMPFindsAnAddressAndThePlaceAtALatLon()
        ' Option 1 gives the latitude and option 2 the longitude of one address, to 6 places.
        ' Option 5 takes the address in parts and returns the city. Option 0 on "lat|lon" text
        ' looks up the street address at that point.
        Assert.Equal(30.2957, CDbl(Session.Enter("A221", "=JALRARENLocateMP(1,""3301 Bee Caves Rd, Austin, TX 78746"")")), 6)
        Assert.Equal(-97.8156, CDbl(Session.Enter("A222", "=JALRARENLocateMP(2,""3301 Bee Caves Rd, Austin, TX 78746"")")), 6)
        Assert.Equal("Austin", Session.Enter("A223", "=JALRARENLocateMP(5,""1000 S Congress Ave"",""Austin"",""TX"",""78704"",""US"")"))
        Assert.Equal("101 Field Point Rd, Greenwich, CT 06830", Session.Enter("A224", "=JALRARENLocateMP(0,""41.0262|-73.6282"")"))
    End Sub

    <Fact>
    Public Sub AnUnknownPlaceGivesEachFunctionsOwnErrorText()
        ' Each function reports an unresolvable stop in its own wording. The route text names
        ' which argument failed and echoes the place.
        Assert.Equal("Address2 is ambiguous or invalid (Atlantis)", Session.Enter("B221", "=JALRARENRouteMP(0,0,""90210"",""Atlantis"")"))
        Assert.Equal("Not Found - Address is ambiguous or invalid.", Session.Enter("B222", "=JALRARENLocateMP(0,""Atlantis"")"))
        Assert.Equal("Unknown or Invalid Address (Atlantis)", Session.Enter("B223", "=JALRARENRouteMaptitude(0,0,""90210"",""Atlantis"")"))
        Assert.Equal("Best Match Not Found", Session.Enter("B224", "=JALRARENLocateMaptitude(0,""Atlantis"")"))
    End Sub

    <Fact>
    Public Sub RouteAndLocateMapsPutAPictureAtTheActiveCell()
        Dim shapes = Session.Sheet.Shapes
        ' The count is taken first, so the check does not depend on shapes already on the shared
        ' sheet.
        Dim count = shapes.Count
        Session.Sheet.Range("H201").Select()
        ' Each insert runs through WithModal, so an error box closes instead of hanging the run.
        ' The active cell decides where each picture goes.
        WithModal(Sub() Common.InsertRouteMap(Session.App, 0, "90210", "06830"))
        Session.Sheet.Range("H230").Select()
        WithModal(Sub() Common.InsertLocateMap(Session.App, "78746"))
        ' Shapes is 1-based, so after two inserts the locate map is item count + 2. Its top must
        ' match the top of H230, the cell selected before it was inserted.
        Assert.Equal(count + 2, shapes.Count)
        Assert.Equal(Session.Sheet.Range("H230").Top, shapes(count + 2).Top)
    End Sub

    <Fact>
    Public Sub TheLocateMaptitudeDialogWritesItsFormula()
        Session.Enter("C221", "3301 Bee Caves Rd, Austin, TX 78746")
        Session.Sheet.Range("D221").Select()
        Using dialog As New InsertJALRARENLocateMaptitude(Session.App, "JALRARENZipCode")
            dialog.Show()
            ' Index 3 becomes the first argument of the formula written into D221, and the result
            ' comes back as "lat|lon" text.
            dialog.Option1.Checked = True
            dialog.txtAddress1.Text = "C221"
            dialog.cmbFindOption.SelectedIndex = 3 ' Latitude|Longitude
            dialog.btnOK.PerformClick()
        End Using
        Assert.Equal("=JALRARENLocateMaptitude(3,C221)", Session.Sheet.Range("D221").Formula)
        Assert.Equal("30.2957|-97.8156", Session.Sheet.Range("D221").Value)
        Assert.Equal("Los Angeles", Session.Enter("D222", "=JALRARENLocateMaptitude(8,""90210"")"))
    End Sub

    <Fact>
    Public Sub RouteMaptitudeGivesDistanceAndTimeInEachUnit()
        Session.Enter("A231", "06830")
        Session.Enter("A232", "06901")
        Session.Enter("A233", "10001")
        Dim distance = CDbl(Session.Enter("B231", "=JALRARENRouteMaptitude(0,0,A231:A233)"))
        ' The expected distance is the two legs 06830 to 06901 and 06901 to 10001, summed.
        Assert.Equal(Miles(41.0262, -73.6282, 41.0534, -73.5387) + Miles(41.0534, -73.5387, 40.7506, -73.9971), distance, 3)
        ' Mode 1 is mode 0 scaled by UDF.KM, and mode 3 is mode 2 divided by 60. For example, 90
        ' in mode 2 gives 1.5 in mode 3. The wrapper must return the same distance as the plain
        ' function.
        Assert.Equal(distance * UDF.KM, CDbl(Session.Enter("B232", "=JALRARENRouteMaptitude(0,1,A231:A233)")), 6)
        Dim minutes = CDbl(Session.Enter("B233", "=JALRARENRouteMaptitude(0,2,A231:A233)"))
        Assert.Equal(minutes / 60, CDbl(Session.Enter("B234", "=JALRARENRouteMaptitude(0,3,A231:A233)")), 6)
        Assert.Equal(distance, CDbl(Session.Enter("B235", "=JALRARENRouteMaptitudeWrapper(0,0,A231:A233)")), 6)
        ' A blank cell between the stops is skipped, and each stop keeps its own label.
        Session.Enter("A241", "06830")
        ' A242 is left empty, so A241:A244 holds the same three stops as A231:A233 with a gap
        ' between the first two.
        Session.Enter("A243", "06901")
        Session.Enter("A244", "10001")
        Session.Sheet.Range("E231:E233").FormulaArray = "=JALRARENRouteMaptitude(0,5,A231:A233)"
        Session.Sheet.Range("E241:E243").FormulaArray = "=JALRARENRouteMaptitude(0,5,A241:A244)"
        Session.Sheet.Range("F241:F243").FormulaArray = "=JALRARENRouteMaptitudeWrapper(0,5,A241:A244)"
        ' Mode 5 returns three labels. The gapped range must give the same labels as the unbroken
        ' one, through both the plain function and the wrapper.
        Assert.Equal(Column("E231:E233"), Column("E241:E243"))
        Assert.Equal(Column("E231:E233"), Column("F241:F243"))
    End Sub

    <Fact>
    Public Sub MaptitudeSettingsChangeTheRouteCost()
        Const Cost As String = "=JALRARENRouteMaptitude(0,8,""06830"",""06901"",""10001"")"
        ' OK writes the fuel cost and tank capacity into shared UDF fields, so both are saved
        ' first and put back in Finally.
        Dim saved = UDF.CostFuelMaptitude
        Dim savedTank = UDF.TankCapacityMaptitude
        ' This is the baseline mode 8 result under the current settings.
        Dim before = CDbl(Session.Enter("C231", Cost))
        Try
            Using settings As New RouteSettingsMaptitude()
                settings.Show()
                settings.optFuel.Checked = True
                settings.txtFuel.Text = CStr(saved * 2)
                settings.txtTankCapacity.Text = CStr(savedTank + 5)
                settings.btnOK.PerformClick()
            End Using
            ' With the fuel price doubled and the tank 5 larger, the mode 8 result for the same
            ' route is exactly double the baseline, to 6 places.
            Assert.Equal(before * 2, CDbl(Session.Enter("C232", Cost)), 6)
            Assert.Equal(savedTank + 5, UDF.TankCapacityMaptitude)
        Finally
            UDF.CostFuelMaptitude = saved
            UDF.TankCapacityMaptitude = savedTank
        End Try
    End Sub

    <Fact>
    Public Sub MaptitudeFunctionsRefuseWhenMaptitudeIsNotAvailable()
        ' This call checks that the function answers normally before availability is switched off.
        Assert.Equal("90210", Session.Enter("D231", "=JALRARENLocateMaptitude(7,""90210"")"))
        UserSession.Licensing.SetMaptitudeAvailability(False)
        ' Clearing MaptitudeChecked makes the next call read availability again instead of reusing
        ' the earlier result.
        UDF.MaptitudeChecked = False
        Try
            Assert.Equal("Your account is not entitled to this feature.", Session.Enter("D232", "=JALRARENLocateMaptitude(7,""90210"")"))
            Assert.Equal("Your account is not entitled to this feature.", Session.Enter("D233", "=JALRARENRouteMaptitude(0,0,""90210"",""78746"")"))
        Finally
            ' Availability is restored, and the flag is cleared again so the next call re-checks
            ' and finds the function available.
            UserSession.Licensing.SetMaptitudeAvailability(True)
            UDF.MaptitudeChecked = False
        End Try
    End Sub

    <Fact>
    Public Sub MaptitudeStaysAvailableInTheTrialAfterACommandsTrialWarning()
        Assert.Equal("90210", Session.Enter("D236", "=JALRARENLocateMaptitude(7,""90210"")"))
        ' The warning is only built and disposed, never shown. The second call checks that this
        ' alone leaves the function working.
        Using warning As New TrialWarning(Session.Addin, Session.App)
        End Using
        Assert.Equal("90210", Session.Enter("D237", "=JALRARENLocateMaptitude(7,""90210"")"))
    End Sub
End Class
