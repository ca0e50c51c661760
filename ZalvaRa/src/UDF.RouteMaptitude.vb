' Implements an Excel worksheet function that computes a driving route through
' UserSession.Maptitude from two or more waypoints passed as ranges or single values, and returns
' one result chosen by Output. Each accepted waypoint is stored as text in LocsArr for labelling,
' and is resolved to a Location from coordinates, a ZIP code or a parsed street address. The
' Location list and routing settings read from shared option fields go to a single GetRoute call.
' The returned RoutePath becomes a number, a stop string or column, or a three-column trip
' summary. License and Maptitude state are set up before any lookup, and an OLE message filter
' registered for longer routes is revoked on exit.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports Microsoft.Win32
Imports System.Math
Imports AddinExpress.MSO
Imports System.Data.SqlClient
Imports JALRAREN.ZipStream.AccountManager.Structs
Imports JALRAREN.ZipStream.AccountManager.Enums
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.Data.Entities.ZipStream.Maptitude
Imports JALRAREN.Common.Extensions
Imports JALRAREN.ZipStream.Properties
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.Utilities.AddressParser

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Returns either a result value or an error text; failures inside the main Try come back as
    ''' message strings rather than exceptions. iMPType only selects the route measure passed to
    ''' GetRoute. WPoints may mix Excel ranges, which are walked cell by cell, with single values,
    ''' and both kinds are resolved in argument order.
    ''' </summary>
    Public Function JALRARENRouteMaptitude(ByVal iMPType As Integer, ByVal Output As Integer, ByVal ParamArray WPoints() As Object) As Object

        ' iMPType = 0 if shortest distance
        '         = 1 if quickest time duration

        ' Output = 0 Distance, Miles
        '        = 1 Distance, KM
        '        = 2 Drive Time, Minutes
        '        = 3 Drive Time, Hours
        '        = 4 Drive Time, Days
        '        = 5 Stops in Strings
        '        = 6 Trip Summary, in Miles (Array)
        '        = 7 Trip Summary, in KM (Array)
        '        = 8 Drive Cost

        Dim WP As Object
        Dim WPArr As Object
        ' Holds each range cell during input, and is then reassigned to the formatted waypoint
        ' text for the ZIP and postal-code checks. In Output 5 the same variable is reused as the
        ' returned one-column array.
        Dim WPCell As Object
        Dim WPstr As String
        Dim WPLat As Double
        Dim WPLon As Double
        ' Counts waypoints that reached a Location; it gates the two-waypoint minimum and the
        ' filter registration, labels ambiguous entries and sizes the trip summary.
        Dim reco As Integer
        Dim s As Object
        Dim j As Integer
        Dim IsCoordinate As Boolean
        Dim FilterRegistered As Boolean
        Dim WP2Arr As Object
        Dim WP2Sum As Object
        Dim Timeh As Double
        Dim FuelConUnit As String = ""

        Dim dtNow As DateTime


        ' A missing license result triggers SetLicense, so DataProvided is filled before the
        ' trial-period comparison further down reads it.
        If DataProvided = Nothing Then
            SetLicense()
        End If

        ' Maptitude detection runs until MaptitudeChecked is set; every check below reads the
        ' UserSession fields it fills.
        If Not MaptitudeChecked Then
            SetMaptitude()
        End If

        ' Availability is checked before demo expiry and entitlement, so a missing installation
        ' reports first.
        If UserSession.Maptitude Is Nothing Then
            Return "Maptitude wasn't found on your system.  Please check that it has been properly installed."

        ElseIf UserSession.MaptitudeDemoExpired Then
            Return "Your Maptitude Demo has expired."
        ElseIf Not UserSession.HasMaptitude Then
            Return "Your account is not entitled to this feature."
        End If

        If Not UserSession.Maptitude.HasUSData Then
            Return "Only US data is currently supported for Maptitude features."

        ElseIf DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        End If

        ' Unregistered or demo users are counted per call before any route work, so a call that
        ' later returns an error still uses one calculation. Example: with UniversalDemoLimit 10,
        ' the eleventh call returns the demo message.
        If Not IsRegistered Or UserSession.IsMaptitudeDemo Then
            DriveMT_cnt += 1
            If DriveMT_cnt > UniversalDemoLimit Then
                Return $"Demo Limited to {UniversalDemoLimit} Route Calculations. No Limit in Registered Version."
            End If
        End If

        Dim sw As Stopwatch = New Stopwatch()
        Try

            sw.Start()

            Dim parser As JALRAREN.ZipStream.Utilities.AddressParser.AddressParser = New JALRAREN.ZipStream.Utilities.AddressParser.AddressParser()

            Dim allLocations As List(Of Location) = New List(Of Location)()
            Dim LocsArr As Object
            Dim LocCount As Long = 0
            ' LocsArr is a 1 by 1000 array (column indices 0 to 999) holding waypoint text in
            ' input order; stop positions returned by the route are mapped back into it to label
            ' outputs. When full it grows by 999 columns, e.g. at LocCount 1000 the upper bound
            ' becomes 1998.
            LocsArr = New Object(0, 999) {}

            ' Each argument is either an Excel.Range, handled cell by cell, or a scalar handled in
            ' the Else branch; both append to LocsArr and allLocations in the same order.
            For Each WP In WPoints

                If TypeOf WP Is Excel.Range Then

                    For Each WPCell In WP

                        ' Trimming turns an empty cell into an empty string, which the blank check
                        ' below skips.
                        WPstr = Trim(WPCell.value)

                        If LocCount > UBound(LocsArr, 2) Then
                            ReDim Preserve LocsArr(0, UBound(LocsArr, 2) + 999)
                        End If

                        ' Rejected waypoints are skipped as blanks, and reco is not incremented
                        ' for them.
                        If Not ChkWpoint(WPstr) Then
                            WPstr = ""
                        End If

                        If WPstr = "" Then
                            GoTo nxtWPCell
                        End If

                        ' The trimmed cell text is stored after ChkWpoint, so only an accepted
                        ' cell takes a slot here.
                        LocsArr(0, LocCount) = WPstr
                        LocCount += 1

                        ' Short values are treated as ZIP codes only when MTVersion_Val is 0. The
                        ' formatted value, or otherwise the trimmed text, replaces WPCell, so the
                        ' IsValidZip check and the postal-code lookup read it instead of the cell.
                        If Len(WPstr) <= 5 And MTVersion_Val = 0 Then

                            WPCell = FormatZip(WPstr)
                        Else
                            WPCell = WPstr
                        End If

                        ' See if this address is in lat/long format
                        IsCoordinate = False
                        ' A "|" separates latitude from longitude: for "40.7|-74.0", s is 5, Left
                        ' takes "40.7" and Right takes the remaining five characters "-74.0".
                        s = InStr(1, WPstr, "|")
                        If s > 0 Then
                            WPLat = CDbl(Trim(Left(WPstr, s - 1)))
                            WPLon = CDbl(Trim(Right(WPstr, Len(WPstr) - s)))
                            If IsNumeric(WPLat) And IsNumeric(WPLon) Then
                                ' Out-of-range coordinates leave IsCoordinate False, so the text
                                ' falls through to ZIP or address lookup.
                                If WPLat < -90 Or WPLat > 90 Or WPLon < -180 Or WPLon > 180 Then
                                    IsCoordinate = False
                                Else
                                    IsCoordinate = True
                                End If
                            Else
                                IsCoordinate = False
                            End If
                        End If

                        If Not IsCoordinate Then
                            Dim addressLocation As Location
                            ' A valid ZIP is looked up by postal code; other text goes through
                            ' AddressParser, and a parse that returns Nothing ends the whole call
                            ' with an error naming that waypoint.
                            If StringExtensions.IsValidZip(WPCell.ToString) Then
                                addressLocation = UserSession.Maptitude.GetLocationByPostalCode(WPCell, True, 0)
                            Else
                                Dim details As AddressParseResult = parser.ParseAddress(WPstr)

                                If Not details Is Nothing Then
                                    addressLocation = UserSession.Maptitude.GetLocationByAddress(details.StreetLine, details.City, details.State, details.Zip, True, 1)
                                Else
                                    Return $"Unknown or Invalid Address ({WPstr})" 'stop processing and return error immediately
                                End If
                            End If
                            ' Every accepted waypoint adds exactly one Location or returns early,
                            ' so allLocations stays in the same order as LocsArr, which the
                            ' 1-based stop positions rely on.
                            allLocations.Add(addressLocation)

                        Else
                            ' We have a Lat/Long
                            Dim addressLocation As Location
                            If (Output = 6 Or Output = 7 Or IsCoordinate) Then
                                If IsCoordinate Then
                                    ' Valid coordinates are resolved from the parsed latitude and
                                    ' longitude numbers rather than from the text.
                                    addressLocation = UserSession.Maptitude.GetLocationByCoordinatesRev(WPLat, WPLon, True)
                                Else
                                    Dim details As AddressParseResult = parser.ParseAddress(WPstr)

                                    If Not details Is Nothing Then
                                        addressLocation = UserSession.Maptitude.GetLocationByAddress(details.StreetLine, details.City, details.State, details.Zip, True, 1)
                                    Else
                                        Return $"Unknown or Invalid Address ({WPstr})" 'stop processing and return error immediately
                                    End If
                                End If
                                allLocations.Add(addressLocation)
                            Else
                                allLocations.Add(New Location($"Address{CStr(reco)} is ambiguous or invalid"))
                            End If
                        End If
                        ' Incremented only after a Location was added, so reco equals the number
                        ' of entries in allLocations.
                        reco += 1
nxtWPCell:

                    Next WPCell
                Else

                    ' Single values are checked and ZIP-formatted before being stored, unlike
                    ' range cells, which are stored before ZIP formatting.
                    If Not ChkWpoint(WP) Then
                        Continue For
                    End If

                    ' Len measures the value's text form, so values up to five characters go
                    ' through FormatZip when MTVersion_Val is 0.
                    If Len(WP) <= 5 And MTVersion_Val = 0 Then
                        WP = FormatZip(WP)
                    End If

                    If LocCount > UBound(LocsArr, 2) Then
                        ReDim Preserve LocsArr(0, UBound(LocsArr, 2) + 999)
                    End If

                    LocsArr(0, LocCount) = WP
                    LocCount += 1

                    IsCoordinate = False
                    ' Same latitude and longitude split and range test as the range branch.
                    s = InStr(1, WP, "|")
                    If s > 0 Then
                        WPLat = CDbl(Trim(Left(WP, s - 1)))
                        WPLon = CDbl(Trim(Right(WP, Len(WP) - s)))
                        If IsNumeric(WPLat) And IsNumeric(WPLon) Then
                            If WPLat < -90 Or WPLat > 90 Or WPLon < -180 Or WPLon > 180 Then
                                IsCoordinate = False
                            Else
                                IsCoordinate = True
                            End If
                        Else
                            IsCoordinate = False
                        End If
                    End If


                    If Not IsCoordinate Then
                        Dim addressLocation As Location
                        ' Same lookup order as the range branch: postal code, then parsed address,
                        ' else return the error for this value.
                        If StringExtensions.IsValidZip(WP.ToString) Then
                            addressLocation = UserSession.Maptitude.GetLocationByPostalCode(WP, True, 1)
                        Else
                            Dim details As AddressParseResult = parser.ParseAddress(WP)

                            If Not details Is Nothing Then
                                addressLocation = UserSession.Maptitude.GetLocationByAddress(details.StreetLine, details.City, details.State, details.Zip, True, 1)
                            Else
                                Return "Unknown or Invalid Address (" & WP & ")" 'stop processing and return error immediately
                            End If
                        End If
                        allLocations.Add(addressLocation)

                    Else
                        ' We have a Lat/Long
                        Dim addressLocation As Location
                        If (Output = 6 Or Output = 7) Or IsCoordinate = True Then
                            If IsCoordinate Then
                                addressLocation = UserSession.Maptitude.GetLocationByCoordinatesRev(WPLat, WPLon, True)
                            Else
                                Dim details As AddressParseResult = parser.ParseAddress(WP)

                                If Not details Is Nothing Then
                                    addressLocation = UserSession.Maptitude.GetLocationByAddress(details.StreetLine, details.City, details.State, details.Zip, True, 1)
                                Else
                                    Return "Unknown or Invalid Address (" & WP & ")" 'stop processing and return error immediately
                                End If
                            End If
                            allLocations.Add(addressLocation)
                        Else
                            allLocations.Add(New Location($"Address{CStr(reco)} is ambiguous or invalid"))
                        End If
                    End If

                    reco += 1

                End If

            Next WP

            ' reco counts the accepted waypoints; skipped blanks are not counted.
            If reco < 2 Then
                Return "You must have at least two valid addresses."
            End If

            FilterRegistered = False
            ' FilterRegistered records that the filter was registered, so Revoke runs on exit
            ' only when Register ran.
            If reco >= 3 Then
                OleMessageFilter.Register() 'need this message filter to allow Maptitude to be called in a timely manner
                FilterRegistered = True
            End If

            Dim MPType As String

            ' Any iMPType other than 0, not only 1, selects "TIME".
            If iMPType = 0 Then
                MPType = "DISTANCE"
            Else
                MPType = "TIME"
            End If

            ' "First" asks GetRoute to optimize the sequence. LoopMT is only set inside the
            ' optimize branch, so a loop setting without optimization leaves it False for
            ' GetRoute.
            Dim RouteOptMT As String = "nullify"
            Dim LoopMT As Boolean = False

            If RouteOptimizeMaptitude = 1 Then
                RouteOptMT = "First"
                If LoopMaptitude = 0 Then
                    LoopMT = False
                Else
                    LoopMT = True
                End If

            Else
                RouteOptMT = "nullify" 'no initial optimization for waypoint sequence
            End If

            ' Start and end times are passed through as text from the shared settings.
            Dim TimeStartMt As String = StartTimeMaptitude
            Dim TimeEndMT As String = EndTimeMaptitude
            Dim FlexTimeMT As Integer = 0

            ' Unmatched flexibility text leaves FlexTimeMT at 0, the same as "None"; e.g. "1/4
            ' hour" becomes 15 minutes.
            Select Case FlexibilityMaptitude
                Case "None"
                    FlexTimeMT = 0
                Case "1 min"
                    FlexTimeMT = 1
                Case "5 mins"
                    FlexTimeMT = 5
                Case "10 mins"
                    FlexTimeMT = 10
                Case "1/4 hour"
                    FlexTimeMT = 15
                Case "1/2 hour"
                    FlexTimeMT = 30
                Case "1 hour"
                    FlexTimeMT = 60
                Case "2 hours"
                    FlexTimeMT = 120
            End Select

            Dim StopMT As Boolean = StopForMaptitude <> 0
            Dim StopForTimeMT As Integer = StopTimeMaptitude
            Dim CostFixedRateMT As Double = CostFixedRateMaptitude
            Dim CityMPGMT As Double = CityMPGMaptitude
            Dim HighwayMPGMT As Double = HighwayMPGMaptitude
            Dim FuelUnitMT As String
            ' Fuel types outside 1 to 3 fall back to US gallons.
            Select Case FuelTypeMaptitude ' Enum values =>       Liters = 1, Gallons = 2, Gallons(UK) = 3
                Case 1 : FuelUnitMT = "Liters"
                Case 2 : FuelUnitMT = "US Gallons"
                Case 3 : FuelUnitMT = "UK Gallons"
                Case Else
                    FuelUnitMT = "US Gallons"
            End Select

            Dim FuelPriceUnitMT As Double = 0
            FuelPriceUnitMT = CostFuelMaptitude

            ' IncludeStops, not StopMT, is what GetRoute receives, and it is True only when
            ' StopForMaptitude equals 1.
            Dim IncludeStops As Boolean = False
            If StopForMaptitude = 1 Then
                IncludeStops = True
            End If

            StopForTimeMT = StopTimeMaptitude

            ' With looping on, the first waypoint text is appended to LocsArr so that a returned
            ' final stop pointing one past the input still has a label; allLocations is not
            ' extended here.
            If LoopMaptitude = 1 Then
                If LocCount > UBound(LocsArr, 2) Then
                    ReDim Preserve LocsArr(0, UBound(LocsArr, 2) + 999)
                End If
                LocsArr(0, LocCount) = LocsArr(0, 0)
                LocCount += 1
            End If

            Dim CityMPGMT2 As Double = CityMPGMaptitude

            dtNow = DateTime.Today
            ' Converts the StopAfterMaptitude time-of-day text to minutes after midnight by taking
            ' DateDiff from today at 00:00 to today at that time, e.g. "01:30" gives 90.
            Dim StopAfterMinutes As Integer = DateDiff(DateInterval.Minute, dtNow, CDate(CStr(DateTime.Today) & " " & StopAfterMaptitude))

            Dim OPATMT As Boolean = False 'Optimize Per Arrival Time
            If WaitForMaptitude = 1 Then
                OPATMT = True
            End If

            ' Same conversion for the wait setting, e.g. "00:15" gives 15 minutes.
            Dim StopWaitMinutes As Single = DateDiff(DateInterval.Minute, dtNow, CDate(CStr(DateTime.Today) & " " & StopWaitMaptitude))

            Dim UseFixedRateMT As Boolean = False 'True = Use Fixed Rate for Cost, False = Use Fuel Price for Cost
            If CostTypeMaptitude = 1 Then
                UseFixedRateMT = True
            End If

            Dim OutputFullCost As Boolean = False
            ' Full cost data is requested only for the trip summaries and the cost output, which
            ' are the only cases reading RouteSum.Cost.
            If Output = 6 Or Output = 7 Or Output = 8 Then
                OutputFullCost = True
            End If

            Dim SaveRouteMT As Boolean = False

            ' This is the single routing call; every output below is derived from the RoutePath it
            ' returns.
            Dim RouteSum As RoutePath = UserSession.Maptitude.GetRoute(allLocations, MPType, RouteOptMT, LoopMT, TimeStartMt, TimeEndMT, FlexTimeMT, IncludeStops, StopForTimeMT,
                                                                           StopAfterMinutes, FuelPriceUnitMT, FuelUnitMT, CityMPGMT, HighwayMPGMT, OPATMT, StopWaitMinutes, UseFixedRateMT, CostFixedRateMT, SaveRouteMT, OutputFullCost)
            sw.Stop()

            Dim dispTime As String = sw.Elapsed.Seconds.ToString

            ' A non-empty ErrorMessage is returned as the cell value before any output is built.
            If RouteSum.ErrorMessage.Length <> 0 Then
                Return RouteSum.ErrorMessage
            End If

            ' Each case wraps its reads of RouteSum in Try, so a failing property access returns a
            ' case-specific message instead of reaching the outer Catch.
            Select Case Output

                Case 0
                    ' Output=0, Driving Distance, in miles
                    Try
                        Return RouteSum.Distance
                    Catch
                        Return "Route Distance Not Found"
                    End Try

                Case 1
                    ' Output=1, Driving Distance, in KM
                    Try
                        ' Miles are scaled by the KM factor; a zero distance returns 0 directly.
                        If RouteSum.Distance <> 0 Then
                            Return RouteSum.Distance * KM
                        Else
                            Return 0
                        End If
                    Catch
                        Return "Route Distance Not Found"
                    End Try

                Case 2
                    ' Output=2, Driving Time, in minutes
                    Try
                        Return RouteSum.Time
                    Catch
                        Return "Route Time Not Found"
                    End Try

                Case 3
                    ' Output=3, Driving Time, in hours
                    Try
                        If RouteSum.Time <> 0 Then
                            ' Minutes to hours, e.g. 90 minutes gives 1.5.
                            Return RouteSum.Time / 60
                        Else
                            Return 0
                        End If
                    Catch
                        Return "Route Time Not Found"
                    End Try

                Case 4
                    ' Output=4, Driving Time, in days
                    Try
                        If RouteSum.Time <> 0 Then
                            ' There are 1440 minutes per day, e.g. 2880 minutes gives 2.
                            Return RouteSum.Time / 1440
                        Else
                            Return 0
                        End If
                    Catch
                        Return "Route Time Not Found"
                    End Try

                Case 5
                    ' Output=5, Stops in text
                    Try
                        Dim Array1 As Object = RouteSum.Stops
                        Dim RtStops As String = ""
                        Dim PntLat As Double = 0
                        Dim PntLon As Double = 0
                        Dim WPOrd As Object

                        ' A setting of 1 joins all stops into one comma-separated string;
                        ' otherwise a one-column array is returned to fill worksheet cells.
                        If DirArrayMaptitude = 1 Then
                            For Each WP In Array1
                                ' Each stop entry holds its coordinates at WP(0)(1) and its
                                ' 1-based input position at WP(1)(1); that position minus 1
                                ' indexes LocsArr to recover the original text. Coordinates are
                                ' divided by 1,000,000 and rounded to 5 places, e.g. 40712800
                                ' becomes 40.7128.
                                WPOrd = WP(1)(1)
                                PntLat = Math.Round(WP(0)(1).Lat / 1000000, 5)
                                PntLon = Math.Round(WP(0)(1).Lon / 1000000, 5)
                                If j = 0 Then
                                    ' Each stop is written as "text (lat,lon)".
                                    RtStops = LocsArr(0, WPOrd - 1) & " (" & PntLat & "," & PntLon & ")"
                                    j = 1
                                Else
                                    RtStops = RtStops & "," & LocsArr(0, WPOrd - 1) & " (" & PntLat & "," & PntLon & ")"
                                End If

                            Next

                            Return RtStops

                        Else

                            j = 0

                            ' Starts at 1000 slots and grows by 999 like LocsArr, with one slot
                            ' filled per returned stop.
                            WPArr = New Object(0, 999) {}
                            For Each WP In Array1
                                WPOrd = WP(1)(1)
                                PntLat = Math.Round(WP(0)(1).Lat / 1000000, 5)
                                PntLon = Math.Round(WP(0)(1).Lon / 1000000, 5)
                                If j > UBound(WPArr, 2) Then
                                    ReDim Preserve WPArr(0, UBound(WPArr, 2) + 999)
                                End If
                                WPArr(0, j) = LocsArr(0, WPOrd - 1) & " (" & PntLat & "," & PntLon & ")"
                                j += 1
                            Next
                            ' The result has UBound(WPArr, 2) + 1 rows, at least 1000, and one
                            ' column; rows at or past LocCount are set to empty strings, so unused
                            ' cells show blank.
                            WPCell = New Object(UBound(WPArr, 2), 0) {}
                            For j = 0 To UBound(WPArr, 2)
                                If j < LocCount Then
                                    WPCell(j, 0) = WPArr(0, j)
                                Else
                                    WPCell(j, 0) = ""
                                End If
                            Next j
                            Return WPCell
                        End If

                    Catch
                        Return "Stops Not Available"
                    End Try

                Case 6, 7
                    ' Output=6, Full Trip Summary, in Miles
                    ' Output=7, Full Trip Summary, in KM
                    Dim Array1 As Object = RouteSum.Stops
                    Dim RtStops As String = ""
                    Dim PntLat As Double = 0
                    Dim PntLon As Double = 0

                    Try
                        ' WP2Sum is indexed as (part, entry): part 0 is the label, 1 the value and
                        ' 2 a note. Entries 0 to 4 are distance, time, cost, a blank spacer and
                        ' the waypoint count, and waypoint entries start at 5.
                        ReDim Preserve WP2Sum(2, 4 + reco)
                        If RouteSum.Time <> 0 Then
                            Timeh = (RouteSum.Time / 60)
                        Else
                            Timeh = 0
                        End If
                    Catch
                        Return "Trip Summary Not Available"
                    End Try

                    Dim dblDist As Double = CDbl(RouteSum.Distance)
                    If Output = 7 Then
                        WP2Sum(0, 0) = "Distance (km)"
                        ' Distance is rounded to 5 places before scaling to kilometres.
                        WP2Sum(1, 0) = Math.Round(dblDist, 5) * KM
                    Else
                        WP2Sum(0, 0) = "Distance (miles)"
                        WP2Sum(1, 0) = Math.Round(dblDist, 5)
                    End If
                    If iMPType = 1 Then
                        WP2Sum(2, 0) = "Quickest Route"
                    Else
                        WP2Sum(2, 0) = "Shortest Route"
                    End If

                    WP2Sum(0, 1) = "Driving Time (hrs)"
                    WP2Sum(1, 1) = Math.Round(Timeh, 5)
                    WP2Sum(2, 1) = ""

                    WP2Sum(0, 2) = "Driving Cost"

                    If Not UseFixedRateMT Then
                        ' Fuel-based cost multiplies RouteSum.Cost by the unit price, e.g. 12 at
                        ' 3.5 gives 42. Fixed-rate cost is distance times the rate, e.g. 100 miles
                        ' at 0.5 gives 50.
                        WP2Sum(1, 2) = RouteSum.Cost * FuelPriceUnitMT
                        WP2Sum(2, 2) = "Cost Based on Fuel Price"
                    Else
                        WP2Sum(1, 2) = RouteSum.Distance * CostFixedRateMaptitude
                        WP2Sum(2, 2) = "Cost Based on Fixed Rate"
                    End If

                    WP2Sum(0, 3) = ""
                    WP2Sum(1, 3) = ""
                    WP2Sum(2, 3) = ""

                    WP2Sum(0, 4) = "WayPoints"
                    ' Adds LoopMaptitude to the count, so a three-waypoint loop with the loop
                    ' option set reports "4 WayPoints".
                    WP2Sum(1, 4) = CStr(reco + LoopMaptitude) & " WayPoints"
                    If RouteOptimizeMaptitude = 0 Then
                        WP2Sum(2, 4) = "Not Optimized"
                    Else
                        WP2Sum(2, 4) = "Optimized, Fixed Start Point"
                        If LoopMaptitude = 1 Then
                            WP2Sum(2, 4) = "Optimized, Fixed Start Point, Loop"
                        End If
                    End If

                    ' WP2Cnt is the last entry index copied to the output: 4 covers the five
                    ' summary entries, and with looping entry 5 is copied as well.
                    Dim WP2Cnt As Integer = 4
                    If LoopMaptitude = 1 Then
                        WP2Cnt = 5
                    End If

                    If WayPointListMaptitude = 1 Then

                        Dim cellCnt As Integer
                        Dim WPOrd2, WPPrt As Object

                        ' Resizing to WP2Cnt + reco leaves one entry per returned stop, starting
                        ' at entry 5, with cellCnt as the offset.
                        ReDim Preserve WP2Sum(2, WP2Cnt + reco)

                        cellCnt = 0
                        For Each WPPrt In Array1

                            WPOrd2 = WPPrt(1)(1)

                            PntLat = CDbl(Math.Round(WPPrt(0)(1).Lat / 1000000, 5))
                            PntLon = CDbl(Math.Round(WPPrt(0)(1).Lon / 1000000, 5))

                            WP2Sum(0, 5 + cellCnt) = "Waypoint " & cellCnt + 1
                            WP2Sum(2, 5 + cellCnt) = ""

                            WP2Sum(1, 5 + cellCnt) = LocsArr(0, WPOrd2 - 1) & " (" & PntLat & "," & PntLon & ")"

                            cellCnt += 1
                        Next

                        ' Example: reco 3 without looping gives WP2Cnt 7, so entries 0 to 7 hold
                        ' the summary and three waypoints.
                        WP2Cnt = WP2Cnt + reco
                    End If

                    ' Transposes the table to WP2Cnt + 1 rows by 3 columns, so each worksheet row
                    ' shows a label, a value and a note.
                    ReDim WP2Arr(WP2Cnt, 2)
                    For j = 0 To WP2Cnt
                        WP2Arr(j, 0) = WP2Sum(0, j)
                        WP2Arr(j, 1) = WP2Sum(1, j)
                        WP2Arr(j, 2) = WP2Sum(2, j)
                        ' IsCoordinate reflects only the last waypoint processed. When it is set,
                        ' every comma in each waypoint row becomes "|", including commas inside
                        ' address text.
                        If IsCoordinate And j > 4 Then
                            WP2Arr(j, 1) = Replace(WP2Arr(j, 1), ",", "|")
                        End If
                    Next

                    'Trip Sum Array By Rows
                    Return WP2Arr

                Case 8
                    ' Output=8, Driving Cost
                    Try
                        If Not UseFixedRateMT Then
                            ' Uses the same cost rule as the Driving Cost entry of the trip
                            ' summary.
                            Return RouteSum.Cost * FuelPriceUnitMT
                        Else
                            Return RouteSum.Distance * CostFixedRateMaptitude
                        End If
                    Catch
                        Return "Driving Cost Not Available"
                    End Try

                Case Else
                    ' Output values outside 0 to 8 reach here only after the route has already
                    ' been computed.
                    Return "Invalid Output Requested"

            End Select

        Catch ex As Exception

            If FilterRegistered Then
                OleMessageFilter.Revoke() 'need to return to normal processing
            End If
            ' Error 429 is the Visual Basic code for failing to create an ActiveX object, and it
            ' is reported here as a missing Maptitude. Other exceptions return their message
            ' prefixed with the function name.
            If Err.Number = 429 Then
                Return "Maptitude Not Installed!"
            Else
                Return "ZalvaRa.JALRARENRouteMaptitude:" & ex.Message
            End If

        Finally

            ' Finally runs on every exit from the Try, including the early Returns in the waypoint
            ' loop and the output cases, so a registered filter is revoked whichever path returns.
            If FilterRegistered Then
                OleMessageFilter.Revoke() 'need to return to normal processing
            End If

        End Try

    End Function

End Class
