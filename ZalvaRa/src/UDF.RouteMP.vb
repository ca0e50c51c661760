' Implements an Excel worksheet function that builds a driving route in an automated MapPoint
' instance. The stops come from addresses or "lat|lon" pairs, and the function returns distance,
' time, cost, directions, waypoint names or a summary table. Licence and demo checks run first.
' The shared MapPoint application is then reused, replaced when the selected edition changes, or
' restarted after a set number of calculations. Each waypoint is validated and geocoded into the
' active route, the shared driver profile is reapplied when flagged, and the route is calculated.
' The result is shaped by Output, with one retry when nothing or a zero cost comes back.
Imports Microsoft.Office.Interop

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule


#Region "Mapping"


    ''' <summary>
    ''' iMPType is written to each route segment as its preference; the summary tables label 0, 1
    ''' and 2 as quickest, shortest and preferred. Output picks the result shape from 0 to 11, and
    ''' any other value falls back to the plain distance. WPoints may mix cell ranges and plain
    ''' values. Failures come back as returned strings rather than raised errors, so the worksheet
    ''' cell shows the message.
    ''' </summary>
    Public Function JALRARENRouteMP(ByVal iMPType As Integer, ByVal Output As Integer, ByVal ParamArray WPoints() As Object) As Object
        Dim Pt, EachPt, cell
        Dim objRoute, Fld
        Dim iLength As Long
        Dim j As Long
        Dim waypointNumber As Integer
        Dim rtng As String
        Dim tLat, tLon As Double
        Dim resultsQuality
        Dim fv
        Dim dirArr
        Dim flexb As Double
        Dim FuelCostStr As String

        ' DataProvided holds the licensed edition; while it is still Nothing, SetLicense fills it
        ' before the edition comparisons below read it.
        If DataProvided = Nothing Then SetLicense()
        If DataProvided = "Trial Period Has Ended" Then
            JALRARENRouteMP = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function
        End If

        ' The editions listed here are refused outright; any other edition goes on to the demo
        ' counter check.
        If DataProvided = "Basic ZipCode Data Lite" Or _
            DataProvided = "Basic ZipCode Data FindZip" Or _
                DataProvided = "Basic ZipCode Data Free" Or _
                    DataProvided = "Premium Data Express" Or _
                        DataProvided = "Premium Data Population" Then
            JALRARENRouteMP = "This feature is not included with the version you purchased.  Please upgrade."
            Exit Function
        End If

        ' Drive_cnt is incremented before the comparison, so with UniversalDemoLimit at 10 the
        ' first ten calls run and the eleventh is refused; refused calls keep raising the counter.
        If IsRegistered <> True Then
            Drive_cnt = Drive_cnt + 1
            If Drive_cnt > UniversalDemoLimit Then
                JALRARENRouteMP = String.Format("Demo Limited to {0} Route Calculations.  No Limit in Registered Version", UniversalDemoLimit)
                Exit Function

            End If

        End If


        Try

            ' MPCalc_num counts calculations against the current MapPoint instance; it is reset to
            ' 0 whenever a new instance is created below, and the restart check compares it with
            ' RestartNum.
            MPCalc_num = MPCalc_num + 1

            Dim NewMP As Integer
            ' MapPoint chooses which application the Select Case below creates (0, 1 or 2);
            ' MapPoint_Global remembers the choice the live instance was created with.
            NewMP = MapPoint
            If Not objappMP Is Nothing Then
                ' A changed choice means the running instance is the wrong one, so it is quit and
                ' released together with the cached driver profile, which came from that instance;
                ' both are recreated further down.
                If Not NewMP = MapPoint_Global Then
                    objappMP.ActiveMap.Saved = True
                    objappMP.Quit()
                    objappMP = Nothing
                    objDrvProf = Nothing
                End If
            End If
            MapPoint_Global = NewMP

            ' MPRestart is read as a flag: any non-zero value turns periodic restarts on.
            Dim bRestart As Boolean = MPRestart <> 0
            Dim dRestartNum As Double = RestartNum


            ' With restarts on and the count reached, the instance is shut down and recreated; for
            ' example, with RestartNum 50, the 50th call since creation triggers it.
            If Not objappMP Is Nothing And bRestart Then
                If MPCalc_num >= dRestartNum Then
                    objappMP.ActiveMap.Saved = True
                    objappMP.Quit()
                    objappMP = Nothing
                    objDrvProf = Nothing
                    ' The two-second pause separates quitting the old instance from creating the
                    ' new one below.
                    System.Threading.Thread.Sleep(2000)
                End If
            End If


            ' Reached only when no instance exists: on the first call, after an edition change or
            ' after a restart.
            If objappMP Is Nothing Then
                Select Case NewMP
                    Case 0
                        objappMP = CreateObject("MapPoint.Application")
                    Case 1
                        objappMP = CreateObject("MapPoint.Application.NA")
                    Case 2
                        objappMP = CreateObject("MapPoint.Application.EU")
                End Select
                ' The instance runs hidden so nothing appears on screen while the worksheet
                ' calculates.
                objappMP.visible = False

                objappMP.Units = 0
                ' Restarting the count here means the call that created the instance leaves
                ' MPCalc_num at 0, even though it was incremented at the top.
                MPCalc_num = 0

                ' MPVersion_Val is 1 when the application caption contains "Europe" and 0
                ' otherwise; it later decides whether short inputs go through Common.FormatZip.
                If InStr(1, objappMP.Caption, "Europe") > 0 Then
                    MPVersion_Val = 1
                Else
                    MPVersion_Val = 0
                End If

            End If

            ' j2 allows exactly one retry through RunAgain: it starts at 1 and is raised to 2
            ' before the jump, so the retry checks near the end do not fire a second time.
            Dim j2 As Integer
            j2 = 1

            Dim filterRegistered As Boolean
            filterRegistered = False

RunAgain:
            Pt = objappMP.ActiveMap
            ' waypointNumber starts at 1 and goes up once per accepted waypoint, so after the loop
            ' it equals the valid count plus 1. Inside the loop it is the position of the address
            ' being checked, which the error message uses.
            waypointNumber = 1

            ' Clearing the active route removes waypoints left by an earlier call, or by the first
            ' attempt before a retry, so the route holds only this call's inputs.
            objRoute = Pt.Activeroute
            objRoute.Clear()

            ' Arguments are handled in order, and each accepted location is appended to the route
            ' in that order. The first one that cannot be resolved stops the whole call with an
            ' error naming its position.
            For Each EachPt In WPoints
                ' A Range argument can span many cells, and each cell is treated like a single
                ' argument. Blank or rejected cells are skipped without advancing waypointNumber.
                If TypeOf EachPt Is Excel.Range Then
                    For Each cell In EachPt
                        rtng = Trim(cell.value)
                        ' Values that Common.ChkWpoint rejects become empty and are skipped just
                        ' like blank cells.
                        If Common.ChkWpoint(rtng) = False Then
                            rtng = ""
                        End If

                        If rtng <> "" Then
                            ' Inputs shorter than five characters go through Common.FormatZip only
                            ' when the instance is not the Europe one (MPVersion_Val 0).
                            If Len(rtng) < 5 And MPVersion_Val = 0 Then
                                rtng = Common.FormatZip(rtng)
                            End If


                            Dim isCoordinate As Boolean = False
                            ' Text containing "|" is tried as a "latitude|longitude" pair, so
                            ' "40.5 | -74.2" splits into 40.5 and -74.2. Both parts must be
                            ' numeric and within ±90 and ±180. Otherwise the whole text falls back
                            ' to an address search.
                            Dim ipos As Object = InStr(1, rtng, "|", CompareMethod.Binary)
                            If ipos > 0 Then
                                tLat = Trim(Microsoft.VisualBasic.Left(rtng, ipos - 1))
                                tLon = Trim(Microsoft.VisualBasic.Right(rtng, Len(rtng) - ipos))
                                If IsNumeric(tLat) And IsNumeric(tLon) Then
                                    tLat = CDbl(tLat)
                                    tLon = CDbl(tLon)
                                    If tLat < -90 Or tLat > 90 Or tLon < -180 Or tLon > 180 Then
                                        isCoordinate = False
                                    Else
                                        isCoordinate = True
                                    End If
                                Else
                                    isCoordinate = False
                                End If
                            End If

                            ' Only inputs that are not coordinates are geocoded. A search is
                            ' accepted when ResultsQuality is 1 or 2, and its first result becomes
                            ' the waypoint.
                            If isCoordinate = False Then
                                resultsQuality = Pt.FindResults(rtng).ResultsQuality
                            End If
                            If resultsQuality = 1 Or resultsQuality = 2 Or isCoordinate = True Then
                                If Not isCoordinate = True Then

                                    objRoute.WayPoints.Add(Pt.FindResults(rtng).Item(1))
                                Else
                                    ' Valid coordinates become a waypoint through GetLocation at
                                    ' the parsed latitude and longitude, with no address search.
                                    objRoute.WayPoints.Add(Pt.GetLocation(tLat, tLon, 1))
                                End If

                            Else
                                ' The error text depends on the chosen application. For example, a
                                ' failing entry counted as 3 under choice 1 reads "Address3 is
                                ' ambiguous or invalid in MapPoint North America", followed by the
                                ' input in parentheses.
                                Select Case NewMP
                                    Case 0
                                        JALRARENRouteMP = "Address" & waypointNumber & " is ambiguous or invalid"
                                    Case 1
                                        JALRARENRouteMP = "Address" & waypointNumber & " is ambiguous or invalid in MapPoint North America"
                                    Case 2
                                        JALRARENRouteMP = "Address" & waypointNumber & " is ambiguous or invalid in MapPoint Europe"
                                End Select
                                Pt.Saved = True

                                JALRARENRouteMP = JALRARENRouteMP & " (" & rtng & ")"
                                ' The message is returned at once, without configuring or
                                ' calculating the route.
                                GoTo Add_regions
                            End If

                            waypointNumber = waypointNumber + 1
                        End If
                    Next


                Else

                    ' Plain arguments follow the same steps as a single cell: check, optional zip
                    ' formatting, coordinate parse, geocode, then append.
                    If Common.ChkWpoint(EachPt) = False Then
                        Continue For
                    End If

                    If Len(EachPt) < 5 And MPVersion_Val = 0 Then
                        EachPt = Common.FormatZip(EachPt)
                    End If

                    Dim isCoordinate As Boolean = False
                    Dim ipos As Object = InStr(1, EachPt, "|", CompareMethod.Binary)
                    If ipos > 0 Then
                        tLat = Trim(Microsoft.VisualBasic.Left(EachPt, ipos - 1))
                        tLon = Trim(Microsoft.VisualBasic.Right(EachPt, Len(EachPt) - ipos))
                        If IsNumeric(tLat) And IsNumeric(tLon) Then
                            tLat = CDbl(tLat)
                            tLon = CDbl(tLon)
                            If tLat < -90 Or tLat > 90 Or tLon < -180 Or tLon > 180 Then
                                isCoordinate = False
                            Else
                                isCoordinate = True
                            End If
                        Else
                            isCoordinate = False
                        End If
                    End If


                    If isCoordinate = False Then
                        resultsQuality = Pt.FindResults(EachPt).ResultsQuality
                    End If
                    If resultsQuality = 1 Or resultsQuality = 2 Or isCoordinate = True Then

                        If Not isCoordinate = True Then
                            objRoute.WayPoints.Add(Pt.FindResults(EachPt).Item(1))
                        Else
                            objRoute.WayPoints.Add(Pt.GetLocation(tLat, tLon, 1))
                        End If
                    Else
                        Select Case NewMP
                            Case 0
                                JALRARENRouteMP = "Address" & waypointNumber & " is ambiguous or invalid"
                            Case 1
                                JALRARENRouteMP = "Address" & waypointNumber & " is ambiguous or invalid in MapPoint North America"
                            Case 2
                                JALRARENRouteMP = "Address" & waypointNumber & " is ambiguous or invalid in MapPoint Europe"
                        End Select
                        Pt.Saved = True

                        JALRARENRouteMP = JALRARENRouteMP & " (" & EachPt.ToString & ")"
                        GoTo Add_regions
                    End If


                    ' Because skipped entries are not counted, the arguments "", "Main St", "xyz"
                    ' with "xyz" failing produce a message that says Address2, not Address3.
                    waypointNumber = waypointNumber + 1

                End If


            Next

            ' For example, a single valid address leaves waypointNumber at 2, so the call stops
            ' here with the message.
            If waypointNumber < 3 Then
                JALRARENRouteMP = "You must have at least two valid addresses."
                Pt.Saved = True

                GoTo Add_regions
            End If


            ' The driver profile is configured when settings are flagged as changed (MPSet 1) or
            ' when no profile is cached, as happens after a new instance. Otherwise the profile
            ' set by earlier calls is reused unchanged.
            If MPSet = 1 Or objDrvProf Is Nothing Then

                If objDrvProf Is Nothing Then
                    ' The profile comes from the active route and is cached in objDrvProf, which
                    ' is released whenever its instance is quit.
                    objDrvProf = Pt.Activeroute.DriverProfile
                End If

                ' Speeds are applied per road class from the module settings. The summary tables
                ' later report these same values as mph, or multiplied by KM and rounded as kph.
                objDrvProf.Speed(1) = InterstateHighway
                objDrvProf.Speed(2) = LimitedAccess
                objDrvProf.Speed(3) = OtherHighway
                objDrvProf.Speed(4) = ArterialRoads
                objDrvProf.Speed(5) = Streets

                ' Preferred-road weights are set for classes 1, 3, 4 and 6 only; the summary table
                ' labels them Interstate, Other, Arterial and Toll.
                objDrvProf.PreferredRoads(1) = RoadILA
                objDrvProf.PreferredRoads(3) = RoadOH
                objDrvProf.PreferredRoads(4) = RoadAR
                objDrvProf.PreferredRoads(6) = RoadTR

                objDrvProf.FuelConsumptionCity = CityMPG
                objDrvProf.FuelConsumptionHighway = HighwayMPG
                objDrvProf.FuelConsumptionUnits = CityUnits

                ' CostType 1 charges a fixed rate with DrivingCostUnits set to 0; any other value
                ' prices by fuel using CostUnits and CostFuel.
                If CostType = 1 Then
                    objDrvProf.DrivingCostUnits = 0
                    objDrvProf.DrivingCost = CostFixedRate
                Else
                    objDrvProf.DrivingCostUnits = CostUnits
                    objDrvProf.DrivingCost = CostFuel
                End If

                objDrvProf.StartTime = StartTime
                objDrvProf.EndTime = EndTime

                If StopFor = 1 Then
                    objDrvProf.IncludeRestStops = True
                Else
                    objDrvProf.IncludeRestStops = False
                End If


                ' DateDiff in minutes from midnight turns the StopAfter time into a minute count.
                ' Dividing by 1440, the minutes in a day, gives the day fraction the profile uses:
                ' 2:30 AM gives 150 / 1440 ≈ 0.104.
                objDrvProf.TimeBetweenRests = DateDiff("n", "12:00:00 AM", StopAfter) / 1440
                ' StopTime is already a minute count, so it is divided by 1440 directly: 30
                ' minutes becomes about 0.0208 of a day.
                objDrvProf.RestStopDuration = StopTime / 1440

                ' Each choice is its minute count over 1440, so "1/4 hour" is 15 / 1440 ≈ 0.0104.
                ' Text not listed here leaves flexb at 0, since it is a local that starts at 0 on
                ' each call.
                Select Case Flexibility
                    Case "1 min"
                        flexb = 0.0006944444444444445
                    Case "5 mins"
                        flexb = 0.003472222222222222
                    Case "10 mins"
                        flexb = 0.006944444444444444
                    Case "1/4 hour"
                        flexb = 0.010416666666666666
                    Case "1/2 hour"
                        flexb = 0.020833333333333332
                    Case "1 hour"
                        flexb = 0.041666666666666664
                    Case "2 hours"
                        flexb = 0.08333333333333333
                End Select


                objDrvProf.TimeFlexibility = flexb

                If FuelWarn = 1 Then
                    objDrvProf.IncludeRefuelWarnings = True
                Else
                    objDrvProf.IncludeRefuelWarnings = False
                End If
                objDrvProf.FuelTankUnits = FuelType
                objDrvProf.FuelTankCapacity = TankCapacity
                objDrvProf.TankStartLevel = FuelStart
                objDrvProf.TankWarnLevel = TankWarn

                ' Clearing MPSet means later calls skip this block and reuse the configured
                ' profile until the settings are flagged again.
                MPSet = 0

            End If

            ' The message filter and optimization are used only with four or more waypoints.
            ' filterRegistered records the registration so that Route_Done revokes it.
            If objRoute.WayPoints.Count >= 4 Then
                OleMessageFilter.Register()  'this will help with some busy server errors
                filterRegistered = True
                If RouteOptimize = 1 Then
                    ' Outputs that read WayPoints by index afterwards see the order left by
                    ' Optimize.
                    objRoute.WayPoints.Optimize()
                End If
            End If

            ' Every waypoint except the last starts a segment to the next one, so with four
            ' waypoints items 1 to 3 are set.
            For j = 1 To objRoute.WayPoints.Count - 1
                objRoute.WayPoints.Item(j).SegmentPreferences = iMPType

                If WaitFor = 1 Then
                    ' With WaitFor 1, each of these waypoints gets a stop time from StopWait,
                    ' converted to minutes and then to a day fraction the same way as
                    ' TimeBetweenRests.
                    objRoute.WayPoints.Item(j).StopTime = DateDiff("n", "12:00:00 AM", StopWait) / 1440
                End If
            Next


            ' When StopFor is 1, rest stops are reapplied on every call, even when the profile
            ' block above was skipped, so they follow the current StopTime.
            If StopFor = 1 Then
                objDrvProf.IncludeRestStops = True
                objDrvProf.RestStopDuration = StopTime / 1440
            End If

            ' For preferred routing (iMPType 2), the road weights are likewise reapplied on every
            ' call, not only when MPSet is 1.
            If iMPType = 2 Then
                objDrvProf.PreferredRoads(1) = RoadILA
                objDrvProf.PreferredRoads(3) = RoadOH
                objDrvProf.PreferredRoads(4) = RoadAR
                objDrvProf.PreferredRoads(6) = RoadTR

            End If


            objRoute.Calculate()


            ' The code treats MapPoint times as fractions of a day: they are multiplied by 24 for
            ' hours and by 24 * 60 for minutes, so 0.25 gives 6 hours or 360 minutes.
            Select Case Output
                Case 0
                    ' Distance rounded to five decimals; the summary tables label this value in
                    ' miles.
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.distance), 5)
                Case 1
                    ' The rounded distance multiplied by KM; because rounding happens first, the
                    ' product can carry more than five decimals.
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.distance), 5) * KM
                Case 2
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.drivingtime), 5) * 24 * 60
                Case 3
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.drivingtime), 5) * 24
                Case 4
                    ' The raw day fraction, rounded to five decimals.
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.drivingtime), 5)
                Case 5
                    ' Cost rounded to two decimals; Output 5 is also the one case retried when
                    ' this comes back as 0.
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.cost), 2)
                Case 6
                    ' DirArray 0 returns a one-column array that fills worksheet cells; any other
                    ' value joins everything into a single string.
                    If DirArray = 0 Then
                        ' Entries sit along the second dimension because ReDim Preserve can resize
                        ' only the last dimension. The array starts with 1000 slots (0 to 999) and
                        ' grows by 999 once j passes the upper bound.
                        ReDim dirArr(0, 999)
                        For j = 1 To objRoute.Directions.Count
                            If j > UBound(dirArr, 2) Then
                                ReDim Preserve dirArr(0, UBound(dirArr, 2) + 999)
                            End If

                            ' Directions with a distance become "start time| elapsed |instruction
                            ' (n miles)". Zero-distance entries starting with "DAY" keep only the
                            ' instruction, and others get the time and elapsed prefix without a
                            ' distance. Each entry is cut to 255 characters.
                            If objRoute.Directions(j).distance > 0 Then
                                dirArr(0, j - 1) = Microsoft.VisualBasic.Left(objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance, 2) & " |" & objRoute.Directions(j).instruction & " (" & Math.Round(objRoute.Directions(j).distance, 2) & " miles)", 255)
                            Else
                                dirArr(0, j - 1) = Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 255)
                                If UCase(Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 3)) <> "DAY" Then
                                    dirArr(0, j - 1) = Microsoft.VisualBasic.Left(objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance, 2) & " |" & objRoute.Directions(j).instruction, 255)
                                End If
                            End If
                        Next

                        ' The entries are copied into a column-shaped Fld that keeps the whole
                        ' allocated length, and slots past Directions.Count get "" so those cells
                        ' show blank. With 12 directions, Fld has 1000 rows, and rows 12 to 999
                        ' are blank.
                        ReDim Fld(UBound(dirArr, 2), 0)

                        For j = 0 To UBound(dirArr, 2)
                            If j < objRoute.Directions.Count Then
                                Fld(j, 0) = dirArr(0, j)
                            Else
                                Fld(j, 0) = ""
                            End If
                        Next
                        JALRARENRouteMP = Fld
                        'inform MapPoint that data has been saved
                        Pt.Saved = True

                        ' Array results skip the shared tail and the retry checks and go straight
                        ' to cleanup.
                        GoTo Route_Done

                    Else
                        ' In string mode each entry ends with a separator, then LF and CR, and
                        ' "DAY" entries carry only the instruction.
                        JALRARENRouteMP = ""
                        For j = 1 To objRoute.Directions.Count
                            If objRoute.Directions(j).distance > 0 Then
                                JALRARENRouteMP = JALRARENRouteMP & objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance, 2) & " |" & objRoute.Directions(j).instruction & " (" & Math.Round(objRoute.Directions(j).distance, 2) & " miles); " & ControlChars.Lf & ControlChars.Cr
                            Else
                                If UCase(Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 3)) = "DAY" Then
                                    JALRARENRouteMP = JALRARENRouteMP & objRoute.Directions(j).instruction & ";" & ControlChars.Lf & ControlChars.Cr
                                Else
                                    JALRARENRouteMP = JALRARENRouteMP & objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance, 2) & " |" & objRoute.Directions(j).instruction & ControlChars.Lf & ControlChars.Cr
                                End If
                            End If
                        Next
                    End If

                Case 7
                    If DirArray = 0 Then
                        ReDim dirArr(0, 999)
                        For j = 1 To objRoute.Directions.Count
                            If j > UBound(dirArr, 2) Then
                                ReDim Preserve dirArr(0, UBound(dirArr, 2) + 999)
                            End If

                            If objRoute.Directions(j).distance > 0 Then
                                ' The kilometre variant multiplies elapsed and segment distances
                                ' by KM before rounding and labels the unit "km".
                                dirArr(0, j - 1) = Microsoft.VisualBasic.Left(objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance * KM, 2) & " |" & objRoute.Directions(j).instruction & " (" & Math.Round(objRoute.Directions(j).distance * KM, 2) & " km)", 255)
                            Else
                                If UCase(Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 3)) = "DAY" Then
                                    dirArr(0, j - 1) = Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 255)
                                Else
                                    dirArr(0, j - 1) = Microsoft.VisualBasic.Left(objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance * KM, 2) & " |" & objRoute.Directions(j).instruction, 255)
                                End If
                                ' Zero-distance entries starting with "REFUEL" are rebuilt with
                                ' the time prefix and passed through Common.DirM2KM, replacing
                                ' what the branch above stored.
                                If UCase(Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 6)) = "REFUEL" Then
                                    dirArr(0, j - 1) = Common.DirM2KM(Microsoft.VisualBasic.Left(objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance * KM, 2) & " |" & objRoute.Directions(j).instruction, 255))
                                End If
                            End If
                        Next

                        ReDim Fld(UBound(dirArr, 2), 0)

                        For j = 0 To UBound(dirArr, 2)
                            If j < objRoute.Directions.Count Then
                                Fld(j, 0) = dirArr(0, j)
                            Else
                                Fld(j, 0) = ""
                            End If
                        Next
                        JALRARENRouteMP = Fld
                        'inform MapPoint that data has been saved
                        Pt.Saved = True

                        GoTo Route_Done

                    Else
                        JALRARENRouteMP = ""
                        For j = 1 To objRoute.Directions.Count
                            If objRoute.Directions(j).distance > 0 Then
                                JALRARENRouteMP = JALRARENRouteMP & objRoute.Directions(j).StartTime & "| " & objRoute.Directions(j).ElapsedDistance * KM & " |" & objRoute.Directions(j).instruction & " (" & Math.Round(objRoute.Directions(j).distance * KM, 2) & " km); " & ControlChars.Lf & ControlChars.Cr
                            Else
                                If UCase(Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 3)) = "DAY" Then
                                    JALRARENRouteMP = JALRARENRouteMP & objRoute.Directions(j).instruction & ";" & ControlChars.Lf & ControlChars.Cr
                                Else
                                    If UCase(Microsoft.VisualBasic.Left(objRoute.Directions(j).instruction, 6)) = "REFUEL" Then
                                        JALRARENRouteMP = JALRARENRouteMP & Common.DirM2KM(objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance * KM, 2) & " |" & objRoute.Directions(j).instruction) & ControlChars.Lf & ControlChars.Cr
                                    Else
                                        JALRARENRouteMP = JALRARENRouteMP & objRoute.Directions(j).StartTime & "| " & Math.Round(objRoute.Directions(j).ElapsedDistance * KM, 2) & " |" & objRoute.Directions(j).instruction & ControlChars.Lf & ControlChars.Cr
                                    End If
                                End If
                            End If
                        Next
                    End If

                Case 8
                    If DirArray = 0 Then
                        ' Output 8 lists the waypoint names in route order, one per row, with
                        ' exactly Count rows and no padding.
                        ReDim dirArr(0, objRoute.WayPoints.Count - 1)
                        For j = 1 To objRoute.WayPoints.Count
                            dirArr(0, j - 1) = objRoute.WayPoints.Item(j).Name
                        Next

                        ReDim Fld(UBound(dirArr, 2), 0)

                        For j = 0 To UBound(dirArr, 2)
                            Fld(j, 0) = dirArr(0, j)
                        Next
                        JALRARENRouteMP = Fld
                        'inform MapPoint that data has been saved
                        Pt.Saved = True

                        GoTo Route_Done

                    Else
                        JALRARENRouteMP = ""
                        For j = 1 To objRoute.WayPoints.Count
                            JALRARENRouteMP = JALRARENRouteMP & objRoute.WayPoints.Item(j).Name & "; " & ControlChars.Lf & ControlChars.Cr
                        Next
                    End If

                Case 9
                    ' Trip time converted to hours, as distinct from the driving time used by
                    ' Outputs 2 to 4.
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.triptime), 5) * 24

                Case 10
                    ' fv is laid out as (column, row), with column 0 the label, 1 the value and 2
                    ' the note. This lets rows be added later with ReDim Preserve on the last
                    ' dimension before fv is transposed into Fld.
                    ReDim fv(2, 4)

                    fv(0, 0) = "Distance (miles)"
                    fv(1, 0) = Math.Round(CDbl(objRoute.distance), 5)

                    ' The note in row 0 names the routing mode, and the preferred mode also lists
                    ' the four road weights.
                    If iMPType = 0 Then
                        fv(2, 0) = "Quickest Route"
                    End If
                    If iMPType = 1 Then
                        fv(2, 0) = "Shortest Route"
                    End If
                    If iMPType = 2 Then
                        fv(2, 0) = "Preferred Route, Road Type Preferences  (Interstate=" & RoadILA & ", Other=" & RoadOH & ", Arterial=" & RoadAR & ", Toll=" & RoadTR & ")"
                    End If

                    fv(0, 1) = "Trip Duration (hrs)"
                    fv(1, 1) = Math.Round(CDbl(objRoute.triptime), 5) * 24
                    '  add info about driving day.
                    fv(2, 1) = "Driving Day (Start Time: " & StartTime & ", End Time:" & EndTime & ", Flexibility: " & Flexibility & ")"
                    If StopFor = 1 Then ' Stop Driving For option was activated.
                        ' StopAfter is split into whole hours and leftover minutes. Under an hour
                        ' it is reported in minutes only. For 2:30, DateDiff gives 2 hours and 150
                        ' - 120 = 30 minutes, so the text reads "every 2 hours and 30 minutes".
                        If DateDiff("h", "12:00:00 AM", StopAfter) = 0 Then
                            fv(2, 1) = fv(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("n", "12:00:00 AM", StopAfter) & " minutes"
                        Else
                            fv(2, 1) = fv(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("h", "12:00:00 AM", StopAfter) & " hours"
                            If (DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter)) > 0 Then
                                fv(2, 1) = fv(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter) & " minutes"
                            End If
                        End If
                    End If
                    ' The per-stop wait is described the same way from StopWait. The minutes-only
                    ' form ends with "per stop.", while the hours form appends " per stop" after
                    ' the hours and any minutes.
                    If WaitFor = 1 Then
                        If DateDiff("h", "12:00:00 AM", StopWait) = 0 Then
                            fv(2, 1) = fv(2, 1) & ", Wait for " & DateDiff("n", "12:00:00 AM", StopWait) & " minutes per stop."
                        Else
                            fv(2, 1) = fv(2, 1) & ", Wait For " & DateDiff("h", "12:00:00 AM", StopWait) & " hours"
                            If (DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait)) > 0 Then
                                fv(2, 1) = fv(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait) & " minutes"
                            End If
                            fv(2, 1) = fv(2, 1) & " per stop"
                        End If
                    End If

                    fv(0, 2) = "Driving Time (hrs)"
                    fv(1, 2) = Math.Round(CDbl(objRoute.drivingtime), 5) * 24
                    fv(2, 2) = "Speeds in mph (Interstate=" & InterstateHighway & ", Limited Access=" & LimitedAccess & ", Other=" & OtherHighway & ", Arterial=" & ArterialRoads & ", Streets=" & Streets & ")"

                    fv(0, 3) = "Cost ($)"
                    fv(1, 3) = Math.Round(CDbl(objRoute.cost), 2)
                    ' The cost note depends on CostType. For fuel pricing, CostUnits picks the
                    ' price unit and CityUnits the consumption unit, and values outside the listed
                    ' cases leave that part empty.
                    If CostType = 1 Then
                        fv(2, 3) = "Fixed Rate=" & CostFixedRate & " per mile"
                    Else
                        Select Case CostUnits
                            Case 1
                                FuelCostStr = "Fuel Cost=" & CostFuel & " per Liter"
                            Case 2
                                FuelCostStr = "Fuel Cost=" & CostFuel & " per U.S. Gallon"
                            Case 3
                                FuelCostStr = "Fuel Cost=" & CostFuel & " per U.K. Gallon"
                        End Select
                        Select Case CityUnits
                            Case 1
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 100 KM, " & FuelCostStr
                            Case 2
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 10 KM, " & FuelCostStr
                            Case 3
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.S. Gallon, " & FuelCostStr
                            Case 4
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.K. Gallon, " & FuelCostStr
                        End Select
                        FuelCostStr = ""

                    End If
                    fv(0, 4) = "WayPoints"
                    fv(1, 4) = objRoute.WayPoints.Count & " WayPoints"
                    ' The table says "Optimized" only when RouteOptimize is 1 and there are four
                    ' or more waypoints, the same condition under which Optimize ran above.
                    If RouteOptimize = 1 And objRoute.WayPoints.Count >= 4 Then
                        fv(2, 4) = "Optimized"
                    Else
                        fv(2, 4) = "Not Optimized"
                    End If
                    ' iLength is the last row index: 4 for the five fixed rows, or 4 + Count when
                    ' waypoints are listed. With 3 waypoints it becomes 7, so Fld gets 8 rows by 3
                    ' columns.
                    iLength = 4
                    If WayPointList = 1 Then
                        ReDim Preserve fv(2, 4 + objRoute.WayPoints.Count)
                        For j = 1 To objRoute.WayPoints.Count
                            fv(0, 4 + j) = "WayPoint " & j
                            fv(1, 4 + j) = objRoute.WayPoints.Item(j).Name
                            fv(2, 4 + j) = ""
                        Next
                        iLength = 4 + objRoute.WayPoints.Count
                    End If

                    ' Fld is (row, column), so the worksheet receives label, value and note side
                    ' by side in each row.
                    ReDim Fld(iLength, 2)

                    For j = 0 To iLength
                        Fld(j, 0) = fv(0, j)
                        Fld(j, 1) = fv(1, j)
                        Fld(j, 2) = fv(2, j)
                    Next
                    JALRARENRouteMP = Fld
                    'inform MapPoint that data has been saved
                    Pt.Saved = True

                    GoTo Route_Done

                ' The kilometre summary has the same rows as Output 10. Here distance is
                ' multiplied by KM, and speeds are shown as KM times each mph setting, rounded to
                ' whole numbers.
                Case 11
                    ReDim fv(2, 4)

                    fv(0, 0) = "Distance (km)"
                    fv(1, 0) = Math.Round(CStr(objRoute.distance) * KM, 5)


                    If iMPType = 0 Then
                        fv(2, 0) = "Quickest Route"
                    End If
                    If iMPType = 1 Then
                        fv(2, 0) = "Shortest Route"
                    End If
                    If iMPType = 2 Then
                        fv(2, 0) = "Preferred Route, Road Type Preferences  (Interstate=" & RoadILA & ", Other=" & RoadOH & ", Arterial=" & RoadAR & ", Toll=" & RoadTR & ")"
                    End If

                    fv(0, 1) = "Trip Duration (hrs)"
                    fv(1, 1) = Math.Round(CDbl(objRoute.triptime), 5) * 24
                    '  add info about driving day.

                    fv(2, 1) = "Driving Day (Start Time: " & StartTime & ", End Time:" & EndTime & ", Flexibility: " & Flexibility & ")"
                    If StopFor = 1 Then ' Stop Driving For option was activated.
                        If DateDiff("h", "12:00:00 AM", StopAfter) = 0 Then
                            fv(2, 1) = fv(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("n", "12:00:00 AM", StopAfter) & " minutes"
                        Else
                            fv(2, 1) = fv(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("h", "12:00:00 AM", StopAfter) & " hours"
                            If (DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter)) > 0 Then
                                fv(2, 1) = fv(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter) & " minutes"
                            End If
                        End If
                    End If
                    If WaitFor = 1 Then
                        If DateDiff("h", "12:00:00 AM", StopWait) = 0 Then
                            fv(2, 1) = fv(2, 1) & ", Wait for " & DateDiff("n", "12:00:00 AM", StopWait) & " minutes per stop."
                        Else
                            fv(2, 1) = fv(2, 1) & ", Wait For " & DateDiff("h", "12:00:00 AM", StopWait) & " hours"
                            If (DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait)) > 0 Then
                                fv(2, 1) = fv(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait) & " minutes"
                            End If
                            fv(2, 1) = fv(2, 1) & " per stop"
                        End If
                    End If

                    fv(0, 2) = "Driving Time (hrs)"
                    fv(1, 2) = Math.Round(CDbl(objRoute.drivingtime), 5) * 24
                    fv(2, 2) = "Speeds in kph (Interstate= " & Math.Round(KM * InterstateHighway, 0) & ", Limited Access=" & Math.Round(KM * LimitedAccess, 0) & ", Other=" & Math.Round(KM * OtherHighway, 0) & ", Arterial=" & Math.Round(KM * ArterialRoads, 0) & ", Streets=" & Math.Round(KM * Streets, 0) & ")"

                    fv(0, 3) = "Cost ($)"
                    fv(1, 3) = Math.Round(CDbl(objRoute.cost), 2)
                    If CostType = 1 Then
                        fv(2, 3) = "Fixed Rate=" & CostFixedRate & " per mile"
                    Else
                        Select Case CostUnits
                            Case 1
                                FuelCostStr = "Fuel Cost=" & CostFuel & " per Liter"
                            Case 2
                                FuelCostStr = "Fuel Cost=" & CostFuel & " per U.S. Gallon"
                            Case 3
                                FuelCostStr = "Fuel Cost=" & CostFuel & " per U.K. Gallon"
                        End Select
                        Select Case CityUnits
                            Case 1
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 100 KM, " & FuelCostStr
                            Case 2
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 10 KM, " & FuelCostStr
                            Case 3
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.S. Gallon, " & FuelCostStr
                            Case 4
                                fv(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.K. Gallon, " & FuelCostStr
                        End Select
                    End If
                    fv(0, 4) = "WayPoints"
                    fv(1, 4) = objRoute.WayPoints.Count & " WayPoints"
                    If RouteOptimize = 1 And objRoute.WayPoints.Count >= 4 Then
                        fv(2, 4) = "Optimized"
                    Else
                        fv(2, 4) = "Not Optimized"
                    End If
                    iLength = 4
                    If WayPointList = 1 Then
                        ReDim Preserve fv(2, 4 + objRoute.WayPoints.Count)
                        For j = 1 To objRoute.WayPoints.Count
                            fv(0, 4 + j) = "WayPoint " & j
                            fv(1, 4 + j) = objRoute.WayPoints.Item(j).Name
                            fv(2, 4 + j) = ""
                        Next
                        iLength = 4 + objRoute.WayPoints.Count
                    End If

                    ReDim Fld(iLength, 2)

                    For j = 0 To iLength
                        Fld(j, 0) = fv(0, j)
                        Fld(j, 1) = fv(1, j)
                        Fld(j, 2) = fv(2, j)
                    Next
                    JALRARENRouteMP = Fld
                    'inform MapPoint that data has been saved
                    Pt.Saved = True

                    GoTo Route_Done
                ' Output values not listed return the distance, exactly as Output 0 does.
                Case Else
                    JALRARENRouteMP = Math.Round(CDbl(objRoute.distance), 5)
            End Select

            ' Only scalar and string outputs reach this point, because array outputs have already
            ' left through Route_Done.
            objRoute = Nothing

            'inform MapPoint that data has been saved
            Pt.Saved = True

            ' If no branch produced a value, the call waits half a second and rebuilds the route
            ' once from RunAgain; a second empty result becomes a message instead.
            If JALRARENRouteMP Is Nothing Then
                If j2 = 1 Then
                    j2 = j2 + 1
                    Pt = Nothing
                    System.Threading.Thread.Sleep(500)
                    GoTo RunAgain
                Else
                    JALRARENRouteMP = "No data returned. Please try again."

                End If
            End If

            ' A zero cost for Output 5 also gets the single retry if it has not been used yet;
            ' after that, the zero is returned as it is.
            If Output = 5 Then
                If j2 = 1 And JALRARENRouteMP = 0 Then
                    j2 = j2 + 1
                    Pt = Nothing
                    System.Threading.Thread.Sleep(500)
                    GoTo RunAgain
                End If
            End If

' Cleanup for calculated routes: the message filter is revoked only when this call registered it,
' and the map reference is released.
Route_Done:
            If filterRegistered = True Then OleMessageFilter.Revoke() 'reset the busy server
            Pt.Saved = True
            Pt = Nothing

' Validation failures jump here and skip the Revoke above. This cannot leave a filter registered,
' because every such jump comes before the filter is registered and filterRegistered is still
' False.
Add_regions:
            Return JALRARENRouteMP

        Catch ex As Exception
            ' Error 429 is what CreateObject raises when the object cannot be created, and it is
            ' reported here as MapPoint missing. Other exceptions return their message prefixed
            ' with the function's qualified name.
            If Err.Number = 429 Then
                JALRARENRouteMP = "Microsoft MapPoint Not Installed!"
            Else
                JALRARENRouteMP = "ZalvaRa.JALRARENRouteMP:" & ex.Message
            End If
            Return JALRARENRouteMP
        Finally
            ' This runs on every exit from the Try, including errors, and releases the map only if
            ' an earlier step has not already done so.
            If Not (Pt Is Nothing) Then
                Pt.Saved = True
                Pt = Nothing
            End If
            ' DoEvents lets Excel process pending window messages before the function returns.
            System.Windows.Forms.Application.DoEvents()
        End Try

    End Function
#End Region


End Class
