' Builds a driving route in MapPoint from address text or "lat|lng" pairs, then places a picture
' of the routed map on the active Excel sheet. InsertRouteMap resolves each waypoint, fills the
' route's driver profile from settings held in UDF, and calculates the route. It then copies the
' map through the clipboard into a temporary bitmap file and inserts that file at the active cell.
' The MapPoint application object lives in UDF and is reused across calls. RangeValues turns a
' range into strings, so cell values and loose arguments pass the same checks.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports JALRAREN.Common
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.Utilities
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop

Partial Public Class Common

#Region " Public Methods "

    ''' <summary>
    ''' Each ParamArray argument is either an Excel.Range, whose cells each become one waypoint, or
    ''' a single value used as one waypoint. iMPType is applied as the segment preference of the
    ''' route's waypoints. Returns the inserted Shape. Returns Nothing when a waypoint cannot be
    ''' found, when fewer than two waypoints resolve, or when an error is caught.
    ''' </summary>
    Public Shared Function InsertRouteMap(ByRef objExcel As Excel.Application, ByVal iMPType As Integer, _
                                          ByVal ParamArray WPoints() As Object) _
                                          As Object
        Dim objMap, objFndRes1, objFndRes2 As Object
        Dim objWpoints As Object
        Dim MSize, MSizeC, iCnt As Integer
        Dim AdrsVar As Object, LatVar As Object, LngVar As Object, QAttr As Object
        Dim shpReturn As Object
        Dim flexibility As Double
        Dim strTempFile As String, strTempPath As String
        Dim objBMP As System.Drawing.Bitmap
        Dim iArr As Integer

        Try
            ' The application object is created only on the first call, using the ProgID chosen by
            ' UDF.MapPoint. Later calls reuse it and only open a fresh map.
            If UDF.objappMP Is Nothing Then
                Select Case UDF.MapPoint
                    Case 0
                        UDF.objappMP = CreateObject("MapPoint.Application")
                    Case 1
                        UDF.objappMP = CreateObject("MapPoint.Application.NA")
                    Case 2
                        UDF.objappMP = CreateObject("MapPoint.Application.EU")
                End Select
                UDF.objappMP.Units = 0
            End If
            UDF.objappMP.NewMap()
            objMap = UDF.objappMP.ActiveMap()
            'Loop through addresses, verify and get lat/long for WayPoints collection:
            iCnt = 1
            Dim bLatLng As Boolean
            With objMap.ActiveRoute
                ' Clearing first makes sure the route holds only this call's waypoints.
                .Clear()
                For Each objWpoints In WPoints
                    If TypeOf objWpoints Is Excel.Range Then
                        ' RangeValues returns a zero-based array, so UBound gives the last index
                        ' and the While loop visits every cell.
                        objWpoints = RangeValues(objWpoints)
                        MSize = UBound(objWpoints)
                        iArr = 0
                        While iArr <= MSize
                            ' Blank cells are skipped without advancing iCnt, so gaps in a range
                            ' do not count as waypoints.
                            If objWpoints(iArr) <> "" Then
                                If Not ChkWpoint(objWpoints(iArr)) Then objWpoints(iArr) = ""
                                If Len(objWpoints(iArr)) < 5 Then objWpoints(iArr) = FormatZip(objWpoints(iArr))
                                bLatLng = False
                                ' Text split around "|" is tried as coordinates. For example,
                                ' "47.6 | -122.3" has the bar at position 6. This gives LatVar
                                ' "47.6" and LngVar "-122.3" after trimming. Non-numeric parts or
                                ' values outside ±90/±180 leave bLatLng False, and the whole text
                                ' is then searched as an address.
                                MSizeC = InStr(1, objWpoints(iArr), "|")
                                If MSizeC > 0 Then
                                    LatVar = Trim(Left(objWpoints(iArr), MSizeC - 1))
                                    LngVar = Trim(Right(objWpoints(iArr), Len(objWpoints(iArr)) - MSizeC))
                                    If IsNumeric(LatVar) And IsNumeric(LngVar) Then
                                        LatVar = CDbl(LatVar)
                                        LngVar = CDbl(LngVar)
                                        If LatVar < -90 Or LatVar > 90 Or LngVar < -180 Or LngVar > 180 Then
                                            bLatLng = False
                                        Else
                                            bLatLng = True
                                        End If
                                    Else
                                        bLatLng = False
                                    End If
                                End If
                                If Not bLatLng Then
                                    'MapPoint can return several matching addresses but it returns them all in a descending 
                                    ' order with regard to quality.  You might check it on more selective address attributes, 
                                    ' but much more frequently you are interested in the first in the list.
                                    'Find locations matching the address.
                                    objFndRes1 = objMap.FindResults(objWpoints(iArr))
                                    QAttr = objFndRes1.ResultsQuality
                                End If

                                ' Coordinate waypoints bypass the quality test. Address waypoints
                                ' are accepted only when ResultsQuality is 1 or 2.
                                If QAttr = 1 Or QAttr = 2 Or bLatLng Then
                                    ' Add the waypoint to the route's waypoints.
                                    If Not bLatLng Then
                                        .WayPoints.Add(objMap.FindResults(objWpoints(iArr)).Item(1))
                                    Else
                                        ' Valid coordinates become a location directly, with no
                                        ' address lookup.
                                        .WayPoints.Add(objMap.GetLocation(LatVar, LngVar, 1))
                                    End If
                                Else
                                    ' No valid results.
                                    AdrsVar = MsgBox("Address " & iCnt & " Not Found!", vbInformation, "Insert Route Map")
                                    ' Jumps past route calculation and picture insertion, so the
                                    ' function returns Nothing after the message.
                                    GoTo EndMacro
                                End If
                                iCnt += 1
                            End If
                            iArr = iArr + 1
                        End While
                    Else
                        ' Same resolution steps as the range branch, applied to a single argument
                        ' value.
                        If Not ChkWpoint(objWpoints) Then objWpoints = ""
                        If Len(objWpoints) < 5 Then objWpoints = FormatZip(objWpoints)
                        bLatLng = False
                        MSizeC = InStr(1, objWpoints, "|")
                        If MSizeC > 0 Then
                            LatVar = Trim(Left(objWpoints, MSizeC - 1))
                            LngVar = Trim(Right(objWpoints, Len(objWpoints) - MSizeC))
                            If IsNumeric(LatVar) And IsNumeric(LngVar) Then
                                LatVar = CDbl(LatVar)
                                LngVar = CDbl(LngVar)
                                If LatVar < -90 Or LatVar > 90 Or LngVar < -180 Or LngVar > 180 Then
                                    bLatLng = False
                                Else
                                    bLatLng = True
                                End If
                            Else
                                bLatLng = False
                            End If
                        End If
                        If Not bLatLng Then
                            'MapPoint can return several matching addresses but it returns them all in a descending 
                            ' order with regard to quality.  You might check it on more selective address attributes, 
                            ' but much more frequently you are interested in the first in the list.
                            'Find locations matching the address.
                            objFndRes2 = objMap.FindResults(objWpoints)
                            QAttr = objFndRes2.ResultsQuality
                        End If

                        If QAttr = 1 Or QAttr = 2 Or bLatLng Then
                            ' Add the waypoint to the route's waypoints.
                            If Not bLatLng Then
                                .WayPoints.Add(objMap.FindResults(objWpoints).Item(1))
                            Else
                                .WayPoints.Add(objMap.GetLocation(LatVar, LngVar, 1))
                            End If
                        Else
                            ' No valid results.
                            AdrsVar = MsgBox("Address " & iCnt & " Not Found!", vbInformation, "Insert Route Map")
                            GoTo EndMacro
                        End If
                        iCnt += 1
                    End If
                Next
                ' Verify enough addresses
                If iCnt < 3 Then
                    AdrsVar = MsgBox("You must have at least two valid addresses.", _
                        vbInformation, "Insert Route Map")
                    GoTo EndMacro
                End If
                'Load Driver Profile
                If UDF.MPSet = 1 Or UDF.objDrvProf Is Nothing Then
                    ' Only the first four profile steps are lines of their own here; the profile
                    ' properties are filled from the matching UDF settings below.
                    If UDF.objDrvProf Is Nothing Then UDF.objDrvProf = objMap.Activeroute.DriverProfile()
                    With UDF.objDrvProf
                        .Speed(1) = UDF.InterstateHighway
                        .Speed(2) = UDF.LimitedAccess
                        .Speed(3) = UDF.OtherHighway
                        .Speed(4) = UDF.ArterialRoads
                        .Speed(5) = UDF.Streets
                        .PreferredRoads(1) = UDF.RoadILA
                        .PreferredRoads(3) = UDF.RoadOH
                        .PreferredRoads(4) = UDF.RoadAR
                        .PreferredRoads(6) = UDF.RoadTR
                        .FuelConsumptionCity = UDF.CityMPG
                        .FuelConsumptionHighway = UDF.HighwayMPG
                        .FuelConsumptionUnits = UDF.CityUnits
                        ' CostType 1 uses a fixed rate per distance with DrivingCostUnits 0. Any
                        ' other value prices driving by fuel in UDF.CostUnits.
                        If UDF.CostType = 1 Then
                            .DrivingCostUnits = 0
                            .DrivingCost = UDF.CostFixedRate
                        Else
                            .DrivingCostUnits = UDF.CostUnits
                            .DrivingCost = UDF.CostFuel
                        End If
                        .StartTime = UDF.StartTime
                        .EndTime = UDF.EndTime
                        If UDF.StopFor = 1 Then
                            .IncludeRestStops = True
                        Else
                            .IncludeRestStops = False
                        End If
                        ' StopAfter is a clock time read as a duration since midnight. DateDiff
                        ' gives minutes, and dividing by 1440 gives a fraction of a day. For
                        ' example, 2:00 AM gives 120/1440 = 0.0833.
                        .TimeBetweenRests = DateDiff("n", "12:00:00 AM", UDF.StopAfter) / 1440
                        ' StopTime is taken as minutes. For example, 15 gives 15/1440 ≈ 0.0104 of
                        ' a day.
                        .RestStopDuration = UDF.StopTime / 1440
                        Select Case UDF.Flexibility
                            Case "1 min"
                                ' Each value is minutes / 1440. For example, 1 min is 1/1440 and 2
                                ' hours is 120/1440 = 0.0833. Unmatched text keeps flexibility at 0.
                                flexibility = 0.0006944444444444445
                            Case "5 mins"
                                flexibility = 0.003472222222222222
                            Case "10 mins"
                                flexibility = 0.006944444444444444
                            Case "1/4 hour"
                                flexibility = 0.010416666666666666
                            Case "1/2 hour"
                                flexibility = 0.020833333333333332
                            Case "1 hour"
                                flexibility = 0.041666666666666664
                            Case "2 hours"
                                flexibility = 0.08333333333333333
                        End Select
                        .TimeFlexibility = flexibility
                        If UDF.FuelWarn = 1 Then
                            .IncludeRefuelWarnings = True
                        Else
                            .IncludeRefuelWarnings = False
                        End If
                        .FuelTankUnits = UDF.FuelType
                        .FuelTankCapacity = UDF.TankCapacity
                        .TankStartLevel = UDF.FuelStart
                        .TankWarnLevel = UDF.TankWarn
                    End With
                    'Set MPSet to 0 to prevent resetting driver profile each time
                    UDF.MPSet = 0
                End If
                'Set optimize and Calculate the route if there are more than 3 waypoints:
                If .WayPoints.Count >= 4 Then
                    ' Optimizing is attempted only with at least four waypoints and only when
                    ' UDF.RouteOptimize is 1.
                    If UDF.RouteOptimize = 1 Then .WayPoints.Optimize()
                End If
                ' The loop stops one short of Count, so the last waypoint keeps its defaults. With
                ' three waypoints, items 1 and 2 are set.
                For iArr = 1 To .WayPoints.Count - 1
                    .WayPoints.Item(iArr).SegmentPreferences = iMPType
                    ' Add the Stop Time if desired.
                    If UDF.WaitFor = 1 Then
                        ' Uses the same minutes-since-midnight to day-fraction conversion as
                        ' TimeBetweenRests.
                        .WayPoints.Item(iArr).StopTime = DateDiff("n", "12:00:00 AM", UDF.StopWait) / 1440
                    End If
                Next iArr

                ' Calculate runs after all waypoints, profile values and per-waypoint settings are
                ' in place, so the route reflects them.
                .Calculate()
            End With

            ' CopyMap places the map image on the clipboard. It is read back as a Bitmap, falling
            ' back to the Bitmap type's full name as the format.
            objMap.CopyMap()
            strTempPath = Path.GetTempPath()
            ' The file name is fixed, so each call overwrites the previous temporary image.
            strTempFile = strTempPath & "ZalvaRaRoute.bmp"
            objBMP = Clipboard.GetData(DataFormats.Bitmap)
            If objBMP Is Nothing Then objBMP = Clipboard.GetData(GetType(System.Drawing.Bitmap).FullName)
            objBMP.Save(strTempFile, System.Drawing.Imaging.ImageFormat.Bmp)
            objBMP.Dispose()

            ' The image is already captured, so the route can be cleared before the picture goes
            ' into Excel.
            objMap.ActiveRoute.Clear()

            With objExcel.ActiveSheet
                ' The picture is embedded rather than linked, placed at the active cell's top-left
                ' corner, and the -1 sizes keep the image's own dimensions.
                shpReturn = .Shapes.AddPicture(strTempFile, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)
            End With

' Reached both after a normal finish and from every GoTo EndMacro exit.
EndMacro:
            ' Marking the map saved flags it as having no pending changes before the reference is
            ' released.
            objMap.Saved = True
            objMap = Nothing
        Catch ex As Exception
            ' Error 429 is reported as MapPoint missing; any other error shows its description.
            If Err().Number = 429 Then
                MsgBox("Microsoft MapPoint Not Installed!")
            Else
                MsgBox("Error: " & Err().Description)
            End If
        Finally
            ' Clearing the cached profile makes the load condition true on the next call, so the
            ' settings are reapplied every time, also after a failed call.
            UDF.objDrvProf = Nothing
        End Try
        ' Still Nothing unless AddPicture ran.
        Return shpReturn
    End Function

    ''' <summary>
    ''' Each cell, in the order Cells enumerates them, becomes a string. Cells without a value
    ''' compare equal to "" in the caller's blank check.
    ''' </summary>
    Private Shared Function RangeValues(ByVal rng As Excel.Range) As Object()
        ' The array is sized to the cell count, so a range of n cells yields indexes 0 to n-1.
        Dim vals(rng.Count - 1) As Object
        Dim i As Integer = 0
        For Each cell As Excel.Range In rng.Cells
            vals(i) = CStr(cell.Value)
            i += 1
        Next
        Return vals
    End Function

#End Region

End Class
