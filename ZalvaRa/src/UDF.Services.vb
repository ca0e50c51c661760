Imports System.Globalization
Imports JALRAREN.Data.Entities.ZipStream.BingMaps.Enums

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

#Region "Bing, HERE and Google"

    Private Const LocateNotFound As String = "Not Found - Address is ambiguous or invalid."

    ''' <summary>
    ''' The trial and tier rules of JALRARENRouteMP, shared by the web-service functions: the text
    ''' to return to the cell, or "" when the call may go on.
    ''' </summary>
    Private Function ServiceRefusal() As String
        If DataProvided = Nothing Then SetLicense()
        If DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        End If
        If DataProvided = "Basic ZipCode Data Lite" Or DataProvided = "Basic ZipCode Data FindZip" Or
            DataProvided = "Basic ZipCode Data Free" Or DataProvided = "Premium Data Express" Or
                DataProvided = "Premium Data Population" Then
            Return "This feature is not included with the version you purchased.  Please upgrade."
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Worksheet function: the value CheckLocateBing gives for DataType (0 address, 1 latitude, 2
    ''' longitude, 3 "lat|long", 4 street, 5 city, 6 state, 7 zip, 8 county, 9 country, 10
    ''' confidence), after the trial gate. Unregistered copies get UniversalDemoLimit checks.
    ''' </summary>
    Public Function JALRARENLocateBing(ByVal DataType As Integer, Optional ByVal WPointIn As Object = "",
             Optional ByVal CityIn As Object = "", Optional ByVal StateIn As Object = "", Optional ByVal ZipCodeIn As Object = "",
             Optional ByVal CountryIn As Object = "", Optional ByVal Ambiguous As Integer = 0) As Object
        Dim ret As String = ServiceRefusal()
        If ret <> "" Then Return ret
        If IsRegistered = False Then
            Bing_cnt = Bing_cnt + 1
            If Bing_cnt > UniversalDemoLimit Then
                Return String.Format("Demo Limited to {0} Address Checks. No Limit in Registered Version.", UniversalDemoLimit)
            End If
        End If
        Return LocateValue(DataType, CheckLocateBing(DataType, Common.RangeCheck(WPointIn), Common.RangeCheck(CityIn),
                                                     Common.RangeCheck(StateIn), Common.RangeCheck(ZipCodeIn), Common.RangeCheck(CountryIn), Ambiguous))
    End Function

    ''' <summary>
    ''' Worksheet function: the value CheckLocateHere gives for DataType (as Bing, but 10 district
    ''' and 12 confidence), for accounts with HERE access; HERE demo sessions get HereDemoLimit.
    ''' </summary>
    Public Function JALRARENLocateHere(ByVal DataType As Integer, Optional ByVal WPointIn As Object = "",
             Optional ByVal CityIn As Object = "", Optional ByVal StateIn As Object = "", Optional ByVal ZipCodeIn As Object = "",
             Optional ByVal CountryIn As Object = "", Optional ByVal Ambiguous As Integer = 0) As Object
        Dim ret As String = ServiceRefusal()
        If ret <> "" Then Return ret
        If Not UserSession.HasAccessToHERE Then Return "Your account is not entitled to this feature."
        If Not IsRegistered Or UserSession.IsHereInDemo Then
            HereApi_cnt += 1
            If HereApi_cnt > HereDemoLimit Then Return String.Format("Demo Limited to {0} HERE Requests per Excel session.", HereDemoLimit)
        End If
        Return LocateValue(DataType, CheckLocateHere(DataType, Common.RangeCheck(WPointIn), Common.RangeCheck(CityIn),
                                                     Common.RangeCheck(StateIn), Common.RangeCheck(ZipCodeIn), Common.RangeCheck(CountryIn), Ambiguous))
    End Function

    ''' <summary>
    ''' Worksheet function: the value CheckLocateGoogle gives for DataType (as HERE), for accounts
    ''' with Google access; Google demo sessions get GoogleDemoLimit.
    ''' </summary>
    Public Function JALRARENLocateGoogle(ByVal DataType As Integer, Optional ByVal WPointIn As Object = "",
             Optional ByVal CityIn As Object = "", Optional ByVal StateIn As Object = "", Optional ByVal ZipCodeIn As Object = "",
             Optional ByVal CountryIn As Object = "", Optional ByVal Ambiguous As Integer = 0) As Object
        Dim ret As String = ServiceRefusal()
        If ret <> "" Then Return ret
        If Not UserSession.HasAccessToGoogle Then Return "Your account is not entitled to this feature."
        If Not IsRegistered Or UserSession.IsGoogleInDemo Then
            GoogleApi_cnt += 1
            If GoogleApi_cnt > GoogleDemoLimit Then Return String.Format("Demo Limited to {0} Google Requests per Excel session.", GoogleDemoLimit)
        End If
        Return LocateValue(DataType, CheckLocateGoogle(DataType, Common.RangeCheck(WPointIn), Common.RangeCheck(CityIn),
                                                       Common.RangeCheck(StateIn), Common.RangeCheck(ZipCodeIn), Common.RangeCheck(CountryIn), Ambiguous))
    End Function

    ''' <summary>
    ''' Latitude and longitude go to the cell as numbers, everything else as text.
    ''' </summary>
    Private Shared Function LocateValue(DataType As Integer, ret As String) As Object
        If (DataType = 1 Or DataType = 2) AndAlso IsNumeric(ret) Then Return CDbl(ret)
        Return ret
    End Function

    ''' <summary>
    ''' Bing Maps lookup. A "lat|lon" WPoint (or a numeric WPoint and City with no state or zip, as
    ''' in JALRARENLocateMP) is reverse geocoded; a single line goes as a query, several parts as an
    ''' address. High confidence is always accepted, Medium when Ambiguous is 1 or more, Low when it
    ''' is 2. DataType: 0 address, 1 latitude, 2 longitude, 3 "lat|lon", 4 street, 5 city, 6 state, 7
    ''' zip, 8 county, 9 country, 10 (and 12) confidence: High, Medium or Low.
    ''' </summary>
    Public Shared Function CheckLocateBing(ByVal DataType As Integer, ByVal WPoint As String, ByVal City As String, ByVal State As String,
                                           ByVal Zip As String, ByVal Country As String, ByVal Ambiguous As Integer) As String
        Try
            Dim err As String = "", cache As Boolean, lat As String = "", lon As String = ""
            Dim resp As JALRAREN.Data.Entities.ZipStream.BingMaps.Response
            Dim reverse As Boolean = LocatePoint(WPoint, City, State, Zip, lat, lon)
            If reverse Then
                resp = UserSession.BingMaps.GetLocationByPoint(err, lat, lon)
            ElseIf City = "" And State = "" And Zip = "" And Country = "" Then
                resp = UserSession.BingMaps.GetLocationByQuery(err, ShortZip(WPoint), cache)
            Else
                resp = UserSession.BingMaps.GetLocationByAddress(err, False, WPoint, City, State, ShortZip(Zip), Country)
            End If
            If resp Is Nothing Then Return If(err <> "", err, LocateNotFound)

            Dim r = resp.ResourceSets?.FirstOrDefault()?.Resources?.FirstOrDefault()
            If r Is Nothing OrElse Not (reverse OrElse LocateAccepted(r.Confidence, Ambiguous)) Then Return LocateNotFound
            Dim a = If(r.Address, New JALRAREN.Data.Entities.ZipStream.BingMaps.Address())
            Return LocateField(DataType, {a.FormattedAddress, CStr(r.Point.Coordinates(0)), CStr(r.Point.Coordinates(1)), "", a.AddressLine,
                                          a.Locality, a.AdminDistrict, a.PostalCode, a.AdminDistrict2, a.CountryRegion, r.Confidence, "", r.Confidence})
        Catch ex As Exception
            Return "Error: Location Not Found"
        End Try
    End Function

    ''' <summary>
    ''' HERE lookup, read like CheckLocateBing. HERE scores a match from 0 to 1; the score is given
    ''' as High (0.9 or more), Medium (0.5 or more) or Low, and accepted by the same rule.
    ''' DataType as Bing, except 10 district and 12 confidence.
    ''' </summary>
    Public Shared Function CheckLocateHere(ByVal DataType As Integer, ByVal WPoint As String, ByVal City As String, ByVal State As String,
                                           ByVal Zip As String, ByVal Country As String, ByVal Ambiguous As Integer) As String
        Try
            Dim err As String = "", cache As Boolean, lat As String = "", lon As String = ""
            Dim reverse As Boolean = LocatePoint(WPoint, City, State, Zip, lat, lon)
            Dim g = If(reverse, UserSession.HereApi.GeoCodeHereReverse(err, cache, lat, lon),
                       UserSession.HereApi.GeoCodeHereSingle(err, cache, LocateQuery(WPoint, City, State, Zip, Country)))
            ' "Invalid Address or Point" is the client's answer when nothing matched.
            If g Is Nothing Then Return If(err = "" Or err = "Invalid Address or Point", LocateNotFound, err)

            Dim conf As String = g.Confidence, score As Double
            If Double.TryParse(conf, score) Then conf = If(score >= 0.9, "High", If(score >= 0.5, "Medium", "Low"))
            If Not (reverse OrElse LocateAccepted(conf, Ambiguous)) Then Return LocateNotFound
            Return LocateField(DataType, {g.BestMatch, g.Latitude, g.Longitude, "", g.Street, g.City, g.State, g.Zip, g.County, g.Country,
                                          g.District, "", conf})
        Catch ex As Exception
            Return "Error: Location Not Found"
        End Try
    End Function

    ''' <summary>
    ''' Google lookup, read like CheckLocateBing; "Invalid Location" when nothing matches (the text
    ''' the Google waypoint check looks for). Google gives no match confidence, so Ambiguous is not
    ''' used and 12 returns the location type (ROOFTOP, RANGE_INTERPOLATED, GEOMETRIC_CENTER,
    ''' APPROXIMATE). DataType as HERE.
    ''' </summary>
    Public Shared Function CheckLocateGoogle(ByVal DataType As Integer, ByVal WPoint As String, ByVal City As String, ByVal State As String,
                                             ByVal Zip As String, ByVal Country As String, ByVal Ambiguous As Integer) As String
        Try
            Dim err As String = "", cache As Boolean, lat As String = "", lon As String = ""
            Dim reverse As Boolean = LocatePoint(WPoint, City, State, Zip, lat, lon)
            Dim g = If(reverse, UserSession.GoogleMapsApi.GeoCodeGoogleReverse(err, cache, lat, lon),
                       UserSession.GoogleMapsApi.GeoCodeGoogleSingle(err, cache, LocateQuery(WPoint, City, State, Zip, Country)))
            ' A failed request comes back as Nothing with its error, a place not found as ZERO_RESULTS.
            If g Is Nothing Then
                Return If(err = "" Or err = "ZERO_RESULTS", "Invalid Location", err)
            End If
            Return LocateField(DataType, {g.BestMatch, g.Latitude, g.Longitude, "", g.Street, g.City, g.State, If(g.Zip, "").TrimEnd("-"c),
                                          g.County, g.Country, g.District, "", g.Confidence})
        Catch ex As Exception
            Return "Error: Location Not Found"
        End Try
    End Function

    ''' <summary>
    ''' True for a "lat|lon" WPoint, or a numeric WPoint and City with no state or zip (joined the
    ''' same way, as JALRARENLocateMP does), with the two parts in Lat and Lon.
    ''' </summary>
    Private Shared Function LocatePoint(WPoint As String, City As String, State As String, Zip As String, ByRef Lat As String, ByRef Lon As String) As Boolean
        If State <> "" Or Zip <> "" Then Return False
        Dim s As String = WPoint
        If City <> "" Then
            If Not (IsNumeric(WPoint) And IsNumeric(City)) Then Return False
            s = WPoint & "|" & City
        End If
        Dim pos As Integer = InStr(1, s, "|")
        If pos = 0 Then Return False
        Lat = Trim(Microsoft.VisualBasic.Left(s, pos - 1))
        Lon = Trim(Mid(s, pos + 1))
        Return IsNumeric(Lat) And IsNumeric(Lon)
    End Function

    ''' <summary>
    ''' A one-line query from the parts given, a short zip padded by Common.FormatZip as the other
    ''' locate functions do ("501" becomes "00501").
    ''' </summary>
    Private Shared Function LocateQuery(WPoint As String, City As String, State As String, Zip As String, Country As String) As String
        If City = "" And State = "" And Zip = "" And Country = "" Then Return ShortZip(WPoint)
        Return String.Join(", ", New String() {WPoint, City, State, ShortZip(Zip), Country}.Where(Function(s) s <> ""))
    End Function

    Private Shared Function ShortZip(value As String) As String
        If value <> "" And Len(value) < 5 Then Return Common.FormatZip(value)
        Return value
    End Function

    ''' <summary>
    ''' A located "lat|lon", written as the user's culture writes it, as the "lat,lon" the route
    ''' services take, each part with a dot.
    ''' </summary>
    Private Shared Function ServicePoint(located As String) As String
        Return String.Join(",", located.Split("|"c).Select(Function(v) CDbl(v).ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Shared Function LocateAccepted(Confidence As String, Ambiguous As Integer) As Boolean
        Return Confidence = "High" Or (Confidence = "Medium" And Ambiguous >= 1) Or (Confidence = "Low" And Ambiguous >= 2)
    End Function

    ''' <summary>
    ''' Fields are indexed by DataType (3 is built from 1 and 2; other numbers give the address). An
    ''' empty field gives "Data Item Not Found", as in JALRARENLocateMP.
    ''' </summary>
    Private Shared Function LocateField(DataType As Integer, Fields() As String) As String
        Dim value As String
        Select Case DataType
            Case 3
                value = If(Fields(1) = "" Or Fields(2) = "", "", Fields(1) & "|" & Fields(2))
            Case 1, 2, 4 To 10, 12
                value = Fields(DataType)
            Case Else
                value = Fields(0)
        End Select
        If Trim(value) = "" Then Return "Data Item Not Found"
        Return Trim(value)
    End Function

    ''' <summary>
    ''' Worksheet function: a Bing Maps route through the waypoints (ranges read cell by cell). oType 0
    ''' shortest, 1 quickest, 2 quickest with traffic; tType 0 driving, 1 walking, 2 transit (two
    ''' waypoints, arriving by BingStartTime). Output as in RouteOutput; 10 inserts the route map.
    ''' With RouteOptimizeBing on, 3 or more stops (4 with FixedEndBing) are ordered first.
    ''' </summary>
    Public Function JALRARENRouteBing(ByVal oType As Integer, ByVal Output As Integer, ByVal tType As Integer, ByVal ParamArray WPoints() As Object) As Object
        Dim ret As String = ServiceRefusal()
        If ret <> "" Then Return ret
        If IsRegistered <> True Then
            DriveB_cnt = DriveB_cnt + 1
            If DriveB_cnt > UniversalDemoLimit Then
                Return String.Format("Demo Limited to {0} Route Calculations.  No Limit in Registered Version", UniversalDemoLimit)
            End If
        End If

        Try
            Dim points As List(Of Tuple(Of String, String)) = Nothing
            ret = RoutePoints(points, WPoints)
            If ret <> "" Then Return ret
            If Output = 10 Then
                Common.InsertRouteMapBing(ExcelApp, oType, Output, tType, WPoints)
                Return ""
            End If

            Dim names As New List(Of String), wps As New List(Of String)
            Dim optimized As Boolean = RouteOptimizeBing = 1 And points.Count >= If(FixedEndBing = 1, 4, 3)
            If optimized Then
                If Not OptimizedPoints(Common.OptimizeRoutingWayPointsBing(points.Select(Function(p) p.Item1).ToList()), names, wps) Then Return "Route Not Available"
            Else
                For i As Integer = 0 To points.Count - 1
                    ' Addresses go to Bing as text; with BingValidateWP on, only a High match passes.
                    If points(i).Item2 = points(i).Item1 And BingValidateWP = 1 Then
                        If CheckLocateBing(10, points(i).Item1, "", "", "", "", 1) <> "High" Then
                            Return "Address" & (i + 1) & " is ambiguous or invalid in Bing Maps (" & points(i).Item1 & ")"
                        End If
                    End If
                    names.Add(points(i).Item1)
                    wps.Add(points(i).Item2)
                Next
            End If

            Dim avoid As New List(Of String)
            If BingAvoidHighways = 1 Then avoid.Add("highways")
            If BingAvoidTolls = 1 Then avoid.Add("tolls")
            If BingAvoidmHighways = 1 Then avoid.Add("minimizeHighways")
            If BingAvoidmTolls = 1 Then avoid.Add("minimizeTolls")

            Dim optimize As OptimizeType = If(oType = 1, OptimizeType.Time, If(oType = 2, OptimizeType.TimeWithTraffic, OptimizeType.Distance))
            Dim mode As TravelModeType = If(tType = 1, TravelModeType.Walking, If(tType = 2, TravelModeType.Transit, TravelModeType.Driving))
            Dim err As String = ""
            Dim resp = UserSession.BingMaps.GetTravelRouteWP(err, wps, mode, optimize, DistanceUnitType.Miles, False, String.Join(",", avoid),
                                                            Today & " " & BingStartTime, TransitTimeType.ArrivedBy)
            If resp Is Nothing Then Return If(err <> "", err, "No data returned. Please try again.")
            If resp.ErrorMessage <> "" Then Return resp.ErrorMessage
            Dim r = resp.ResourceSets?.FirstOrDefault()?.Resources?.FirstOrDefault()
            If r Is Nothing Then Return "No data returned. Please try again."

            Dim steps As New List(Of Tuple(Of String, Double))
            For Each leg In r.RouteLegs
                For Each item In leg.ItineraryItems
                    steps.Add(Tuple.Create(If(item.Instruction?.Text, ""), item.TravelDistance))
                Next
            Next
            Dim routeType As String = {"Shortest Route", "Quickest Route", "Quickest Route with Traffic"}(If(oType = 1 Or oType = 2, oType, 0)) &
                                      ", " & mode.ToString()
            Return RouteOutput(Output, r.TravelDistance, r.TravelDuration, names, steps, BingDirArray, BingWayPointList, routeType, optimized)
        Catch ex As Exception
            Return "ZalvaRa.JALRARENRouteBing:" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Worksheet function: a HERE route through the waypoints. oType 0 quickest, 1 shortest; tType 0
    ''' car, 1 pedestrian, 2 truck. Addresses are located first (HERE routes between points; with
    ''' HereValidateWP on only a High match passes). Output as in RouteOutput; 10 inserts the route
    ''' map, as do 8 and 9 with HereSummaryMap on, at Common.InsertMapLeft/InsertMapTop.
    ''' </summary>
    Public Function JALRARENRouteHere(ByVal oType As Integer, ByVal Output As Integer, ByVal tType As Integer, ByVal ParamArray WPoints() As Object) As Object
        Dim ret As String = ServiceRefusal()
        If ret <> "" Then Return ret
        If Not UserSession.HasAccessToHERE Then Return "Your account is not entitled to this feature."
        If Not IsRegistered Or UserSession.IsHereInDemo Then
            HereRoute_cnt += 1
            If HereRoute_cnt > HereDemoLimit Then Return String.Format("Demo Limited to {0} HERE Requests per Excel session.", HereDemoLimit)
        End If

        Try
            Dim points As List(Of Tuple(Of String, String)) = Nothing
            ret = RoutePoints(points, WPoints)
            If ret <> "" Then Return ret

            Dim names As New List(Of String), wps As New List(Of String)
            Dim optimized As Boolean = RouteOptimizeHere = 1 And points.Count >= If(FixedEndHere = 1, 4, 3)
            If optimized Then
                If Not OptimizedPoints(Common.OptimizeRoutingWayPointsHere(points.Select(Function(p) p.Item1).ToList()), names, wps) Then Return "Route Not Available"
            Else
                For i As Integer = 0 To points.Count - 1
                    Dim wp As String = points(i).Item2
                    If wp = points(i).Item1 Then
                        If HereValidateWP = 1 AndAlso CheckLocateHere(12, wp, "", "", "", "", 1) <> "High" Then wp = ""
                        If wp <> "" Then wp = CheckLocateHere(3, wp, "", "", "", "", 1)
                        If Not wp.Contains("|") Then Return "Address" & (i + 1) & " is ambiguous or invalid in HERE (" & points(i).Item1 & ")"
                        wp = ServicePoint(wp)
                    End If
                    names.Add(points(i).Item1)
                    wps.Add(wp)
                Next
            End If

            Dim avoid As New List(Of String)
            If HereAvoidHighways = 1 Then avoid.Add("controlledAccess")
            If HereAvoidTolls = 1 Then avoid.Add("tollroad")
            Dim departure As String = If(CInt(HereTimeAwareRouting) = 1, DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture), "any")
            Dim transport As String = If(tType = 1, "pedestrian", If(tType = 2, "truck", "car"))
            Dim err As String = "", cache As Boolean
            Dim route = UserSession.HereApi.RouteHereWayPoints(err, cache, wps, UserSession.FeedDataTableName, transport, If(oType = 1, "short", "fast"),
                                                               False, False, False, String.Join(",", avoid), departure)
            If route Is Nothing Then Return If(err <> "", err, "No data returned. Please try again.")

            If Output = 10 Or ((Output = 8 Or Output = 9) And HereSummaryMap = 1) Then Common.InsertRoutingMapHere(ExcelApp, wps, route.Polyline)
            If Output = 10 Then Return ""
            ' Action lengths are in meters.
            Dim steps As List(Of Tuple(Of String, Double)) = route.Actions.Select(Function(a) Tuple.Create(If(a.Instruction, ""), a.Length / 1609.344)).ToList()
            Dim routeType As String = If(oType = 1, "Shortest Route", "Quickest Route") & ", " & {"Driving", "Walking", "Truck"}(If(tType = 1 Or tType = 2, tType, 0))
            Return RouteOutput(Output, route.TravelDistance, route.TravelDuration, names, steps, HereDirArray, HereWayPointList, routeType, optimized)
        Catch ex As Exception
            Return "ZalvaRa.JALRARENRouteHere:" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Worksheet function: a Google route through the waypoints. tType 0 drive, 1 walk, 2 bicycle,
    ''' 3 two-wheeler. Addresses go to Google as text unless checked (GoogleValidateWP) or ordered
    ''' (RouteOptimizeGoogle, 3 or more stops, 4 with FixedEndGoogle), which locates them first.
    ''' Output as in RouteOutput; 10 inserts the route map, as do 8 and 9 with GoogleSummaryMap on.
    ''' </summary>
    Public Function JALRARENRouteGoogle(ByVal Output As Integer, ByVal tType As Integer, ByVal ParamArray WPoints() As Object) As Object
        Dim ret As String = ServiceRefusal()
        If ret <> "" Then Return ret
        If Not UserSession.HasAccessToGoogle Then Return "Your account is not entitled to this feature."
        If Not IsRegistered Or UserSession.IsGoogleInDemo Then
            GoogleRoute_cnt += 1
            If GoogleRoute_cnt > GoogleDemoLimit Then Return String.Format("Demo Limited to {0} Google Requests per Excel session.", GoogleDemoLimit)
        End If

        Try
            Dim points As List(Of Tuple(Of String, String)) = Nothing
            ret = RoutePoints(points, WPoints)
            If ret <> "" Then Return ret

            Dim optimized As Boolean = RouteOptimizeGoogle = 1 And points.Count >= If(FixedEndGoogle = 1, 4, 3)
            For i As Integer = 0 To points.Count - 1
                If points(i).Item2 = points(i).Item1 And (optimized Or GoogleValidateWP = 1) Then
                    Dim wp As String = CheckLocateGoogle(3, points(i).Item1, "", "", "", "", 1)
                    If Not wp.Contains("|") Then Return "Address" & (i + 1) & " is ambiguous or invalid in Google (" & points(i).Item1 & ")"
                    points(i) = Tuple.Create(points(i).Item1, ServicePoint(wp))
                End If
            Next
            Dim names As List(Of String) = points.Select(Function(p) p.Item1).ToList()
            Dim wps As List(Of String) = points.Select(Function(p) p.Item2).ToList()
            If optimized Then
                names.Clear()
                wps.Clear()
                If Not OptimizedPoints(Common.OptimizeRoutingWayPoints(points), names, wps) Then Return "Route Not Available"
            End If

            Dim mode As String = {"DRIVE", "WALK", "BICYCLE", "TWO_WHEELER"}(If(tType >= 0 And tType <= 3, tType, 0))
            Dim departure As String = If(CInt(GoogleTimeAwareRouting) = 1, DateTimeOffset.UtcNow.ToString("o"), "")
            Dim err As String = "", cache As Boolean
            Dim route = UserSession.GoogleMapsApi.GeoRouteGoogleWayPoints(err, cache, wps, UserSession.FeedDataTableName, mode, False, False,
                                                                          GoogleAvoidHighways = 1, GoogleAvoidTolls = 1, departure)
            If route Is Nothing Then Return If(err <> "", err, "No data returned. Please try again.")

            If Output = 10 Or ((Output = 8 Or Output = 9) And GoogleSummaryMap = 1) Then Common.InsertRoutingMapGoogle(ExcelApp, wps)
            If Output = 10 Then Return ""
            ' Distances are in meters and the duration in seconds.
            Dim steps As List(Of Tuple(Of String, Double)) = route.Steps.Select(Function(s) Tuple.Create(If(s.navigationInstruction?.instructions, ""), s.distanceMeters / 1609.344)).ToList()
            Dim seconds As Double = Double.Parse(route.TravelDuration, CultureInfo.InvariantCulture)
            Return RouteOutput(Output, route.TravelDistance, seconds, names, steps, GoogleDirArray, GoogleWayPointList, "Traffic Aware Route, " & mode, optimized)
        Catch ex As Exception
            Return "ZalvaRa.JALRARENRouteGoogle:" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The waypoints through Common.ProcessWayPointsEntries, blanks dropped: Item1 the text entered,
    ''' Item2 "lat,lon" for a "lat|lon" point or a ZIP found in the local data, else the text. Returns
    ''' the first waypoint's error, or "" when there are two or more usable waypoints.
    ''' </summary>
    Private Shared Function RoutePoints(ByRef points As List(Of Tuple(Of String, String)), WPoints() As Object) As String
        Dim entered As List(Of String) = Nothing
        Common.ProcessWayPointsEntries(entered, points, WPoints)
        ' ProcessWayPointsEntries stops at the first entry whose lookup fails.
        If points.Count < entered.Count Then
            Return "Address " & (points.Count + 1) & " is ambiguous or invalid (" & entered(points.Count) & ")"
        End If
        points = points.Where(Function(p) Common.ChkWpoint(p.Item1)).ToList()
        For Each p In points
            If p.Item2 <> p.Item1 And p.Item2.EndsWith(" is ambiguous or invalid (" & p.Item1 & ")") Then Return p.Item2
        Next
        If points.Count < 2 Then Return "You must have at least two valid addresses."
        Return ""
    End Function

    ''' <summary>
    ''' Fills the names and "lat,lon" points of the ordered stops; False when ordering failed (the
    ''' helpers return Nothing when a stop can't be located).
    ''' </summary>
    Private Shared Function OptimizedPoints(cities As IList(Of JALRAREN.ZipStream.Utilities.RouteOptimization.City), names As List(Of String), wps As List(Of String)) As Boolean
        If cities Is Nothing OrElse cities.Count = 0 Then Return False
        For Each c In cities
            names.Add(c.GetKey())
            wps.Add(String.Format(CultureInfo.InvariantCulture, "{0},{1}", c.Latitude, c.Longitude))
        Next
        Return True
    End Function

    ''' <summary>
    ''' What Output selects from a route (miles, seconds, the stops in route order and each step's
    ''' instruction and miles), as JALRARENRouteMP: 0 miles, 1 km, 2 minutes, 3 hours, 4 days, 5
    ''' waypoints, 6 and 7 directions in miles or km, 8 and 9 trip summaries in miles or km (three
    ''' columns, a row per waypoint when WayPointList is 1); any other Output gives miles. Waypoints and
    ''' directions are a column (directions padded to the 2000 rows the dialogs fill) when DirArray is
    ''' 0, else one string.
    ''' </summary>
    Private Shared Function RouteOutput(Output As Integer, Miles As Double, Seconds As Double, Names As List(Of String),
                                        Steps As List(Of Tuple(Of String, Double)), DirOut As Integer, WayPointRows As Integer,
                                        RouteType As String, Optimized As Boolean) As Object
        Dim lines As New List(Of String)
        Select Case Output
            Case 1
                Return Math.Round(Miles * KM, 5)
            Case 2
                Return Math.Round(Seconds / 60, 5)
            Case 3
                Return Math.Round(Seconds / 3600, 5)
            Case 4
                Return Math.Round(Seconds / 86400, 5)
            Case 5
                lines.AddRange(Names)
            Case 6, 7
                Dim unit As Double = If(Output = 7, KM, 1)
                Dim elapsed As Double = 0
                For Each s In Steps
                    Dim line As String = Math.Round(elapsed * unit, 2) & " |" & s.Item1
                    If s.Item2 > 0 Then line &= " (" & Math.Round(s.Item2 * unit, 2) & If(Output = 7, " km)", " miles)")
                    lines.Add(Microsoft.VisualBasic.Left(line, 255))
                    elapsed += s.Item2
                Next
            Case 8, 9
                Dim rows As Integer = If(WayPointRows = 1, 5 + Names.Count, 5)
                Dim fld(rows - 1, 2) As Object
                fld(0, 0) = If(Output = 9, "Distance (km)", "Distance (miles)")
                fld(0, 1) = Math.Round(If(Output = 9, Miles * KM, Miles), 5)
                fld(0, 2) = RouteType
                fld(1, 0) = "Travel Duration (hrs)"
                fld(1, 1) = Math.Round(Seconds / 3600, 5)
                fld(2, 0) = "Travel Duration (mins)"
                fld(2, 1) = Math.Round(Seconds / 60, 5)
                fld(4, 0) = "WayPoints"
                fld(4, 1) = Names.Count & " WayPoints"
                fld(4, 2) = If(Optimized, "Optimized", "Not Optimized")
                For j As Integer = 0 To rows - 1
                    If j >= 5 Then
                        fld(j, 0) = "WayPoint " & (j - 4)
                        fld(j, 1) = Names(j - 5)
                    End If
                    For k As Integer = 0 To 2
                        If fld(j, k) Is Nothing Then fld(j, k) = ""
                    Next
                Next
                Return fld
            Case Else
                Return Math.Round(Miles, 5)
        End Select

        If DirOut <> 0 Then
            Return String.Concat(lines.Select(Function(l) l & "; " & ControlChars.Lf & ControlChars.Cr))
        End If
        Dim col(Math.Max(lines.Count, If(Output = 5, 1, 2000)) - 1, 0) As Object
        For j As Integer = 0 To UBound(col)
            col(j, 0) = If(j < lines.Count, lines(j), "")
        Next
        Return col
    End Function

#End Region

End Class
