' Computes a driving route through the Maptitude session from a list of waypoints and returns one
' measure of it to the worksheet. A failed check or an error comes back as a message string, not
' as a raised exception. Each accepted waypoint is stored as a label in Points and resolved to a
' Location in LocList. A waypoint is resolved from a postal code, a parsed street address, or a
' "lat|lon" pair. The stored Maptitude settings fields are turned into GetRoute arguments, and
' Output then picks the shape of the result: a single number, a stop list or a summary table.
' DriveMT_cnt carries a demo count from one call to the next.
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient
Imports System.Security
Imports System.Security.Cryptography
Imports JALRAREN.Common.Extensions
Imports JALRAREN.ZipStream

Partial Public Class UDF
    Inherits ADXExcelAddinModule


#Region "Maptitude"

    ''' <summary>
    ''' iMPType 0 asks for a DISTANCE route and any other value for TIME; iMPType 1 also labels the
    ''' summary "Quickest Route". Output picks the result shape (0 to 8; anything else gives
    ''' "Invalid Output Requested"). Each element of WPoints is either an Excel.Range, whose cells
    ''' are walked one by one, or a single value.
    ''' </summary>
    Public Function JALRARENRouteMaptitudeWrapper(iMPType As Integer, Output As Integer, WPoints As Object) As Object
        Dim WayPoint As Integer
        Dim IsCoordinate As Boolean
        Dim FilterRegistered As Boolean

        ' License state is loaded on first use, and SetMaptitude runs only until MaptitudeChecked
        ' is set. The UserSession checks that follow assume both have run.
        If DataProvided = Nothing Then SetLicense()
        If Not (MaptitudeChecked) Then SetMaptitude()
        ' Each check ends the call with a message the cell shows. The order matters: Maptitude
        ' must exist before its demo, entitlement or data flags are read.
        If UserSession.Maptitude Is Nothing Then
            Return "Maptitude wasn't found on your system.  Please check that it has been properly installed."
        End If
        If UserSession.MaptitudeDemoExpired Then
            Return "Your Maptitude Demo has expired."
        End If
        If Not UserSession.HasMaptitude Then
            Return "Your account is not entitled to this feature."
        End If
        If Not UserSession.Maptitude.HasUSData Then
            Return "Only US data is currently supported for Maptitude features."
        End If

        Dim cRange As Object
        Dim retStr As Object
        Dim cWpt As Object
        Dim wptList As Object = Nothing
        Dim Points As Object = Nothing
        Dim wpt As String

        Dim sPos As Object
        Dim lat As Double = 0
        Dim lon As Double = 0
        Dim PlotPrompt As Object = Nothing
        Dim TripSumm As Object = Nothing

        If DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        End If

        ' The counter grows before the limit test and before any waypoint is checked, so calls
        ' that later fail still use up the demo. With UniversalDemoLimit = 3, calls 1 to 3 go on
        ' and call 4 onward returns the message. DriveMT_cnt lives outside this function and keeps
        ' its count across worksheet recalculations.
        If Not (IsRegistered) Or UserSession.IsMaptitudeDemo Then
            DriveMT_cnt += 1
            If DriveMT_cnt > UniversalDemoLimit Then
                Return String.Format("Demo Limited to {0} Route Calculations. No Limit in Registered Version.", UniversalDemoLimit)
            End If
        End If

        Dim Timer As New Stopwatch()
        Dim tString As String

        Try
            Timer.Start()

            Dim addrParser As New JALRAREN.ZipStream.Utilities.AddressParser.AddressParser
            Dim parsedAddress As JALRAREN.ZipStream.Utilities.AddressParser.AddressParseResult
            Dim MptLoc As JALRAREN.Data.Entities.ZipStream.Maptitude.Location
            Dim wpIter As Long
            Dim LocList As New List(Of JALRAREN.Data.Entities.ZipStream.Maptitude.Location)

            ' Points has one row and one column per accepted waypoint, because ReDim Preserve can
            ' only resize the last dimension. It starts at columns 0..999. When wpIter reaches
            ' 1000 it grows to 0..1998, and so on.
            ReDim Points(0, 999)

            wpIter = 0

            For Each cRange In WPoints
                If TypeOf cRange Is Excel.Range Then  'user select is a range
                    For Each cWpt In cRange
                        wpt = Trim(cWpt.value)
                        ' A rejected waypoint becomes an empty string. It is skipped for
                        ' lookup and takes no slot in Points and no count in WayPoint.
                        If Not Common.ChkWpoint(wpt) Then wpt = ""

                        If Not wpt = "" Then
                            If wpIter > UBound(Points, 2) Then ReDim Preserve Points(0, UBound(Points, 2) + 999)
                            ' Points stores the trimmed cell text before FormatZip runs. Only
                            ' accepted cells get a slot, so stop labels can be looked up by
                            ' position later.
                            Points(0, wpIter) = wpt
                            wpIter += 1

                            ' Short entries are passed through FormatZip only when MTVersion_Val
                            ' is 0. The label already saved in Points keeps the text as the user
                            ' typed it.
                            If Len(wpt) <= 5 And MTVersion_Val = 0 Then
                                wpt = Common.FormatZip(wpt)
                            End If

                            IsCoordinate = False
                            ' A pipe marks a coordinate pair. For "40.7|-74.0" (length 10) sPos is
                            ' 5, Left gives "40.7" and Right takes 10 - 5 = 5 characters, giving
                            ' "-74.0". Lat and Lon are the same Double variables as lat and lon,
                            ' since VB names ignore case, so these are the values
                            ' GetLocationByCoordinatesRev receives.
                            sPos = InStr(1, wpt, "|", CompareMethod.Binary)
                            If sPos > 0 Then
                                Lat = Trim(Left(wpt, sPos - 1))
                                Lon = Trim(Right(wpt, Len(wpt) - sPos))
                                If (IsNumeric(Lat) And IsNumeric(Lon)) Then
                                    Lat = CDbl(Lat)
                                    Lon = CDbl(Lon)
                                    ' IsCoordinate becomes True only when both parts are numeric
                                    ' and within -90..90 and -180..180. A pair out of range falls
                                    ' through to the postal code or address lookup.
                                    If (Lat < -90 Or Lat > 90 Or Lon < -180 Or Lon > 180) Then
                                        IsCoordinate = False
                                    Else
                                        IsCoordinate = True
                                    End If
                                Else 'Lat lon is not numeric
                                    IsCoordinate = False
                                End If
                            End If  'Is this a lat lon (with a pipe)

                            ' A valid postal code goes to the postal lookup, and anything else
                            ' goes through AddressParser. If the parser returns Nothing, the whole
                            ' call ends with a message and no route is built from the other
                            ' waypoints.
                            If IsCoordinate = False Then  'Get lat-lons of addresses
                                If wpt.IsValidZip Then
                                    MptLoc = UserSession.Maptitude.GetLocationByPostalCode(wpt, True, 0)
                                Else
                                    parsedAddress = addrParser.ParseAddress(wpt)
                                    If parsedAddress IsNot Nothing Then
                                        MptLoc = UserSession.Maptitude.GetLocationByAddress(parsedAddress.StreetLine,
                                                                                                parsedAddress.City,
                                                                                                parsedAddress.State,
                                                                                                parsedAddress.Zip,
                                                                                                True,
                                                                                                1)
                                    Else
                                        Return "Unknown or Invalid Address (" & wpt & ")"
                                    End If
                                End If
                                LocList.Add(MptLoc)
                            Else 'This is a lat lon, not address
                                If (((iMPType = 1 Or iMPType = 2) Or IsCoordinate)) Then
                                    If IsCoordinate = False Then
                                        parsedAddress = addrParser.ParseAddress(wpt)
                                        If parsedAddress IsNot Nothing Then
                                            MptLoc = UserSession.Maptitude.GetLocationByAddress(parsedAddress.StreetLine,
                                                                                                    parsedAddress.City,
                                                                                                    parsedAddress.State,
                                                                                                    parsedAddress.Zip,
                                                                                                    True,
                                                                                                    1)
                                        Else
                                            Return "Unknown or Invalid Address (" & wpt & ")"
                                        End If
                                    Else
                                        ' The checked pair is reverse-geocoded into a Location, so
                                        ' LocList holds the same entity type whether the entry was
                                        ' an address or a coordinate.
                                        MptLoc = UserSession.Maptitude.GetLocationByCoordinatesRev(lat, lon, True)
                                    End If
                                    LocList.Add(MptLoc)
                                Else
                                    LocList.Add(New JALRAREN.Data.Entities.ZipStream.Maptitude.Location("Address" & WayPoint & " is ambiguous or invalid"))
                                End If
                            End If
                            ' WayPoint counts the entries that reached LocList, and it moves in
                            ' step with wpIter. Until the loop point is appended below, the two
                            ' are equal.
                            WayPoint += 1
                        End If
                    Next
                Else 'Data passed without ranges
                    ' A scalar that ChkWpoint rejects is skipped with Continue For. It takes no
                    ' Points slot and adds nothing to WayPoint, which matches how the range branch
                    ' treats a rejected cell.
                    If Not Common.ChkWpoint(CStr(cRange)) Then Continue For

                    ' Unlike the range branch, cRange itself is replaced by the FormatZip result.
                    ' The label stored in Points is therefore the formatted text, not the raw
                    ' input.
                    If Len(cRange) <= 5 And MTVersion_Val = 0 Then
                        cRange = Common.FormatZip(CStr(cRange))
                    End If
                    If wpIter > UBound(Points, 2) Then ReDim Preserve Points(0, UBound(Points, 2) + 999)
                    Points(0, wpIter) = cRange
                    wpIter += 1

                    IsCoordinate = False
                    sPos = InStr(1, CStr(cRange), "|", CompareMethod.Binary)
                    If sPos > 0 Then
                        ' Same split as in the range branch, applied to the string form of the
                        ' scalar value.
                        Lat = Trim(Left(CStr(cRange), sPos - 1))
                        Lon = Trim(Right(CStr(cRange), Len(cRange) - sPos))
                        If (IsNumeric(Lat) And IsNumeric(Lon)) Then
                            Lat = CDbl(Lat)
                            Lon = CDbl(Lon)
                            If (Lat < -90 Or Lat > 90 Or Lon < -180 Or Lon > 180) Then
                                IsCoordinate = False
                            Else
                                IsCoordinate = True
                            End If
                        Else 'Lat lon is not numeric
                            IsCoordinate = False
                        End If
                    End If  'Is this a lat lon (with a pipe)

                    If IsCoordinate = False Then  'Get lat-lons of addresses
                        ' cRange is an Object, so it is converted to a string first to reach the
                        ' IsValidZip extension.
                        If cRange.ToString.IsValidZip Then
                            MptLoc = UserSession.Maptitude.GetLocationByPostalCode(CStr(cRange), True, 1)
                        Else
                            parsedAddress = addrParser.ParseAddress(CStr(cRange))
                            If parsedAddress IsNot Nothing Then
                                MptLoc = UserSession.Maptitude.GetLocationByAddress(parsedAddress.StreetLine,
                                                                                        parsedAddress.City,
                                                                                        parsedAddress.State,
                                                                                        parsedAddress.Zip,
                                                                                        True,
                                                                                        1)
                            Else
                                Return "Unknown or Invalid Address (" & cRange & ")"
                            End If
                        End If
                        LocList.Add(MptLoc)
                    Else 'This is a lat lon, not address
                        If (((iMPType = 1 Or iMPType = 2) Or IsCoordinate)) Then
                            If IsCoordinate = False Then
                                parsedAddress = addrParser.ParseAddress(CStr(cRange))
                                If parsedAddress IsNot Nothing Then
                                    MptLoc = UserSession.Maptitude.GetLocationByAddress(parsedAddress.StreetLine,
                                                                                            parsedAddress.City,
                                                                                            parsedAddress.State,
                                                                                            parsedAddress.Zip,
                                                                                            True,
                                                                                            1)
                                Else
                                    Return "Unknown or Invalid Address (" & cRange & ")"
                                End If
                            Else
                                MptLoc = UserSession.Maptitude.GetLocationByCoordinatesRev(lat, lon, True)
                            End If
                            LocList.Add(MptLoc)
                        Else
                            LocList.Add(New JALRAREN.Data.Entities.ZipStream.Maptitude.Location("Address" & WayPoint & " is ambiguous or invalid"))
                        End If
                    End If
                    WayPoint += 1
                End If
            Next

            ' This check runs before the message filter is registered, so returning here needs no
            ' cleanup.
            If WayPoint < 2 Then Return "You must have at least two valid addresses."

            FilterRegistered = False
            ' The OLE message filter is registered only for three or more waypoints.
            ' FilterRegistered records this, so Revoke runs only when Register did.
            If WayPoint >= 3 Then
                OleMessageFilter.Register()
                FilterRegistered = True
            End If

            Dim RouteType As String
            ' Only 0 selects DISTANCE, so any other iMPType, including unexpected values, routes
            ' by TIME.
            If iMPType = 0 Then RouteType = "DISTANCE" Else RouteType = "TIME"
            Dim RouteOptimize_mt As String = "nullify"
            Dim RouteLoopAlways_mt As Boolean = False
            ' The loop flag is read only when optimisation is on, and any non-zero LoopMaptitude
            ' counts as a loop. Without optimisation, the string "nullify" is what GetRoute
            ' receives.
            If RouteOptimizeMaptitude = 1 Then
                RouteOptimize_mt = "First"
                If LoopMaptitude = 0 Then
                    RouteLoopAlways_mt = False
                Else
                    RouteLoopAlways_mt = True
                End If
            Else
                RouteOptimize_mt = "nullify"
            End If
            Dim StartTime_mt As String = StartTimeMaptitude
            Dim EndTime_mt As String = EndTimeMaptitude
            Dim DriveFlexible_mt As Integer = 0

            ' Each stored label becomes a number of minutes, so "1/4 hour" gives 15. A label that
            ' matches no case leaves DriveFlexible_mt at 0.
            Select Case FlexibilityMaptitude
                Case "None"
                    DriveFlexible_mt = 0
                Case "1 min"
                    DriveFlexible_mt = 1
                Case "5 mins"
                    DriveFlexible_mt = 5
                Case "10 mins"
                    DriveFlexible_mt = 10
                Case "1/4 hour"
                    DriveFlexible_mt = 15
                Case "1/2 hour"
                    DriveFlexible_mt = 30
                Case "1 hour"
                    DriveFlexible_mt = 60
                Case "2 hours"
                    DriveFlexible_mt = 120
            End Select
            Dim StopsFor_mt As Boolean = StopForMaptitude <> 0 'Yes or no
            Dim StopTime_mt As Integer = StopTimeMaptitude
            Dim CostFixedRate_mt As Double = CostFixedRateMaptitude
            Dim CityMPG_mt As Double = CityMPGMaptitude
            Dim HighwayMPG_mt As Double = HighwayMPGMaptitude
            Dim FuelMeas_mt As String

            ' FuelTypeMaptitude is 1-based: 1 gives Liters, 2 gives US Gallons, 3 gives UK
            ' Gallons. Any other value falls back to US Gallons.
            Select Case FuelTypeMaptitude - 1
                Case 0
                    FuelMeas_mt = "Liters"
                Case 1
                    FuelMeas_mt = "US Gallons"
                Case 2
                    FuelMeas_mt = "UK Gallons"
                Case Else  'Default failsafe
                    FuelMeas_mt = "US Gallons"
            End Select

            Dim FuelPrice As Double = 0.0
            FuelPrice = CostFuelMaptitude

            Dim IncludeStops_mt As Boolean = False
            ' IncludeStops_mt needs StopForMaptitude to be exactly 1.
            If StopForMaptitude = 1 Then IncludeStops_mt = True

            StopTime_mt = StopTimeMaptitude

            ' For a loop, the first label is appended again to Points and wpIter grows by one.
            ' LocList is not changed here, so the return leg comes from RouteLoopAlways_mt in
            ' GetRoute.
            If LoopMaptitude = 1 Then
                If wpIter > UBound(Points, 2) Then ReDim Preserve Points(0, UBound(Points, 2) + 999)
                Points(0, wpIter) = Points(0, 0)
                wpIter += 1
            End If

            Dim AverageSpeed_mt As Double = CityMPGMaptitude

            Dim dCurTime As Date = Today
            ' The setting is read as a time of day and measured in minutes from midnight today.
            ' For example, "02:30" gives TimeBetweenRests_mt = 150.
            Dim dStartTime As Date = Today & " " & StopAfterMaptitude
            Dim TimeBetweenRests_mt As Integer = DateDiff(DateInterval.Minute, dCurTime, dStartTime)

            Dim UseStopTime_mt As Boolean = False
            If WaitForMaptitude = 1 Then UseStopTime_mt = True
            ' The same midnight-based conversion turns StopWaitMaptitude into minutes, so "00:15"
            ' gives 15.
            dStartTime = Today & " " & StopWaitMaptitude
            Dim StopWait_mt As Single = DateDiff(DateInterval.Minute, dCurTime, dStartTime)
            Dim UseFixedRate_mt As Boolean = False
            If CostTypeMaptitude = 1 Then UseFixedRate_mt = True

            Dim TripSummary_mt As Boolean = False

            ' The trip summary is requested only for the table outputs 6 and 7 and the cost output
            ' 8.
            If Output = 6 Or Output = 7 Or Output = 8 Then TripSummary_mt = True

            Dim SaveRoute_mt As Boolean = False

            ' GetRoute takes its twenty arguments by position, so their order must match its
            ' parameter list.
            Dim rt = UserSession.Maptitude.GetRoute(LocList, RouteType, RouteOptimize_mt, RouteLoopAlways_mt, StartTime_mt, EndTime_mt, DriveFlexible_mt, IncludeStops_mt, StopTime_mt, TimeBetweenRests_mt, FuelPrice, FuelMeas_mt, CityMPG_mt, HighwayMPG_mt, UseStopTime_mt, StopWait_mt, UseFixedRate_mt, CostFixedRate_mt, SaveRoute_mt, TripSummary_mt)
            Timer.Stop()
            ' Elapsed.Seconds is only the seconds part of the TimeSpan, not the total. A 75-second
            ' run gives "15".
            tString = Timer.Elapsed.Seconds.ToString
            ' GetRoute reports failure through ErrorMessage instead of throwing. Any non-empty
            ' text is returned as the cell result before Output is read.
            If rt.ErrorMessage.Length <> 0 Then Return rt.ErrorMessage

            Select Case (Output)
                Case 0  'rMiles
                    Try
                        ' rt.Distance is used as miles: case 1 scales it by KM, and case 6 labels
                        ' the same value "Distance (miles)".
                        retStr = rt.Distance
                    Catch
                        retStr = "Route Distance Not Found"
                    End Try

                Case 1  'rKM
                    Try
                        If rt.Distance <> 0 Then
                            retStr = rt.Distance * KM
                        Else : retStr = 0
                        End If
                    Catch
                        retStr = "Route Distance Not Found"
                    End Try

                Case 2  'rTime
                    Try
                        ' rt.Time is in minutes, which is why case 3 divides by 60 and case 4 by
                        ' 1440.
                        retStr = rt.Time
                    Catch
                        retStr = "Route Time Not Found"
                    End Try

                Case 3  'rTimeHours
                    Try
                        If rt.Time <> 0 Then
                            retStr = rt.Time / 60
                        Else : retStr = 0
                        End If
                    Catch
                        retStr = "Route Time Not Found"
                    End Try

                Case 4  'rTimeDays
                    Try
                        If rt.Time <> 0 Then
                            ' There are 1440 minutes in a day, so a 720-minute route returns 0.5.
                            retStr = rt.Time / 1440
                        Else : retStr = 0
                        End If
                    Catch
                        retStr = "Route Time Not Found"
                    End Try

                Case 5  'rPoints
                    Try
                        Dim results As Object = rt.Stops
                        Dim ptList As String = ""
                        Dim ptCount As Integer
                        Dim myLat, myLon As Double
                        Dim ii As Object
                        myLat = 0
                        myLon = 0
                        ' With DirArrayMaptitude = 1 every stop is joined into one comma-separated
                        ' string for a single cell. Otherwise the stops are returned as a vertical
                        ' array.
                        If DirArrayMaptitude = 1 Then
                            For Each result As Object In results
                                ' result(1)(1) is a 1-based stop index into Points, hence ii - 1,
                                ' so each stop is labelled with the text the user entered.
                                ' Coordinates are divided by 1,000,000 and rounded to five places:
                                ' 40712800 gives 40.7128.
                                ii = result(1)(1)
                                myLat = Round(result(0)(1).Lat / 1000000, 5)
                                myLon = Round(result(0)(1).Lon / 1000000, 5)

                                If ptCount = 0 Then
                                    ptList = Points(0, ii - 1) & " (" & myLat & "," & myLon & ")"
                                    ptCount = 1
                                Else
                                    ptList = ptList & "," & Points(0, ii - 1) & " (" & myLat & "," & myLon & ")"
                                End If
                            Next
                            retStr = ptList
                        Else
                            Dim nii As Long = 0
                            wptList = New Object(0, 999) {}
                            For Each result As Object In results
                                ii = result(1)(1)
                                myLat = Round(result(0)(1).Lat / 1000000, 5)
                                myLon = Round(result(0)(1).Lon / 1000000, 5)
                                If nii > UBound(wptList, 2) Then
                                    ReDim Preserve wptList(0, UBound(wptList, 2) + 999)
                                End If
                                wptList(0, nii) = Points(0, ii - 1) & " (" & myLat & "," & myLon & ")"
                                nii += 1
                            Next
                            ' PlotPrompt has one row for every column of wptList, which is at
                            ' least 1000 rows. Rows from wpIter onward are set to "" so spilled
                            ' cells below the route show blank.
                            ReDim PlotPrompt(UBound(wptList, 2), 0)
                            Dim i As Integer
                            For i = 0 To UBound(wptList, 2)
                                If i < wpIter Then
                                    PlotPrompt(i, 0) = wptList(0, i)
                                Else
                                    PlotPrompt(i, 0) = ""
                                End If
                            Next
                            retStr = PlotPrompt
                        End If
                    Catch
                        retStr = "Stops Not Available"
                    End Try

                Case 6, 7
                    Dim results As Object = rt.Stops
                    Dim ptList As String = ""
                    Dim myLat, myLon As Double
                    Dim ii As Object
                    myLat = 0
                    myLon = 0
                    Dim dHours As Double
                    Try
                        ' TripSumm is stored as (column, row) so ReDim Preserve can grow the row
                        ' count. It is transposed into PlotPrompt at the end. Rows 0 to 4 are the
                        ' summary, and row 3 is a blank separator.
                        ReDim Preserve TripSumm(2, 4 + WayPoint)
                        ' If the route time is zero, dHours stays 0 and the hours row shows 0. The
                        ' retStr set here is replaced when the table is returned.
                        If rt.Time <> 0 Then
                            ' Time is in minutes and is divided by 60 to match the
                            ' "Driving Time (hrs)" label.
                            dHours = rt.Time / 60
                        Else
                            retStr = 0
                        End If
                    Catch
                        retStr = "Trip Summary Not Available"
                        Return retStr
                    End Try
                    Dim dDistance As Double = rt.Distance
                    If Output = 7 Then
                        TripSumm(0, 0) = "Distance (km)"
                        ' Distance is rounded to five places in miles and then converted, so the
                        ' km row is the rounded mile value times KM.
                        TripSumm(1, 0) = Math.Round(dDistance, 5) * KM
                    Else
                        TripSumm(0, 0) = "Distance (miles)"
                        TripSumm(1, 0) = Math.Round(dDistance, 5)
                    End If
                    If iMPType = 1 Then TripSumm(2, 0) = "Quickest Route" Else TripSumm(2, 0) = "Shortest Route"
                    TripSumm(0, 1) = "Driving Time (hrs)"
                    TripSumm(1, 1) = Math.Round(dHours, 5)
                    TripSumm(2, 1) = ""
                    TripSumm(0, 2) = "Driving Cost"
                    If Not UseFixedRate_mt Then 'Based on Fuel Price
                        ' The fuel-price branch multiplies rt.Cost by FuelPrice, while the
                        ' fixed-rate branch multiplies rt.Distance by the rate. Case 8 uses the
                        ' same rule, so both outputs give the same cost.
                        TripSumm(1, 2) = rt.Cost * FuelPrice
                        TripSumm(2, 2) = "Cost Based on Fuel Price"
                    Else 'Based on Fixed Rate
                        TripSumm(1, 2) = rt.Distance * CostFixedRateMaptitude
                        TripSumm(2, 2) = "Cost Based on Fixed Rate"
                    End If
                    TripSumm(0, 3) = ""
                    TripSumm(1, 3) = ""
                    TripSumm(2, 3) = ""
                    TripSumm(0, 4) = "WayPoints"
                    ' The count includes the return leg, because LoopMaptitude is added. Four
                    ' stops on a loop give "5 WayPoints".
                    TripSumm(1, 4) = WayPoint + LoopMaptitude & " WayPoints"
                    If RouteOptimizeMaptitude = 0 Then
                        TripSumm(2, 4) = "Not Optimized"
                    Else
                        TripSumm(2, 4) = "Optimized, Fixed Start Point"
                        If LoopMaptitude = 1 Then TripSumm(2, 4) = "Optimized, Fixed Start Point, Loop"
                    End If
                    ' wayPointRange is the last table row to copy. A loop adds one row, which
                    ' ReDim at 4 + WayPoint already allows for.
                    Dim wayPointRange As Integer = 4
                    If LoopMaptitude = 1 Then
                        wayPointRange = 5
                    End If
                    'list the stops below the summary rows
                    If WayPointListMaptitude = 1 Then
                        ' Stop rows start at row 5. With three stops, no loop and the list on,
                        ' TripSumm grows to rows 0..7 and stops fill rows 5 to 7. wayPointRange
                        ' then becomes 7, so PlotPrompt has 8 rows.
                        ReDim Preserve TripSumm(2, wayPointRange + WayPoint)
                        Dim rtCount As Integer = 0
                        For Each result As Object In results
                            ii = result(1)(1)
                            myLat = Math.Round(result(0)(1).Lat / 1000000, 5)
                            myLon = Math.Round(result(0)(1).Lon / 1000000, 5)
                            TripSumm(0, 5 + rtCount) = "Waypoint " & (rtCount + 1)
                            TripSumm(2, 5 + rtCount) = ""
                            TripSumm(1, 5 + rtCount) = Points(0, ii - 1) & " (" & myLat & "," & myLon & ")"
                            rtCount += 1
                        Next
                        wayPointRange = wayPointRange + WayPoint
                    End If

                    ' PlotPrompt is (row, column), so the table spills down the sheet with label,
                    ' value and note columns.
                    ReDim PlotPrompt(wayPointRange, 2)

                    For i As Integer = 0 To wayPointRange
                        PlotPrompt(i, 0) = TripSumm(0, i)
                        PlotPrompt(i, 1) = TripSumm(1, i)
                        PlotPrompt(i, 2) = TripSumm(2, i)
                        'replace commas in the waypoint string
                        If IsCoordinate And i > 4 Then PlotPrompt(i, 1) = Replace(PlotPrompt(i, 1), ",", "|")
                    Next

                    retStr = PlotPrompt

                Case 8  'rCost
                    Try
                        If Not UseFixedRate_mt Then
                            ' The cost is returned as a bare number, without the label column the
                            ' summary table adds.
                            retStr = rt.Cost * FuelPrice
                        Else
                            retStr = rt.Distance * CostFixedRateMaptitude
                        End If
                    Catch
                        retStr = "Driving Cost Not Available"
                    End Try

                Case Else
                    retStr = "Invalid Output Requested"
            End Select

            Return retStr
        Catch ex As Exception
            If FilterRegistered Then OleMessageFilter.Revoke()
            If Err.Number = 429 Then
                retStr = ("Maptitude Not Installed!")
            Else
                retStr = "ZalvaRa.JALRARENRouteMaptitudeWrapper:" & ex.Message
            End If
            Return retStr
        Finally
            ' Finally runs after every Return inside the Try, so a registered filter is revoked on
            ' every exit. The early returns before registration leave FilterRegistered False and
            ' skip this.
            If FilterRegistered Then OleMessageFilter.Revoke()
        End Try
    End Function

#End Region

End Class
