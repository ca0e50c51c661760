' Renders a route or drive-time map image and places it on the active Excel sheet with its
' top-left corner at the active cell. One function automates a MapPoint application kept in
' UDF.objappMP: it finds a location, draws a drive-time zone, copies the map to the clipboard and
' saves the bitmap to a temp file. The other turns waypoints from ranges or single values into a
' Bing route request and saves the returned image to a temp file. Both then embed that file with
' Shapes.AddPicture, and both read their settings from UDF.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.Data.Entities.ZipStream.BingMaps
Imports JALRAREN.ZipStream.DataClient

Partial Public Class Common


    ''' <summary>
    ''' Reports failures in message boxes rather than raising them, and sets no return value.
    ''' Creates the shared MapPoint application only on first use and reuses it afterwards, but
    ''' calls NewMap on every call so each run starts from an empty map.
    ''' </summary>
    Public Shared Function InsertDriveTimeMap(ByRef objExcel As Excel.Application, ByVal WPoint As String, ByVal Minutes As Double)
        Dim objmap As Object ' Map
        Dim objLoc As Object ' Location
        Dim objPush As Object
        Dim objShape As Object
        Dim FindResult As Object
        Dim ResultsQuality As Object
        Dim strTempFolder As String
        Dim strDrawing As String
        Dim ImgBmp As System.Drawing.Bitmap
        Dim dMinutes As Double
        Dim fDrawings As Object

        Try
            If UDF.objappMP Is Nothing Then
                ' UDF.MapPoint chooses which registered MapPoint ProgID is created (0, 1 or 2),
                ' and Units is set only when the object is first created.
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
            objmap = UDF.objappMP.ActiveMap
            ' A waypoint that ChkWpoint rejects is replaced with an empty string, so the search
            ' below fails and the user sees the not-found message.
            If ChkWpoint(WPoint) = False Then WPoint = ""
            FindResult = objmap.FindResults(WPoint)
            ResultsQuality = FindResult.ResultsQuality

            ' Only quality values 1 and 2 are accepted. Exit Function still runs the Finally
            ' block, so the map is still marked saved and the references are released.
            If ResultsQuality <> 1 And ResultsQuality <> 2 Then
                MsgBox("Location Not Found!", MsgBoxStyle.Information, "Insert Radius Map")
                Exit Function
            End If

            FindResult = objmap.FindResults(WPoint)
            ' The first find result is taken as the location, which is why the search must succeed
            ' before this point.
            objLoc = FindResult.Item(1)
            objLoc.Goto()
            objPush = objmap.AddPushpin(objLoc, WPoint)
            objPush.BalloonState = 1
            ' Minutes are converted to a fraction of a day before being passed to
            ' AddDrivetimeZone, e.g. 30 minutes becomes 30 / 1440 ≈ 0.02083.
            dMinutes = Minutes / 1440
            objmap.Shapes.AddDrivetimeZone(objLoc, dMinutes)
            'Changesthecolortored
            objmap.Shapes.Item(1).Fill.Visible = True
            objmap.Shapes.Item(1).ZOrder(5)
            objmap.Shapes.Item(1).Fill.ForeColor = RGB(255, 0, 0)
            objmap.Shapes.Item(1).Line.ForeColor = RGB(0, 0, 0)
            objmap.Shapes.Item(1).Line.Weight = 1

            ' The map graphic goes through the Windows clipboard, so anything already on the
            ' clipboard is replaced and GetData must read it back as a bitmap.
            objmap.CopyMap() 'CopysthemaptotheWindowsclipboard.

            strTempFolder = Path.GetTempPath
            ' The temp file name is fixed, so each call overwrites the previous ZalvaRaMap.bmp
            ' before it is embedded.
            strDrawing = strTempFolder & "ZalvaRaMap" & ".bmp"
            ImgBmp = Clipboard.GetData(DataFormats.Bitmap)
            ImgBmp.Save(strDrawing, ImageFormat.Bmp)

            'DeletesthemapgraphicfromMapPoint.
            objmap.Shapes.Item(1).Delete()
            ' InsertimageintoExcel
            fDrawings = objExcel.ActiveSheet.Shapes
            ' With LinkToFile False and SaveWithDocument True the picture is embedded in the
            ' workbook, and widths and heights of -1 keep the image's own size.
            objShape = fDrawings.AddPicture(strDrawing, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)
            objShape = Nothing

            objPush.Delete()
        Catch ex As Exception
            ' Error 429 is the VB error raised when CreateObject cannot create the ActiveX object,
            ' so here it means MapPoint could not be started.
            If Err.Number = 429 Then
                MsgBox("Microsoft MapPoint Not Installed!")
            Else
                MsgBox("Error: " & Err.Description)
                If objmap IsNot Nothing Then objmap.Saved = True
            End If
        Finally
            ' Marking the map as saved stops MapPoint from treating the throwaway map as having
            ' unsaved changes, on both the success and failure paths.
            If objmap IsNot Nothing Then objmap.Saved = True
            objLoc = Nothing
            objmap = Nothing
            objPush = Nothing
            Application.DoEvents()
        End Try

    End Function


    ''' <summary>
    ''' Each ParamArray item is either an Excel.Range, whose cells become waypoints in order, or a
    ''' single waypoint value. The Bing Maps key in UDF must be set, and nothing is drawn if any
    ''' waypoint fails validation.
    ''' </summary>
    Public Shared Function InsertRouteMapBing(ByRef objExcel As Excel.Application, ByVal oType As Integer, ByVal Output As Integer, ByVal tType As Integer, ByVal ParamArray WPoints() As Object)
        Dim objshape As Object
        Dim strTempFolder As String
        Dim strDrawing As String
        Dim fDrawings As Object
        Dim WPoint As String
        Dim WPoints2 As Object
        Dim itemCount As Single
        Dim cItem As Object
        'BingVars
        Dim valid As Boolean
        Dim lat As Double = 0
        Dim lon As Double = 0
        Dim i As Integer
        Dim strBingWP(25) As String
        Dim Img As System.Drawing.Bitmap
        Dim lForm As New JALRAREN.ZipStream.Utilities.Licensing
        Dim userName As String = lForm.IpAddress
        Dim positionNum As Integer
        Dim confidence As Object
        Dim optimize As JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.OptimizeType
        Dim travelMode As JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.TravelModeType
        Dim strAvoid As String = ""
        Dim hasAvoid As Integer = 0
        Dim Error1 As String

        If UDF.BingMapsKey = "" Then
            MsgBox("You must enter a valid Bing Maps key.")
            Exit Function
        End If

        ' Builds a comma-separated avoid list in a fixed order, and hasAvoid controls whether a
        ' comma is needed. For example, AvoidHighways and AvoidmTolls both set give
        ' "highways,minimizeTolls".
        If UDF.BingAvoidHighways = 1 Then
            strAvoid = "highways"
            hasAvoid = 1
        End If
        If UDF.BingAvoidTolls = 1 Then
            If hasAvoid = 1 Then
                strAvoid = strAvoid & ",tolls"
            Else
                strAvoid = "tolls"
                hasAvoid = 1
            End If
        End If
        If UDF.BingAvoidmHighways = 1 Then
            If hasAvoid = 1 Then
                strAvoid = strAvoid & ",minimizeHighways"
            Else
                strAvoid = "minimizeHighways"
                hasAvoid = 1
            End If
        End If
        If UDF.BingAvoidmTolls = 1 Then
            If hasAvoid = 1 Then
                strAvoid = strAvoid & ",minimizeTolls"
            Else
                strAvoid = "minimizeTolls"
                hasAvoid = 1
            End If
        End If

        Try
            For Each WPoints2 In WPoints
                If TypeOf (WPoints2) Is Excel.Range Then
                    ' Counts the cells of this range. itemCount is never reset, so the limit check
                    ' below applies to the total across all range arguments so far.
                    For Each Row As Object In WPoints2
                        itemCount = itemCount + 1
                    Next

                    If tType = 2 Then
                        If itemCount > 25 Then
                            MsgBox("Please use 2 waypoints when in Transit mode.")
                            Exit Function
                        End If
                    Else
                        If itemCount > 25 Then
                            MsgBox("Please use 25 waypoints or less")
                            Exit Function
                        End If
                    End If

                    For Each cItem In WPoints2
                        ' Cells are trimmed and blank cells are skipped without taking a waypoint
                        ' slot. Values shorter than five characters are passed through FormatZip
                        ' first.
                        WPoint = Trim(cItem.value)
                        If ChkWpoint(WPoint) = False Then WPoint = ""
                        If WPoint <> "" Then
                            If Len(WPoint) < 5 Then WPoint = FormatZip(WPoint)
                            valid = False
                            ' A value of the form "lat|lon" is treated as coordinates when both
                            ' parts are numeric and lie within ±90 and ±180. For example, "40.7 |
                            ' -74.0" is sent as "40.7,-74".
                            positionNum = InStr(1, WPoint, "|")
                            If positionNum > 0 Then
                                lat = Trim(Left(WPoint, positionNum - 1))
                                lon = Trim(Right(WPoint, Len(WPoint) - positionNum))
                                If IsNumeric(lat) And IsNumeric(lon) Then
                                    If (lat < -90 Or lat > 90) Or (lon < -180 Or lon > 180) Then
                                        valid = False
                                    Else
                                        valid = True
                                    End If
                                Else
                                    valid = False
                                End If
                            End If
                            ' Text that is not a valid coordinate pair is geocoded through
                            ' CheckLocateBing only when BingValidateWP is 1, and must come back
                            ' "High". Otherwise it is accepted without checking.
                            If valid = False Then
                                If UDF.BingValidateWP = 1 Then
                                    confidence = CheckLocateBing(10, WPoint, "", "", "", "", 1)
                                Else
                                    confidence = "High"
                                End If
                            End If
                            If confidence = "High" Or valid = True Then
                                If valid = False Then
                                    strBingWP(i) = WPoint
                                Else
                                    strBingWP(i) = lat & "," & lon
                                End If
                            Else
                                ' The address number in the message is its position among the
                                ' waypoints accepted so far, not the cell's position in the range.
                                Error1 = "Address" & (i + 1) & " is ambiguous or invalid in Bing Maps"
                                Error1 = Error1 & " (" & WPoint & ")"
                                MsgBox(Error1)
                                Exit Function
                            End If
                            i = i + 1
                        End If
                    Next
                Else
                    ' Single values follow the same rules as range cells, except that they are not
                    ' trimmed and an empty value still takes a waypoint slot.
                    If ChkWpoint(WPoints2) = False Then WPoints2 = ""
                    If Len(WPoints2) < 5 Then WPoints2 = FormatZip(WPoints2)
                    valid = False
                    positionNum = InStr(1, WPoints2, "|")
                    If positionNum > 0 Then
                        lat = Trim(Left(WPoints2, positionNum - 1))
                        lon = Trim(Right(WPoints2, Len(WPoints2) - positionNum))
                        If IsNumeric(lat) And IsNumeric(lon) Then
                            If (lat < -90 Or lat > 90) Or (lon < -180 Or lon > 180) Then
                                valid = False
                            Else
                                valid = True
                            End If
                        Else
                            valid = False
                        End If
                    End If
                    If valid = False Then
                        If UDF.BingValidateWP = 1 Then
                            confidence = CheckLocateBing(10, WPoints2, "", "", "", "", 1)
                        Else
                            confidence = "High"
                        End If
                    End If
                    If confidence = "High" Or valid = True Then
                        If valid = False Then
                            strBingWP(i) = WPoints2
                        Else
                            strBingWP(i) = lat & "," & lon
                        End If
                    Else
                        Error1 = "Address" & (i + 1) & " is ambiguous or invalid in Bing Maps"
                        Error1 = Error1 & " (" & WPoints2 & ")"
                        MsgBox(Error1)
                        Exit Function
                    End If
                    i = i + 1
                End If
            Next


            ' i now holds the number of accepted waypoints. strBingWP has slots 0 to 25, and this
            ' total is checked against two for transit and 25 for other modes.
            If tType = 2 Then
                If i > 2 Then
                    MsgBox("Please use 2 waypoints when in Transit mode.")
                    Exit Function
                End If
            Else
                If i > 25 Then
                    MsgBox("Please use 25 waypoints or less.")
                    Exit Function
                End If
            End If

            ' Unknown route and travel-mode codes fall back to distance optimisation and driving.
            Select Case oType
                Case 0  'jalrarenRouteTypeByDistance
                    optimize = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.OptimizeType.distance
                Case 1  'jalrarenRouteTypeByDistanceAndTime
                    optimize = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.OptimizeType.time
                Case 2  'jalrarenRouteTypeByTime
                    optimize = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.OptimizeType.timeWithTraffic
                Case Else
                    optimize = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.OptimizeType.distance
            End Select

            Select Case tType
                Case 0  'jalrarenTravelModeDriving
                    travelMode = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.TravelModeType.driving
                Case 1  'jalrarenTravelModeWalking
                    travelMode = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.TravelModeType.walking
                Case 2  'jalrarenTravelModeTransit
                    travelMode = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.TravelModeType.transit
                Case Else
                    travelMode = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.TravelModeType.driving
            End Select

            ' Trims the waypoint array to the i entries actually filled, so no empty trailing
            ' slots are sent to Bing.
            ReDim Preserve strBingWP(i - 1)


            Dim DistUnits As JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.DistanceUnitType = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.DistanceUnitType.miles

            Dim mapStyle1 As JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType
            ' UDF.MapStyle codes 0 to 4 map to road, aerial, aerialWithLabels, canvasLight and
            ' canvasDark, and any other code also gives canvasDark.
            Select Case UDF.MapStyle
                Case 0  ' Map
                    mapStyle1 = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.road
                Case 1  '  Birds Eye
                    mapStyle1 = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.aerial
                Case 2  '  Road with Terrain labels
                    mapStyle1 = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.aerialWithLabels
                Case 3  '  Aerial
                    mapStyle1 = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.canvasLight
                Case 4  '  Bing Treatment Road
                    mapStyle1 = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.canvasDark
                Case Else   '  Bing Treatment Road
                    mapStyle1 = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.canvasDark
            End Select

            ' Distances default to miles, and only Output values 7 and 9 switch them to
            ' kilometres.
            If Output = 7 Or Output = 9 Then
                DistUnits = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.DistanceUnitType.km
            End If

            ' The size string is "width,height" in pixels. Every code gives a square image except
            ' 8, which gives "2000,1500", and unknown codes give "400,400".
            Dim mapSize1 As String = "400,400"
            Select Case UDF.MapSize
                Case 0  ' small
                    mapSize1 = "300,300"
                Case 1  '  medium
                    mapSize1 = "350,350"
                Case 2  '  large
                    mapSize1 = "400,400"
                Case 3  '  extra large
                    mapSize1 = "500,500"
                Case 4  '  extra extra large
                    mapSize1 = "700,700"
                Case 5  '  extra extra extra large
                    mapSize1 = "1000,1000"
                Case 6  '  extra extra extra large
                    mapSize1 = "1200,1200"
                Case 7  '  extra extra extra large
                    mapSize1 = "1500,1500"
                Case 8  '  extra extra extra large
                    mapSize1 = "2000,1500"
                Case Else   '  large
                    mapSize1 = "400,400"
            End Select
            ' The transit time is today's date followed by UDF.BingStartTime and is treated as an
            ' arrive-by time.
            Dim r1 As JALRAREN.Data.Entities.ZipStream.BingMaps.Response = UserSession.BingMaps.GetRouteGraphic(mapStyle1, strBingWP, travelMode, optimize, mapSize1, strAvoid, Today & " " & UDF.BingStartTime, False, JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.TransitTimeType.ArrivedBy, Nothing)

            strTempFolder = Path.GetTempPath
            ' As with the drive-time map, the fixed temp file name is overwritten on every call
            ' before the image is embedded at the active cell.
            strDrawing = strTempFolder & "ZalvaRaRoute" & ".bmp"
            Img = r1.MapImage
            Img.Save(strDrawing, ImageFormat.Bmp)
            ' InsertimageintoExcel
            fDrawings = objExcel.ActiveSheet.Shapes
            objshape = fDrawings.AddPicture(strDrawing, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)
            objshape = Nothing
        Catch ex As Exception
            ' Any failure, including in the Bing request or the image save, ends in a message box,
            ' and nothing is inserted.
            MsgBox("Error: " & Err.Description)
        End Try

    End Function

End Class
