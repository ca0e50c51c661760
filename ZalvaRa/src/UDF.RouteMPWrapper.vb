' Computes a driving route through a list of waypoints with a MapPoint automation instance and
' returns, according to Output, a distance, a time, a cost, turn-by-turn directions, the waypoint
' names or a labelled summary table, or else a message string. A call passes the license and demo
' checks first. It then reuses, restarts or creates the shared instance held in objappMP, adds
' each waypoint as a found address or a "lat|long" location, applies the driver profile cached in
' objDrvProf, optionally optimizes, calculates and formats the result. State kept between calls in
' shared fields includes the instance, the profile, the calculation count MPCalc_num, the last
' region MapPoint_Global, the MPSet flag and the demo counter Drive_cnt. Array outputs, address
' failures and too few waypoints leave by labels that skip the single retry made when a result is
' empty or a cost is zero, while any exception becomes a message string in the Catch and the
' Finally block releases the map.
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.Utilities.JALRARENCalc
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.AccountManager

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

#Region "Map Point Functions"
    ''' <summary>
    ''' The function has no As clause, so it returns Object: a Double, a String, or a
    ''' two-dimensional Object array for the directions, waypoint and summary outputs. iMPType is
    ''' copied to the SegmentPreferences of each waypoint but the last and also picks the route
    ''' label in the summaries. Output picks one of the cases 0 to 11, and any other value is
    ''' treated like 0. WPoints is enumerated with For Each, so it may hold ranges, single values or
    ''' both.
    ''' </summary>
    Public Function JALRARENRouteMPWrapper(ByVal iMPType As Integer, ByVal Output As Integer, ByVal WPoints As Object)

        'JALRARENRouteMP2: Added Waypoint optimization, 11/4/2011
        'JALRARENRouteMP2: Added Route Optimization Options  1/27/2010
        'JALRARENRouteMP2: Added Optimization Capability  1/6/2010

        'iMPType 
        '0 = Quickest Route
        '1 = Shortest Route
        '2 = Trucking Route (Preferred)

        'WPoints: WayPoint Input


        'Declare Variables

        Dim objMap, objRoute
        ' Counts accepted waypoints starting from 1, so after the loop it is one more than the
        ' number added. Blank or rejected cells never advance it, and the error messages use its
        ' current value as the position, e.g. a failure after two accepted addresses reports
        ' "Address3".
        Dim ctr As Integer
        ' Holds the region selection, read once from MapPoint for this call, so the restart test,
        ' the CreateObject choice and the error-message wording all see the same value.
        Dim MapPoint_Globaltmp As Integer

        Dim bWPointViaMapPoint As Boolean
        Dim pipePos
        Dim dlat As Double
        Dim dlong As Double
        ' Assigned only for address entries; a coordinate entry leaves the previous value in
        ' place, which has no effect because the coordinate flag alone admits that entry.
        Dim resultsQuality As Object

        Dim objDirBreaks As Object = Nothing
        Dim redisval As Object

        ' True only once the message filter has been registered for this call, so the Revoke after
        ' SkipXXXStep never runs without a matching Register.
        Dim filterRegistered As Boolean

        Dim struri As String = ""

        Dim vAddress As String
        Dim fuelCostText As String
        Dim bWPointCoord As Boolean
        ' Fraction of a day taken from the Flexibility label when the profile is rebuilt; as a
        ' local Double it starts at 0 on each call.
        Dim timeFlexibility As Double

        Dim vOutput As Object
        Dim iValue As Long
        ' Last column index of vOutput that is copied out: 4 for the five fixed items, or 4 plus
        ' the waypoint count when WayPointList is 1.
        Dim ArrayLevel As Long

        Dim vResult


        '******************Check Flag to see if Evaluation Timeout has expired******************

        If DataProvided = Nothing Then

            ' SetLicense runs only when DataProvided has no value yet; the label checks below then
            ' read the value it leaves.
            SetLicense()

        End If

        ' Each gate returns its message as the cell value and leaves before any MapPoint work or
        ' any change to the demo counter.
        If DataProvided = "Trial Period Has Ended" Then

            JALRARENRouteMPWrapper = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function

        End If


        ' Editions named by exactly these labels stop here; any other label continues to the demo
        ' check.
        If DataProvided = "Basic ZipCode Data Lite" Or DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data Free" Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population" Then

            JALRARENRouteMPWrapper = "This feature is not included with the version you purchased.  Please upgrade."
            Exit Function

        End If

        If IsRegistered = False Then

            ' The counter is raised before the comparison, so with UniversalDemoLimit at 5 the
            ' first five calls compute and the sixth and later return the limit message; calls
            ' that later fail on an address still count.
            Drive_cnt = Drive_cnt + 1
            If Drive_cnt > UniversalDemoLimit Then
                JALRARENRouteMPWrapper = String.Format("Demo Limited to {0} Route Calculations. No Limit in Registered Version.", UniversalDemoLimit)

                Exit Function
            End If

        End If

        ' Every COM call below sits inside this Try, so a failure in creation, search or
        ' calculation comes back as a message string rather than as an Excel error value.
        Try

            ' JALRARENRouteMP2: Modified to force a new instance of MapPoint to be run periodically
            MPCalc_num = MPCalc_num + 1
            MapPoint_Globaltmp = MapPoint
            If objappMP IsNot Nothing Then
                ' When the region setting has changed since the previous call, the held instance
                ' is shut down so that the creation block below starts one with the ProgID for the
                ' new region.
                If MapPoint_Globaltmp <> MapPoint_Global Then
                    ' Marking the map as saved before Quit lets the instance close without
                    ' stopping to ask about saving the route built on it.
                    objappMP.ActiveMap.Saved = True
                    objappMP.Quit()
                    objappMP = Nothing
                    ' Clearing the profile forces it to be rebuilt from settings below for the
                    ' new instance.
                    objDrvProf = Nothing
                End If
            End If
            ' Remembers this call's region for the comparison on the next call, whether or not an
            ' instance was replaced.
            MapPoint_Global = MapPoint_Globaltmp


            bWPointViaMapPoint = (MPSet <> 0)

            Dim bRestart As Boolean = (MPRestart <> 0)
            Dim dRestartNum As Double = RestartNum
            ' The instance is restarted once RestartNum calculations have run since it was
            ' created. MPCalc_num is reset to 0 when the instance is created below, so the
            ' count starts again with each new instance.
            If objappMP IsNot Nothing And bRestart Then
                ' Example: with RestartNum at 50, the call that creates an instance leaves
                ' MPCalc_num at 0, the next 49 calls reuse it as the count climbs to 49, and the
                ' call that brings the count to 50 quits it, so a fresh instance is created within
                ' that same call.
                If MPCalc_num >= dRestartNum Then
                    objappMP.ActiveMap.Saved = True
                    objappMP.Quit()
                    objappMP = Nothing
                    objDrvProf = Nothing
                    ' Waits two seconds after Quit before the creation block below starts a new
                    ' instance.
                    System.Threading.Thread.Sleep(2000)
                End If
            End If


            ' Created only when no instance is held, either on the first call or after one of the
            ' shutdowns above; otherwise the existing instance and its map are reused.
            If objappMP Is Nothing Then

                ' Matches the "is ambiguous or invalid" messages below: 1 is North America and 2
                ' is Europe. Any other value creates nothing, and the Units assignment below then
                ' throws into the Catch.
                Select Case MapPoint_Globaltmp

                    Case 0

                        ' CreateObject raises Visual Basic error 429 when the ProgID cannot be
                        ' created, which the Catch turns into the not-installed message.
                        objappMP = CreateObject("MapPoint.Application")

                    Case 1

                        objappMP = CreateObject("MapPoint.Application.NA")

                    Case 2

                        objappMP = CreateObject("MapPoint.Application.EU")

                End Select

                ' Set once per new instance; the outputs below treat route distances as miles and
                ' scale them by KM where kilometers are wanted.
                objappMP.Units = 0

                MPCalc_num = 0

                ' A European instance sets MPVersion_Val to 1, which turns off the short ZIP
                ' padding with FormatZip below.
                If InStr(1, objappMP.Caption, "Europe") > 0 Then
                    MPVersion_Val = 1
                Else
                    MPVersion_Val = 0
                End If
            End If


            Dim mpLoop As Integer

            ' Both are set before the retry label, so a jump back to trydifferentmp keeps mpLoop
            ' at 2, which blocks any further retry.
            mpLoop = 1
            filterRegistered = False
' The empty-result and zero-cost retries below jump back here. The route is cleared and rebuilt
' from WPoints, and the demo counter is not charged again. mpLoop allows only one retry.
trydifferentmp:

            ' The map is fetched on each pass because the retry paths release objMap before
            ' jumping back.
            objMap = objappMP.ActiveMap
            ctr = 1

            objRoute = objMap.Activeroute
            ' The shared instance keeps the previous call's route, so clearing it here stops old
            ' waypoints from joining this one.
            objRoute.Clear()

            Dim arrAddTmp

            ' Each element is either an Excel Range, whose cells are read one by one, or a plain
            ' value used as it stands; both paths add waypoints in the order they are met.
            For Each arrAddTmp In WPoints


                If TypeOf arrAddTmp Is Excel.Range Then

                    '**v6.0.3 ************************************************
                    '**New way to handle Nested Loops
                    '**Not needed explicit binding to excel

                    For Each vResult In arrAddTmp
                        '**********************************************************

                        vAddress = Trim(vResult.value)
                        ' Text that ChkWpoint rejects is blanked, so it is skipped exactly like an
                        ' empty cell and is not counted.
                        If ChkWpoint(vAddress) = False Then
                            vAddress = ""
                        End If

                        ' Blank cells are passed over without advancing ctr, so a selection with
                        ' gaps still yields consecutive waypoints and position numbers.
                        If vAddress <> "" Then

                            'Format Zipcodes without losing leading zeros if Excel Converted to Numeric or German Geo Numeric Fiels and loss of leading Zeros
                            If Len(vAddress) < 5 And MPVersion_Val = 0 Then
                                ' Applied only when the instance caption did not contain "Europe";
                                ' e.g. a ZIP that Excel stored as the number 2134 has four
                                ' characters and goes through FormatZip.
                                vAddress = FormatZip(vAddress)
                            End If

                            bWPointCoord = False
                            ' Text holding a pipe is tried as "latitude|longitude": for
                            ' "40.7|-74.0" the pipe is at position 5, Left gives "40.7" and Right
                            ' takes the last 10 - 5 = 5 characters, "-74.0".
                            pipePos = InStr(1, vAddress, "|")
                            If pipePos > 0 Then

                                dlat = Trim(Left(vAddress, pipePos - 1))
                                dlong = Trim(Right(vAddress, Len(vAddress) - pipePos))
                                If IsNumeric(dlat) = True And IsNumeric(dlong) = True Then
                                    dlat = CDbl(dlat)
                                    dlong = CDbl(dlong)
                                    ' Values outside ±90 latitude or ±180 longitude keep the flag
                                    ' False, so the whole text, pipe included, is then searched as
                                    ' an address.
                                    If dlat < -90 Or dlat > 90 Or dlong < -180 Or dlong > 180 Then
                                        bWPointCoord = False
                                    Else
                                        bWPointCoord = True
                                    End If
                                Else
                                    bWPointCoord = False
                                End If
                            End If

                            If bWPointCoord = False Then 'it's an address
                                ' Only quality values 1 and 2 are accepted. FindResults is run
                                ' again below and its first match becomes the waypoint.
                                resultsQuality = objMap.FindResults(vAddress).ResultsQuality
                            End If

                            ' Coordinates bypass the quality test entirely and are placed with
                            ' GetLocation at the parsed values.
                            If resultsQuality = 1 Or resultsQuality = 2 Or bWPointCoord = True Then

                                If bWPointCoord = False Then
                                    objRoute.WayPoints.Add(objMap.FindResults(vAddress).Item(1))
                                Else
                                    objRoute.WayPoints.Add(objMap.GetLocation(dlat, dlong, 1))
                                End If

                            Else '3 means can not find in MapPoint Database

                                ' The failure message depends on the region; e.g. a failing
                                ' "Springfield" after one accepted address on a North America
                                ' instance returns "Address2 is ambiguous or invalid in MapPoint
                                ' North America (Springfield)".
                                Select Case MapPoint_Globaltmp

                                    Case 0

                                        JALRARENRouteMPWrapper = "Address" & CStr(ctr) & " is ambiguous or invalid"

                                    Case 1

                                        JALRARENRouteMPWrapper = "Address" & CStr(ctr) & " is ambiguous or invalid in MapPoint North America"

                                    Case 2

                                        JALRARENRouteMPWrapper = "Address" & CStr(ctr) & " is ambiguous or invalid in MapPoint Europe"

                                End Select


                                objMap.Saved = True
                                JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & " (" & vAddress & ")"
                                ' Leaves for SkipStep, past the filter revoke and the retry
                                ' checks; no filter has been registered at this point, and the
                                ' Finally block releases objMap.
                                GoTo SkipStep

                            End If
                            ' Advanced only after a waypoint has actually been added to the route.
                            ctr = ctr + 1

                        End If

                    Next

                    '***********************************************************************************
                    ' End v6.0.3
                    '***********************************************************************************

                Else

                    'Format Zipcodes without losing leading zeros if Excel Converted to Numeric or German Geo Numeric Fiels and loss of leading Zeros
                    If Len(arrAddTmp) < 5 And MPVersion_Val = 0 Then
                        ' Plain values follow the same coordinate and address rules as cells, but
                        ' they reach this point without Trim, ChkWpoint or the empty-value skip.
                        arrAddTmp = FormatZip(arrAddTmp)
                    End If

                    bWPointCoord = False
                    pipePos = InStr(1, arrAddTmp, "|")
                    If pipePos > 0 Then

                        dlat = Trim(Left(arrAddTmp, pipePos - 1))
                        dlong = Trim(Right(arrAddTmp, Len(arrAddTmp) - pipePos))
                        If IsNumeric(dlat) = True And IsNumeric(dlong) = True Then
                            dlat = CDbl(dlat)
                            dlong = CDbl(dlong)
                            If dlat < -90 Or dlat > 90 Or dlong < -180 Or dlong > 180 Then
                                bWPointCoord = False
                            Else
                                bWPointCoord = True
                            End If
                        Else
                            bWPointCoord = False
                        End If
                    End If

                    If bWPointCoord = False Then 'it's an address
                        resultsQuality = objMap.FindResults(arrAddTmp).ResultsQuality
                    End If

                    If resultsQuality = 1 Or resultsQuality = 2 Or bWPointCoord = True Then

                        If bWPointCoord = False Then
                            objRoute.WayPoints.Add(objMap.FindResults(arrAddTmp).Item(1))
                        Else
                            objRoute.WayPoints.Add(objMap.GetLocation(dlat, dlong, 1))
                        End If
                    Else '3 means can not find in MapPoint Database

                        Select Case MapPoint_Globaltmp

                            Case 0

                                JALRARENRouteMPWrapper = "Address" & CStr(ctr) & " is ambiguous or invalid"

                            Case 1

                                JALRARENRouteMPWrapper = "Address" & CStr(ctr) & " is ambiguous or invalid in MapPoint North America"

                            Case 2

                                JALRARENRouteMPWrapper = "Address" & CStr(ctr) & " is ambiguous or invalid in MapPoint Europe"

                        End Select


                        objMap.Saved = True
                        ' ToString is used because arrAddTmp is an Object here, not the trimmed
                        ' String of the cell path.
                        JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & " (" & arrAddTmp.ToString() & ")"
                        GoTo SkipStep

                    End If
                    ctr = ctr + 1

                End If


            Next arrAddTmp


            ' ctr starts at 1, so a value under 3 means fewer than two waypoints were added; e.g.
            ' one valid address and two blank cells leave ctr at 2 and return this message.
            If ctr < 3 Then
                JALRARENRouteMPWrapper = "You must have at least two valid addresses."
                objMap.Saved = True
                GoTo SkipStep
            End If


            ' The driver profile is cached across calls. It is reapplied only when MPSet is 1 or
            ' the cache was cleared by a restart or region change. MPSet is reset to 0 at the end
            ' of this block so later calls reuse it.
            If (MPSet = 1) Or (objDrvProf Is Nothing) Then

                ' The profile object is taken from the route only when nothing is cached, so
                ' settings written to it persist across calls on the same instance.
                If objDrvProf Is Nothing Then objDrvProf = objMap.Activeroute.DriverProfile

                ' The five speed settings fill slots 1 to 5 in this order; they are the same
                ' values the Output 10 summary prints as mph and Output 11 scales by KM.
                objDrvProf.Speed(1) = InterstateHighway
                objDrvProf.Speed(2) = LimitedAccess
                objDrvProf.Speed(3) = OtherHighway
                objDrvProf.Speed(4) = ArterialRoads
                objDrvProf.Speed(5) = Streets

                'Load Only those Roads an 18 wheel tractor trailer has access to

                objDrvProf.PreferredRoads(1) = RoadILA
                ' Slots 1, 3, 4 and 6 take the road-type settings, and slots 2 and 5 are left as
                ' the instance has them. The same four are set again after the waypoint loop on
                ' every call with iMPType 2.
                objDrvProf.PreferredRoads(3) = RoadOH
                objDrvProf.PreferredRoads(4) = RoadAR
                objDrvProf.PreferredRoads(6) = RoadTR


                ' City and highway consumption share one unit setting, CityUnits, which the
                ' summaries also use to label both figures.
                objDrvProf.FuelConsumptionCity = CityMPG
                objDrvProf.FuelConsumptionHighway = HighwayMPG
                objDrvProf.FuelConsumptionUnits = CityUnits

                ' CostType 1 applies the fixed rate, and any other value prices the route by
                ' CostFuel in CostUnits; the summaries print the fixed rate or the fuel price to
                ' match.
                If CostType = 1 Then  'Fixed Rate

                    objDrvProf.DrivingCostUnits = 0
                    objDrvProf.DrivingCost = CostFixedRate


                Else

                    objDrvProf.DrivingCostUnits = CostUnits
                    objDrvProf.DrivingCost = CostFuel

                End If

                objDrvProf.StartTime = StartTime
                objDrvProf.EndTime = EndTime

                ' StopFor 1 turns rest stops on, and any other value turns them off in the cached
                ' profile.
                If StopFor = 1 Then
                    objDrvProf.IncludeRestStops = True
                Else
                    objDrvProf.IncludeRestStops = False
                End If

                ' Times go to the profile as fractions of a day: the minutes from midnight to
                ' StopAfter are divided by 1440, so 4:30 gives 270 / 1440 = 0.1875, and a StopTime
                ' of 30 minutes gives 30 / 1440 ≈ 0.0208.
                objDrvProf.TimeBetweenRests = DateDiff("n", "12:00:00 AM", StopAfter) / 1440
                objDrvProf.RestStopDuration = StopTime / 1440

                ' The text must match one of these labels exactly. Anything else leaves
                ' timeFlexibility at 0 for this call. For example, "1/4 hour" gives 15 / 1440 ≈
                ' 0.0104 day.
                Select Case Flexibility

                    Case "1 min"
                        timeFlexibility = 1.0 / 1440.0
                    Case "5 mins"
                        timeFlexibility = 5.0 / 1440.0
                    Case "10 mins"
                        timeFlexibility = 10.0 / 1440.0
                    Case "1/4 hour"
                        timeFlexibility = 15.0 / 1440.0
                    Case "1/2 hour"
                        timeFlexibility = 30.0 / 1440.0
                    Case "1 hour"
                        timeFlexibility = 60.0 / 1440.0
                    Case "2 hours"
                        timeFlexibility = 120.0 / 1440.0

                End Select

                objDrvProf.TimeFlexibility = timeFlexibility

                ' FuelWarn 1 turns refuel warnings on, and any other value turns them off.
                If FuelWarn = 1 Then
                    objDrvProf.IncludeRefuelWarnings = True
                Else
                    objDrvProf.IncludeRefuelWarnings = False
                End If

                ' Tank capacity, start level and warning level are passed unconverted, in the
                ' units given by FuelType.
                objDrvProf.FuelTankUnits = FuelType
                objDrvProf.FuelTankCapacity = TankCapacity
                objDrvProf.TankStartLevel = FuelStart
                objDrvProf.TankWarnLevel = TankWarn

                MPSet = 0

            End If


            ' Optimization is only attempted from four waypoints up. The summaries of Output 10
            ' and 11 report "Optimized" under the same test, so they must change together.
            ' filterRegistered records that Register ran, so Revoke at SkipXXXStep runs only then.
            If objRoute.WayPoints.Count >= 4 Then

                OleMessageFilter.Register()
                filterRegistered = True

                ' Optimize may change the waypoint order. The names later read for Output 8 and
                ' for the WayPointList rows come from the route after this step, so they follow
                ' the new order.
                If RouteOptimize = 1 Then objRoute.WayPoints.Optimize()

            End If

            ' Preferences and waits are set on each waypoint except the last, since each segment
            ' begins at a waypoint; e.g. with three waypoints, items 1 and 2 are set.
            For iValue = 1 To objRoute.WayPoints.Count - 1
                objRoute.WayPoints.Item(iValue).SegmentPreferences = iMPType

                If WaitFor = 1 Then
                    ' This converts a time of day to a fraction of a day, as for TimeBetweenRests
                    ' above. For example, 0:45 gives 45 / 1440 ≈ 0.03125.
                    objRoute.WayPoints.Item(iValue).StopTime = DateDiff("n", "12:00:00 AM", StopWait) / 1440
                End If

            Next

            ' These are applied on every call, even when the cached profile was not rebuilt
            ' above.
            If StopFor = 1 Then
                objDrvProf.IncludeRestStops = True
                objDrvProf.RestStopDuration = StopTime / 1440
            End If

            ' Reapplies the road-type preferences on every call with iMPType 2, so a cached
            ' profile picks up changes to RoadILA, RoadOH, RoadAR and RoadTR even when MPSet is 0.
            If iMPType = 2 Then
                objDrvProf.PreferredRoads(1) = RoadILA
                objDrvProf.PreferredRoads(3) = RoadOH
                objDrvProf.PreferredRoads(4) = RoadAR
                objDrvProf.PreferredRoads(6) = RoadTR
            End If

            ' Waypoints, preferences and the profile must all be in place before this call. The
            ' outputs below read distance, times, cost, directions and waypoint names from the
            ' calculated route.
            objRoute.Calculate()

            ' Outputs 0 to 5 and 9 return one number, 6 to 8 return directions or names as an
            ' array or as text, and 10 and 11 return a summary table.
            Select Case Output
                Case 0
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.distance), 5)
                Case 1
                    ' Rounded before multiplying by KM, so the kilometer value is not itself
                    ' limited to five decimals.
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.distance), 5) * KM
                Case 2
                    ' Driving time comes in days, and times 24 × 60 gives minutes, e.g. 0.125 day
                    ' gives 180 minutes. Outputs 3 and 4 return the same figure in hours and in
                    ' days.
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.drivingtime), 5) * 24 * 60
                Case 3
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.drivingtime), 5) * 24
                Case 4
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.drivingtime), 5)
                Case 5
                    ' Rounded to two decimals. Output 5 is the only output retried when it comes
                    ' back as 0.
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.cost), 2)
                Case 6

                    'v6.1
                    'this return 1000 columns x 1 row

                    If DirArray = 0 Then
                        ' The list is built one row wide and transposed below because ReDim
                        ' Preserve can only grow the last dimension. It starts with 1000 columns
                        ' and grows by 999 whenever iValue passes the upper bound.
                        objDirBreaks = New Object(0, 999) {}


                        For iValue = 1 To CLng(objRoute.Directions.Count)
                            ' For example, at the 1000th direction the upper bound goes from 999
                            ' to 1998 before the entry at index 999 is written.
                            If iValue > UBound(objDirBreaks, 2) Then
                                ReDim Preserve objDirBreaks(0, UBound(objDirBreaks, 2) + 999)
                            End If
                            ' Lines with a distance read "StartTime| elapsed |instruction
                            ' (distance miles)", with both distances rounded to two decimals and
                            ' the whole entry cut to 255 characters.
                            If objRoute.Directions(iValue).distance > 0 Then 'A Distance Value
                                objDirBreaks(0, iValue - 1) = Left(objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance, 2) _
                                & " |" & objRoute.Directions(iValue).instruction & " (" & Math.Round(objRoute.Directions(iValue).distance, 2) & " miles)", 255)

                            Else 'instruction not a distance value

                                ' Lines without a distance are first stored as the bare
                                ' instruction; those not beginning with "DAY", in any letter case,
                                ' are then overwritten with the start time and elapsed distance in
                                ' front.
                                objDirBreaks(0, iValue - 1) = Left(objRoute.Directions(iValue).instruction, 255)

                                If UCase(Left(objRoute.Directions(iValue).instruction, 3)) <> "DAY" Then 'Don't Parse the Starting Address Line
                                    objDirBreaks(0, iValue - 1) = Left(objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance, 2) _
                                    & " |" & objRoute.Directions(iValue).instruction, 255)
                                End If
                            End If
                        Next

                        ' Rows past the last direction are filled with empty strings, so the
                        ' unused part of the buffer comes back blank; e.g. 12 directions give 1000
                        ' rows with text in rows 0 to 11.
                        redisval = New Object(UBound(objDirBreaks, 2), 0) {}

                        For iValue = 0 To UBound(objDirBreaks, 2)

                            If iValue < objRoute.Directions.Count Then
                                redisval(iValue, 0) = objDirBreaks(0, iValue)
                            Else
                                redisval(iValue, 0) = ""
                            End If
                        Next

                        'Output as Array of Strings
                        JALRARENRouteMPWrapper = redisval
                        objMap.Saved = True
                        ' This skips the empty-result and zero-cost retry checks below.
                        GoTo SkipXXXStep

                    Else 'DirArray = 1, Return Value as CDelimited String

                        ' The text form has no length cut. Distance lines end with "; " and "DAY"
                        ' lines with ";", each followed by Chr(10) and Chr(13); other lines end
                        ' with just that pair.
                        JALRARENRouteMPWrapper = ""
                        'Output as Single String with Destinations Defined

                        For iValue = 1 To CLng(objRoute.Directions.Count)
                            'v6.1
                            If objRoute.Directions(iValue).distance > 0 Then 'A Distance Value
                                JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance, 2) _
                                & " |" & objRoute.Directions(iValue).instruction & " (" & Math.Round(objRoute.Directions(iValue).distance, 2) & " miles); " & Chr(10) & Chr(13)

                            Else 'instruction not a distance value
                                If UCase(Left(objRoute.Directions(iValue).instruction, 3)) = "DAY" Then
                                    JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.Directions(iValue).instruction & ";" & Chr(10) & Chr(13)

                                Else
                                    JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance, 2) _
                                    & " |" & objRoute.Directions(iValue).instruction & Chr(10) & Chr(13)
                                End If
                            End If
                        Next
                    End If


                Case 7

                    If DirArray = 0 Then
                        objDirBreaks = New Object(0, 999) {}

                        For iValue = 1 To CLng(objRoute.Directions.Count)
                            If iValue > UBound(objDirBreaks, 2) Then

                                ReDim Preserve objDirBreaks(0, UBound(objDirBreaks, 2) + 999)

                            End If
                            'v6.1
                            If objRoute.Directions(iValue).distance > 0 Then 'A Distance Value

                                ' Same layout as Output 6, but the elapsed and segment distances
                                ' are multiplied by KM and labelled "km".
                                objDirBreaks(0, iValue - 1) = Left(objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance * KM, 2) _
                                & " |" & objRoute.Directions(iValue).instruction & " (" & Math.Round(objRoute.Directions(iValue).distance * KM, 2) & " km)", 255)

                            Else 'instruction not a distance value

                                'v6.1
                                If UCase(Left(objRoute.Directions(iValue).instruction, 3)) = "DAY" Then
                                    objDirBreaks(0, iValue - 1) = Left(objRoute.Directions(iValue).instruction, 255)

                                Else
                                    objDirBreaks(0, iValue - 1) = Left(objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance * KM, 2) _
                                    & " |" & objRoute.Directions(iValue).instruction, 255)
                                End If

                                ' A "REFUEL" line, tested after the text above has been stored, is
                                ' rebuilt and passed through DirM2KM, whose result replaces the
                                ' entry.
                                If UCase(Left(objRoute.Directions(iValue).instruction, 6)) = "REFUEL" Then
                                    ' Call convert to SI Function for Refueling
                                    objDirBreaks(0, iValue - 1) = DirM2KM(Left(objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance * KM, 2) _
                                    & " |" & objRoute.Directions(iValue).instruction, 255))
                                End If
                            End If
                        Next

                        redisval = New Object(UBound(objDirBreaks, 2), 0) {}

                        For iValue = 0 To UBound(objDirBreaks, 2)

                            If iValue < objRoute.Directions.Count Then
                                redisval(iValue, 0) = objDirBreaks(0, iValue)
                            Else
                                redisval(iValue, 0) = ""
                            End If
                        Next

                        'Output as Array of Strings
                        JALRARENRouteMPWrapper = redisval
                        objMap.Saved = True
                        GoTo SkipXXXStep

                    Else 'DirArray = 1, Return Value as CDelimited String

                        ' The text form of the kilometer directions uses the same separators as
                        ' the text form of Output 6.
                        JALRARENRouteMPWrapper = ""
                        ' Output as Single String with Destinations Defined

                        For iValue = 1 To CLng(objRoute.Directions.Count)

                            'v6.1
                            If objRoute.Directions(iValue).distance > 0 Then 'A Distance Value
                                JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.Directions(iValue).StartTime & "| " & objRoute.Directions(iValue).ElapsedDistance * KM _
                                & " |" & objRoute.Directions(iValue).instruction & " (" & Math.Round(objRoute.Directions(iValue).distance * KM, 2) & " km); " & Chr(10) & Chr(13)

                            Else 'instruction not a distance value

                                'v6.1
                                If UCase(Left(objRoute.Directions(iValue).instruction, 3)) = "DAY" Then

                                    JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.Directions(iValue).instruction & ";" & Chr(10) & Chr(13)
                                Else

                                    ' Refuel lines go through DirM2KM before the line break is
                                    ' appended.
                                    If UCase(Left(objRoute.Directions(iValue).instruction, 6)) = "REFUEL" Then

                                        ' Call convert to SI Function for Refueling
                                        JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & DirM2KM(objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance * KM, 2) _
                                        & " |" & objRoute.Directions(iValue).instruction) & Chr(10) & Chr(13)

                                    Else
                                        JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.Directions(iValue).StartTime & "| " & Math.Round(objRoute.Directions(iValue).ElapsedDistance * KM, 2) _
                                        & " |" & objRoute.Directions(iValue).instruction & Chr(10) & Chr(13)
                                    End If

                                End If
                            End If
                        Next
                    End If

                Case 8

                    '*************************************************************************
                    ' Return Waypoint Address Names as Single String to LegData UDF
                    ' Output Return Format is an Nx1 Array of Strings for each Waypoint Address
                    'v6.1

                    If DirArray = 0 Then
                        ' Sized exactly to the waypoint count, so unlike the direction outputs
                        ' there are no blank padding rows; e.g. four waypoints give a 4 x 1 array
                        ' in route order.
                        objDirBreaks = New Object(0, CInt(objRoute.WayPoints.Count - 1)) {}


                        For iValue = 1 To CLng(objRoute.WayPoints.Count)
                            objDirBreaks(0, iValue - 1) = objRoute.WayPoints.Item(iValue).Name
                        Next iValue

                        redisval = New Object(UBound(objDirBreaks, 2), 0) {}

                        For iValue = 0 To UBound(objDirBreaks, 2)

                            redisval(iValue, 0) = objDirBreaks(0, iValue)
                        Next

                        'Output as Array of Strings
                        JALRARENRouteMPWrapper = redisval
                        objMap.Saved = True

                        GoTo SkipXXXStep
                    Else
                        'Output as Single String with Destinations Defined
                        JALRARENRouteMPWrapper = ""

                        For iValue = 1 To CLng(objRoute.WayPoints.Count)
                            ' Each name ends with "; " plus Chr(10) and Chr(13), the last one
                            ' included.
                            JALRARENRouteMPWrapper = JALRARENRouteMPWrapper & objRoute.WayPoints.Item(iValue).Name & "; " & Chr(10) & Chr(13)
                        Next

                    End If


                Case 9
                    ' Trip time in days times 24 gives hours; Output 3 gives hours from
                    ' drivingtime instead.
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.triptime), 5) * 24

                Case 10
                    ' This is built as 3 x 5 (label, value, detail by item) so the ReDim Preserve
                    ' under WayPointList = 1 can add waypoint columns. It is transposed into
                    ' redisval below, in rows of three cells.
                    vOutput = New Object(2, 4) {}

                    vOutput(0, 0) = "Distance (miles)"
                    vOutput(1, 0) = Math.Round(CDbl(objRoute.distance), 5)

                    ' A label is set only for iMPType 0, 1 or 2; any other value leaves this
                    ' detail cell empty.
                    If iMPType = 0 Then vOutput(2, 0) = "Quickest Route"
                    If iMPType = 1 Then vOutput(2, 0) = "Shortest Route"
                    If iMPType = 2 Then vOutput(2, 0) = "Preferred Route, Road Type Preferences " &
                                                         " (Interstate=" & RoadILA & ", Other=" & RoadOH &
                                                         ", Arterial=" & RoadAR & ", Toll=" & RoadTR & ")"

                    vOutput(0, 1) = "Trip Duration (hrs)"
                    vOutput(1, 1) = Math.Round(CDbl(objRoute.triptime), 5) * 24

                    ' StartTime, EndTime and the Flexibility label are printed as stored, and the
                    ' stop and wait details are appended after them.
                    vOutput(2, 1) = "Driving Day (Start Time: " & StartTime & ", End Time:" &
                                            EndTime & ", Flexibility: " & Flexibility & ")"

                    If StopFor = 1 Then
                        ' A StopAfter under one hour is shown in minutes; otherwise it shows whole
                        ' hours plus any leftover minutes, e.g. 2:45 gives 2 hours and 165
                        ' minutes, 165 - 120 = 45, so the text reads "every 2 hours and 45
                        ' minutes".
                        If (DateDiff("h", "12:00:00 AM", StopAfter) = 0) Then
                            vOutput(2, 1) = vOutput(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("n", "12:00:00 AM", StopAfter) & " minutes"
                        Else
                            vOutput(2, 1) = vOutput(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("h", "12:00:00 AM", StopAfter) & " hours"

                            If DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter) > 0 Then
                                vOutput(2, 1) = vOutput(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter) & " minutes"
                            End If

                        End If
                    End If

                    If WaitFor = 1 Then
                        ' Waits use the same split: 0:20 prints "Wait for 20 minutes per stop.",
                        ' while 1:00 prints "Wait For 1 hours per stop".
                        If (DateDiff("h", "12:00:00 AM", StopWait) = 0) Then
                            vOutput(2, 1) = vOutput(2, 1) & ", Wait for " & DateDiff("n", "12:00:00 AM", StopWait) & " minutes per stop."
                        Else
                            vOutput(2, 1) = vOutput(2, 1) & ", Wait For " & DateDiff("h", "12:00:00 AM", StopWait) & " hours"
                            If DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait) > 0 Then
                                vOutput(2, 1) = vOutput(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait) & " minutes"
                            End If
                            vOutput(2, 1) = vOutput(2, 1) & " per stop"
                        End If
                    End If

                    vOutput(0, 2) = "Driving Time (hrs)"
                    vOutput(1, 2) = Math.Round(CDbl(objRoute.drivingtime), 5) * 24
                    vOutput(2, 2) = "Speeds in mph (Interstate=" & InterstateHighway &
                                     ", Limited Access=" & LimitedAccess & ", Other=" & OtherHighway &
                                     ", Arterial=" & ArterialRoads & ", Streets=" & Streets & ")"

                    vOutput(0, 3) = "Cost ($)"
                    vOutput(1, 3) = Math.Round(CDbl(objRoute.cost), 2)

                    If CostType = 1 Then  'Fixed Rate
                        vOutput(2, 3) = "Fixed Rate=" & CostFixedRate & " per mile"
                    Else

                        ' CostUnits 1 to 3 choose the fuel price label; any other value leaves
                        ' fuelCostText unset, and it then joins the text as empty.
                        Select Case CostUnits
                            Case 1
                                fuelCostText = "Fuel Cost=" & CostFuel & " per Liter"
                            Case 2
                                fuelCostText = "Fuel Cost=" & CostFuel & " per U.S. Gallon"
                            Case 3
                                fuelCostText = "Fuel Cost=" & CostFuel & " per U.K. Gallon"
                        End Select

                        ' CityUnits 1 to 4 pick the consumption label; any other value leaves the
                        ' cost detail cell empty.
                        Select Case CityUnits
                            Case 1
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 100 KM, " & fuelCostText
                            Case 2
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 10 KM, " & fuelCostText
                            Case 3
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.S. Gallon, " & fuelCostText
                            Case 4
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.K. Gallon, " & fuelCostText
                        End Select

                        fuelCostText = ""

                    End If


                    vOutput(0, 4) = "WayPoints"
                    ' The count is joined to text, e.g. "5 WayPoints".
                    vOutput(1, 4) = objRoute.WayPoints.Count & " WayPoints"

                    If RouteOptimize = 1 And objRoute.WayPoints.Count >= 4 Then
                        vOutput(2, 4) = "Optimized"
                    Else
                        vOutput(2, 4) = "Not Optimized"
                    End If

                    ArrayLevel = 4

                    If WayPointList = 1 Then

                        ' Example: three waypoints give vOutput(2, 7), ArrayLevel 7 and an 8 x 3
                        ' result, with the waypoint names in the value column and empty detail
                        ' cells.
                        ReDim Preserve vOutput(2, 4 + objRoute.WayPoints.Count)
                        For iValue = 1 To objRoute.WayPoints.Count

                            vOutput(0, 4 + iValue) = "WayPoint " & CStr(iValue)
                            vOutput(1, 4 + iValue) = objRoute.WayPoints.Item(iValue).Name
                            vOutput(2, 4 + iValue) = ""

                        Next
                        ArrayLevel = 4 + objRoute.WayPoints.Count
                    End If

                    ' Rows are items and columns are label, value and detail, so the table reads
                    ' down the sheet.
                    redisval = New Object(ArrayLevel, 2) {}

                    For iValue = 0 To ArrayLevel
                        redisval(iValue, 0) = vOutput(0, iValue)
                        redisval(iValue, 1) = vOutput(1, iValue)
                        redisval(iValue, 2) = vOutput(2, iValue)
                    Next


                    'Format for Array is same as above
                    JALRARENRouteMPWrapper = redisval
                    objMap.Saved = True
                    ' Like the direction arrays, the summary skips the empty-result and zero-cost
                    ' retry checks.
                    GoTo SkipXXXStep
                Case 11 'MPR
                    vOutput = New Object(2, 4) {}

                    vOutput(0, 0) = "Distance (km)"
                    ' The distance is turned into text and back before scaling by KM, and it is
                    ' rounded to five decimals after scaling, unlike Output 1.
                    vOutput(1, 0) = Math.Round(CDbl(CStr(objRoute.distance)) * KM, 5)
                    If iMPType = 0 Then vOutput(2, 0) = "Quickest Route"
                    If iMPType = 1 Then vOutput(2, 0) = "Shortest Route"
                    If iMPType = 2 Then vOutput(2, 0) = "Preferred Route, Road Type Preferences " &
                                                         " (Interstate=" & RoadILA & ", Other=" & RoadOH &
                                                         ", Arterial=" & RoadAR & ", Toll=" & RoadTR & ")"

                    vOutput(0, 1) = "Trip Duration (hrs)"
                    vOutput(1, 1) = Math.Round(CDbl(objRoute.triptime), 5) * 24
                    vOutput(2, 1) = "Driving Day (Start Time: " & StartTime & ", End Time:" &
                                            EndTime & ", Flexibility: " & Flexibility & ")"

                    If StopFor = 1 Then
                        If (DateDiff("h", "12:00:00 AM", StopAfter) = 0) Then
                            vOutput(2, 1) = vOutput(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("n", "12:00:00 AM", StopAfter) & " minutes"
                        Else
                            vOutput(2, 1) = vOutput(2, 1) & ", Stop For " & StopTime & " minutes every " & DateDiff("h", "12:00:00 AM", StopAfter) & " hours"

                            If DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter) > 0 Then
                                vOutput(2, 1) = vOutput(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopAfter) - 60 * DateDiff("h", "12:00:00 AM", StopAfter) & " minutes"
                            End If


                        End If
                    End If

                    If WaitFor = 1 Then
                        If (DateDiff("h", "12:00:00 AM", StopWait) = 0) Then
                            vOutput(2, 1) = vOutput(2, 1) & ", Wait for " & DateDiff("n", "12:00:00 AM", StopWait) & " minutes per stop."
                        Else
                            vOutput(2, 1) = vOutput(2, 1) & ", Wait For " & DateDiff("h", "12:00:00 AM", StopWait) & " hours"
                            If DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait) > 0 Then
                                vOutput(2, 1) = vOutput(2, 1) & " and " & DateDiff("n", "12:00:00 AM", StopWait) - 60 * DateDiff("h", "12:00:00 AM", StopWait) & " minutes"
                            End If
                            vOutput(2, 1) = vOutput(2, 1) & " per stop"
                        End If
                    End If

                    vOutput(0, 2) = "Driving Time (hrs)"
                    vOutput(1, 2) = Math.Round(CDbl(objRoute.drivingtime), 5) * 24
                    ' Each mph setting is multiplied by KM and rounded to a whole number for this
                    ' label only; the profile keeps the settings as given.
                    vOutput(2, 2) = "Speeds in kph (Interstate= " & Math.Round(KM * InterstateHighway, 0) &
                                     ", Limited Access=" & Math.Round(KM * LimitedAccess, 0) & ", Other=" & Math.Round(KM * OtherHighway, 0) &
                                     ", Arterial=" & Math.Round(KM * ArterialRoads, 0) & ", Streets=" & Math.Round(KM * Streets, 0) & ")"


                    vOutput(0, 3) = "Cost ($)"
                    vOutput(1, 3) = Math.Round(CDbl(objRoute.cost), 2)

                    If CostType = 1 Then  'Fixed Rate
                        vOutput(2, 3) = "Fixed Rate=" & CostFixedRate & " per mile"
                    Else

                        Select Case CostUnits
                            Case 1
                                fuelCostText = "Fuel Cost=" & CostFuel & " per Liter"
                            Case 2
                                fuelCostText = "Fuel Cost=" & CostFuel & " per U.S. Gallon"
                            Case 3
                                fuelCostText = "Fuel Cost=" & CostFuel & " per U.K. Gallon"
                        End Select

                        Select Case CityUnits
                            Case 1
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 100 KM, " & fuelCostText
                            Case 2
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Liters per 10 KM, " & fuelCostText
                            Case 3
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.S. Gallon, " & fuelCostText
                            Case 4
                                vOutput(2, 3) = "(City=" & CityMPG & ", Highway= " & HighwayMPG & ") Miles per U.K. Gallon, " & fuelCostText
                        End Select

                    End If


                    vOutput(0, 4) = "WayPoints"
                    vOutput(1, 4) = objRoute.WayPoints.Count & " WayPoints"

                    If RouteOptimize = 1 And objRoute.WayPoints.Count >= 4 Then
                        vOutput(2, 4) = "Optimized"
                    Else
                        vOutput(2, 4) = "Not Optimized"
                    End If

                    ArrayLevel = 4

                    If WayPointList = 1 Then

                        ReDim Preserve vOutput(2, 4 + objRoute.WayPoints.Count)
                        For iValue = 1 To objRoute.WayPoints.Count

                            vOutput(0, 4 + iValue) = "WayPoint " & CStr(iValue)
                            vOutput(1, 4 + iValue) = objRoute.WayPoints.Item(iValue).Name
                            vOutput(2, 4 + iValue) = ""

                        Next
                        ArrayLevel = 4 + objRoute.WayPoints.Count
                    End If

                    redisval = New Object(ArrayLevel, 2) {}

                    For iValue = 0 To ArrayLevel
                        redisval(iValue, 0) = vOutput(0, iValue)
                        redisval(iValue, 1) = vOutput(1, iValue)
                        redisval(iValue, 2) = vOutput(2, iValue)
                    Next

                    'Format for Array is same as above
                    JALRARENRouteMPWrapper = redisval
                    objMap.Saved = True
                    GoTo SkipXXXStep
                    ' End MPR
                Case Else
                    ' Any Output outside 0 to 11 returns the distance in miles, as Output 0 does.
                    JALRARENRouteMPWrapper = Math.Round(CDbl(objRoute.distance), 5)
            End Select

            ' Drops the route reference; a retry fetches the route again from the map.
            objRoute = Nothing
            objMap.Saved = True

            ' Only the numeric outputs and the text forms of 6, 7 and 8 reach this check. The
            ' first time the result is still unset, the map is released and the whole route is
            ' rebuilt after half a second; the second time, this message is returned instead.
            If JALRARENRouteMPWrapper Is Nothing Then

                If mpLoop = 1 Then

                    mpLoop = mpLoop + 1

                    objMap = Nothing
                    System.Threading.Thread.Sleep(500)
                    GoTo trydifferentmp

                Else
                    JALRARENRouteMPWrapper = "No data returned. Please try again."
                End If

            End If

            If Output = 5 Then
                ' The mpLoop test makes the two checks share one retry; if the empty-result retry
                ' has already run, a zero cost is returned as 0.
                If (mpLoop = 1) And (JALRARENRouteMPWrapper = 0) Then
                    mpLoop = mpLoop + 1
                    objMap = Nothing
                    System.Threading.Thread.Sleep(500)
                    GoTo trydifferentmp
                End If
            End If

' Array outputs arrive here directly, so they are never retried.
SkipXXXStep:

            ' Revoke runs only when Register ran above.
            If filterRegistered = True Then OleMessageFilter.Revoke()
            ' Marks the map saved and releases it, so the Finally block finds objMap empty and has
            ' nothing more to do with it.
            objMap.Saved = True
            objMap = Nothing

' Address failures and too-few-waypoint results arrive here still holding objMap, which the
' Finally block releases.
SkipStep:

        Catch ex As Exception

            ' Within a Catch, the Err object reflects the caught exception; 429 is the Visual
            ' Basic error raised when CreateObject cannot create the COM object.
            If Err.Number = 429 Then 'MP error for no MP application.

                JALRARENRouteMPWrapper = "Microsoft MapPoint Not Installed!"

            Else

                ' Every other failure returns the exception text behind this prefix, as a string
                ' in the cell.
                JALRARENRouteMPWrapper = "ZalvaRa.JALRARENRouteMPWrapper:" & ex.Message

            End If

            ' The Finally block still runs after this Exit Function.
            Exit Function

        Finally

            ' Runs for every exit from the Try, the error path included, and releases the map only
            ' when an earlier step has not already done so.
            If Not objMap Is Nothing Then
                objMap.Saved = True
                objMap = Nothing
            End If

            ' Processes pending Windows messages before control returns to Excel.
            System.Windows.Forms.Application.DoEvents()

        End Try

    End Function

#End Region

End Class
