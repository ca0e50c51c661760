#Region "Imported Namespaces"

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text.RegularExpressions
Imports AddinExpress.MSO
Imports JALRAREN.ZipStream
Imports JALRAREN.ZipStream.Data.Entities
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.Utilities.RouteOptimization
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

#End Region

Partial Public Class Common

#Region "Route Optimization Functions"
    ''' <summary>
    ''' Turns each stop into a City, in input order. Each City keeps the checked text as its key,
    ''' the degrees as latitude and longitude, and a plane point for routing. Returns Nothing if any
    ''' stop cannot be located or if an exception is raised.
    ''' </summary>
    Public Shared Function GeocodeWaypointsBing(WPoints) As IList(Of City)

        Dim i As Integer
        Dim LatObj As Object
        Dim Lng As Object
        Dim GoodLatLng As Boolean
        Dim IDX As Integer

        Dim L2 As String
        Dim rtnCheck As Object
        Dim rtnString As String
        Dim rmDelim As Object
        Dim PCnt As Double
        Dim clon As Double
        Dim clat As Double
        Dim lon1 As Double
        Dim lat1 As Double
        Dim dLon As Double
        Dim dLat As Double
        Dim radiusVariation As Single = 1.0
        Dim atCities As New List(Of City)

        Try
            For Each wp As Object In WPoints
                IDX += 1
            Next

            For Each wp As Object In WPoints
                i += 1
                'create city
                L2 = Trim(wp)
                If Not ChkWpoint(L2) Then L2 = ""

                GoodLatLng = False
                If L2 <> "" Then
                    'length check
                    If Len(L2) < 5 Then
                        ' Entries shorter than 5 characters pass through FormatZip before the
                        ' coordinate check and the lookup.
                        L2 = FormatZip(L2)
                    End If

                    ' A stop written as "lat|lon", with both parts numeric and within ±90 and
                    ' ±180, is used as is. Anything else, including out-of-range numbers, goes to
                    ' the geocoder as text.
                    rmDelim = InStr(1, L2, "|")
                    If rmDelim > 0 Then
                        LatObj = Trim(Left(L2, rmDelim - 1))
                        Lng = Trim(Right(L2, Len(L2) - (rmDelim)))

                        If IsNumeric(LatObj) And IsNumeric(Lng) Then
                            LatObj = CDbl(LatObj)
                            Lng = CDbl(Lng)
                            If LatObj < -90 Or LatObj > 90 Or Lng < -180 Or Lng > 180 Then
                                GoodLatLng = False
                            Else
                                GoodLatLng = True
                            End If
                        Else
                            GoodLatLng = False
                        End If
                    End If
                End If

                If Not GoodLatLng Then

                    rtnCheck = CheckLocateBing(10, L2, "", "", "", "", 1) '2=rtn 5 char zip 10=rtn default search 3=rtn lat/lon
                    ' Only "High" or "Medium" confidence is accepted. The first stop that fails
                    ' ends the whole run with a message and Nothing.
                    If rtnCheck <> "High" And rtnCheck <> "Medium" Then
                        MsgBox("Address " & i & " Not Found! (" & L2 & ")", vbInformation, "Geocoding Error")
                        Return Nothing
                    Else
                        rtnString = CheckLocateBing(3, L2, "", "", "", "", 1) '2=rtn 5 char zip 10=rtn default search 3=rtn lat/lon
                        ' The answer is "lat|lon", so sa(0) is latitude and sa(1) longitude.
                        Dim sa = rtnString.Split("|"c)

                        lat1 = sa(0)
                        lon1 = sa(1)
                        dLat = (lat1 * Math.PI / 180)
                        dLon = (lon1 * Math.PI / 180)
                        ' Projects the point onto the Earth's equatorial plane with radius 6371
                        ' km: clat = R·cos(lat)·cos(lon), clon = R·cos(lat)·sin(lon). Example: 0,0
                        ' gives clat 6371, clon 0; 0,90 gives clat about 0, clon 6371.
                        clat = 6371 * Math.Cos(dLat) * Math.Cos(dLon)
                        clon = 6371 * Math.Cos(dLat) * Math.Sin(dLon)

                        'tuning process for the incrimental radius change to spread the cities out,
                        'otherwise cities end up stacked on each other, creating a single city for multiples
                        clat += 6371
                        ' Together with the line above, this moves both values from -6371..6371
                        ' into 0..12742, so the point 0,0 ends at clat 12742, clon 6371.
                        clon += 6371

                        'here is where the above explained radius increments happens, note this is only useful for clustered cities
                        For C As Integer = 0 To atCities.Count - 1
                            ' A stop counts as a repeat when its text or its geocoded degrees
                            ' equal an earlier stop's. Only the first match is used, and only the
                            ' clat value is moved.
                            If L2 = atCities(C).GetKey() Or (lat1 = atCities(C).Latitude And lon1 = atCities(C).Longitude) Then
                                ' radiusVariation counts up over the whole list, not per stop. The
                                ' first repeat found moves 0.00001 km (about 1 cm), the next
                                ' 0.00002, and so on, so repeated stops end at distinct points.
                                clat += radiusVariation * 0.00001
                                radiusVariation += 1
                                Exit For
                            End If
                        Next

                        atCities.Add(New City(L2, sa(0), sa(1), New Point2(clon, clat)))

                    End If
                Else

                    lat1 = LatObj
                    lon1 = Lng

                    dLat = (lat1 * Math.PI / 180)
                    dLon = (lon1 * Math.PI / 180)
                    clat = 6371 * Math.Cos(dLat) * Math.Cos(dLon)
                    clon = 6371 * Math.Cos(dLat) * Math.Sin(dLon)

                    'tuning process for the incrimental radius change to spread the cities out,
                    'otherwise cities end up stacked on each other, creating a single city for multiples
                    clat += 6371
                    clon += 6371

                    'here is where the above explained radius increments happens, note this is only useful for clustered cities
                    For C As Integer = 0 To atCities.Count - 1
                        ' Typed coordinates are matched on their text only, not on their degrees.
                        If L2 = atCities(C).GetKey() Then
                            clat += radiusVariation * 0.00001
                            radiusVariation += 1
                            Exit For
                        End If
                    Next

                    atCities.Add(New City(L2, LatObj, Lng, New Point2(clon, clat)))

                End If
            Next

            GeocodeWaypointsBing = atCities
        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Geocodes the stops with Bing, then finds a visiting order. Returns Nothing when geocoding
    ''' returns Nothing or an exception is raised.
    ''' </summary>
    Public Shared Function OptimizeRoutingWayPointsBing(WPoints As Object) As IList(Of RouteOptimization.City)

        Dim cCities As List(Of RouteOptimization.City)

        Try
            Dim stopWatch As New Stopwatch()
            stopWatch.Start()

            cCities = GeocodeWaypointsBing(WPoints)

            stopWatch.Stop()

            If cCities Is Nothing Then Return Nothing

            Dim tourDistance As Double

            ' More than 10 stops go to ACO and 10 or fewer to BruteForce. With 10 stops there are
            ' already 10! = 3,628,800 orderings.
            If cCities.Count > 10 Then
                Dim aco = New RouteOptimization.ACO()
                aco.SetCities(cCities)
                ' FixedEndBing must be exactly 1 to keep the last stop in place. Any other value
                ' leaves the end free.
                If UDF.FixedEndBing = 1 Then aco.ForceEndCity = True Else aco.ForceEndCity = False
                aco.Calculate()
                tourDistance = aco.BestRouteDistance()
                Return aco.BestRoute()
            Else
                Dim exhaust = New RouteOptimization.BruteForce()
                exhaust.SetCities(cCities)
                If UDF.FixedEndBing = 1 Then exhaust.ForceEndCity = True Else exhaust.ForceEndCity = False
                exhaust.Calculate()
                tourDistance = exhaust.BestRouteDistance()
                Return exhaust.BestRoute()
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Works like the Bing version, but also accepts "lat,lon" and stores typed coordinates with a
    ''' comma key. Returns Nothing if any stop cannot be located or if an exception is raised.
    ''' </summary>
    Public Shared Function GeocodeWaypointsHere(WPoints) As IList(Of City)

        Dim i As Integer
        Dim LatObj As Object
        Dim Lng As Object
        Dim GoodLatLng As Boolean
        Dim IDX As Integer

        Dim L2 As String
        Dim rtnCheck As Object
        Dim rtnString As String
        Dim rmDelim As Object
        Dim PCnt As Double
        Dim clon As Double
        Dim clat As Double
        Dim lon1 As Double
        Dim lat1 As Double
        Dim dLon As Double
        Dim dLat As Double
        Dim radiusVariation As Single = 1.0
        Dim atCities As New List(Of City)
        ' Matches "lat,lon" with latitude 0 to 90 and longitude 0 to 180, each with an optional
        ' sign and decimals, and spaces allowed around the parts. "40.7, -74.0" matches. "91,10"
        ' and "40.7;-74.0" do not.
        Dim latLongPattern As String = "^\s*[-+]?([1-8]?\d(\.\d+)?|90(\.0+)?),\s*[-+]?((1[0-7]\d(\.\d+)?|180(\.0+)?)|\d{1,2}(\.\d+)?)\s*$"
        Dim latLongExpression As Regex = New Regex(latLongPattern)
        Try
            For Each wp As Object In WPoints
                IDX += 1
            Next

            For Each wp As Object In WPoints
                i += 1
                'create city
                L2 = Trim(wp)
                If latLongExpression.IsMatch(L2) Then
                    ' Rewrites the comma form into the "lat|lon" form that the split below
                    ' expects.
                    L2 = L2.Replace(",", "|")
                End If
                If Not ChkWpoint(L2) Then L2 = ""

                GoodLatLng = False
                If L2 <> "" Then
                    'length check
                    If Len(L2) < 5 Then
                        L2 = FormatZip(L2)
                    End If

                    rmDelim = InStr(1, L2, "|")
                    If rmDelim > 0 Then
                        LatObj = Trim(Left(L2, rmDelim - 1))
                        Lng = Trim(Right(L2, Len(L2) - (rmDelim)))

                        If IsNumeric(LatObj) And IsNumeric(Lng) Then
                            LatObj = CDbl(LatObj)
                            Lng = CDbl(Lng)
                            If LatObj < -90 Or LatObj > 90 Or Lng < -180 Or Lng > 180 Then
                                GoodLatLng = False
                            Else
                                GoodLatLng = True
                            End If
                        Else
                            GoodLatLng = False
                        End If
                    End If
                End If

                If Not GoodLatLng Then

                    rtnCheck = CheckLocateHere(12, L2, "", "", "", "", 1) '2=rtn 5 char zip 10=rtn default search 3=rtn lat/lon
                    ' Only "High" confidence is accepted here. The first stop that fails ends the
                    ' run with a message and Nothing.
                    If rtnCheck <> "High" Then
                        MsgBox("Address " & i & " Not Found! (" & L2 & ")", vbInformation, "Geocoding Error")
                        Return Nothing
                    Else
                        rtnString = CheckLocateHere(3, L2, "", "", "", "", 1) '2=rtn 5 char zip 10=rtn default search 3=rtn lat/lon
                        Dim sa = rtnString.Split("|"c)

                        lat1 = sa(0)
                        lon1 = sa(1)
                        dLat = (lat1 * Math.PI / 180)
                        dLon = (lon1 * Math.PI / 180)
                        clat = 6371 * Math.Cos(dLat) * Math.Cos(dLon)
                        clon = 6371 * Math.Cos(dLat) * Math.Sin(dLon)

                        'tuning process for the incrimental radius change to spread the cities out,
                        'otherwise cities end up stacked on each other, creating a single city for multiples
                        clat += 6371
                        clon += 6371

                        'here is where the above explained radius increments happens, note this is only useful for clustered cities
                        For C As Integer = 0 To atCities.Count - 1
                            If L2 = atCities(C).GetKey() Or (lat1 = atCities(C).Latitude And lon1 = atCities(C).Longitude) Then
                                clat += radiusVariation * 0.00001
                                radiusVariation += 1
                                Exit For
                            End If
                        Next

                        atCities.Add(New City(L2, CDbl(sa(0)), CDbl(sa(1)), New Point2(clon, clat)))
                    End If
                Else

                    lat1 = LatObj
                    lon1 = Lng

                    dLat = (lat1 * Math.PI / 180)
                    dLon = (lon1 * Math.PI / 180)
                    clat = 6371 * Math.Cos(dLat) * Math.Cos(dLon)
                    clon = 6371 * Math.Cos(dLat) * Math.Sin(dLon)

                    'tuning process for the incrimental radius change to spread the cities out,
                    'otherwise cities end up stacked on each other, creating a single city for multiples
                    clat += 6371
                    clon += 6371

                    'here is where the above explained radius increments happens, note this is only useful for clustered cities
                    For C As Integer = 0 To atCities.Count - 1
                        If L2 = atCities(C).GetKey() Then
                            clat += radiusVariation * 0.00001
                            radiusVariation += 1
                            Exit For
                        End If
                    Next

                    ' The stored key uses a comma, whether the stop was typed with a comma or a
                    ' pipe.
                    L2 = L2.Replace("|", ",")

                    atCities.Add(New City(L2, CDbl(LatObj), CDbl(Lng), New Point2(clon, clat)))
                End If
            Next

            GeocodeWaypointsHere = atCities
        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Geocodes the stops with HERE, then orders them. The same 10-stop threshold applies, and the
    ''' fixed end follows FixedEndHere.
    ''' </summary>
    Public Shared Function OptimizeRoutingWayPointsHere(WPoints As Object) As IList(Of RouteOptimization.City)

        Dim cCities As List(Of RouteOptimization.City)

        Try
            Dim stopWatch As New Stopwatch()
            stopWatch.Start()

            cCities = GeocodeWaypointsHere(WPoints)

            stopWatch.Stop()

            If cCities Is Nothing Then Return Nothing

            Dim tourDistance As Double

            If cCities.Count > 10 Then
                Dim aco = New RouteOptimization.ACO()
                aco.SetCities(cCities)
                ' FixedEndHere must be exactly 1 to keep the last stop in place.
                If UDF.FixedEndHere = 1 Then aco.ForceEndCity = True Else aco.ForceEndCity = False
                aco.Calculate()
                tourDistance = aco.BestRouteDistance()
                Return aco.BestRoute()
            Else
                Dim exhaust = New RouteOptimization.BruteForce()
                exhaust.SetCities(cCities)
                If UDF.FixedEndHere = 1 Then exhaust.ForceEndCity = True Else exhaust.ForceEndCity = False
                exhaust.Calculate()
                tourDistance = exhaust.BestRouteDistance()
                Return exhaust.BestRoute()
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Google variant of the geocoding step, with the same parsing and spreading rules as the Bing
    ''' version.
    ''' </summary>
    Public Shared Function GeocodeWaypointsGoogle_SAVE(WPoints) As IList(Of City)

        Dim i As Integer
        Dim LatObj As Object
        Dim Lng As Object
        Dim GoodLatLng As Boolean
        Dim IDX As Integer

        Dim L2 As String
        Dim rtnCheck As Object
        Dim rtnString As String
        Dim rmDelim As Object
        Dim PCnt As Double
        Dim clon As Double
        Dim clat As Double
        Dim lon1 As Double
        Dim lat1 As Double
        Dim dLon As Double
        Dim dLat As Double
        Dim radiusVariation As Single = 1.0
        Dim atCities As New List(Of City)
        Try
            For Each wp As Object In WPoints
                IDX += 1
            Next

            For Each wp As Object In WPoints
                i += 1
                'create city
                L2 = Trim(wp)
                If Not ChkWpoint(L2) Then L2 = ""

                If L2 <> "" Then
                    'length check
                    If Len(L2) < 5 Then
                        L2 = FormatZip(L2)
                    End If

                    GoodLatLng = False
                    rmDelim = InStr(1, L2, "|")
                    If rmDelim > 0 Then
                        LatObj = Trim(Left(L2, rmDelim - 1))
                        Lng = Trim(Right(L2, Len(L2) - (rmDelim)))

                        If IsNumeric(LatObj) And IsNumeric(Lng) Then
                            LatObj = CDbl(LatObj)
                            Lng = CDbl(Lng)
                            If LatObj < -90 Or LatObj > 90 Or Lng < -180 Or Lng > 180 Then
                                GoodLatLng = False
                            Else
                                GoodLatLng = True
                            End If
                        Else
                            GoodLatLng = False
                        End If
                    End If
                End If

                If Not GoodLatLng Then

                    rtnCheck = CheckLocateGoogle(12, L2, "", "", "", "", 1) '2=rtn 5 char zip 10=rtn default search 3=rtn lat/lon
                    ' Only the exact answer "Invalid Location" counts as not found. Any other
                    ' answer is looked up for coordinates.
                    If rtnCheck = "Invalid Location" Then
                        MsgBox("Address " & i & " Not Found! (" & L2 & ")", vbInformation, "Geocoding Error")
                        Return Nothing
                    Else
                        rtnString = CheckLocateGoogle(3, L2, "", "", "", "", 1) '2=rtn 5 char zip 10=rtn default search 3=rtn lat/lon
                        Dim sa = rtnString.Split("|"c)

                        lat1 = sa(0)
                        lon1 = sa(1)
                        dLat = (lat1 * Math.PI / 180)
                        dLon = (lon1 * Math.PI / 180)
                        clat = 6371 * Math.Cos(dLat) * Math.Cos(dLon)
                        clon = 6371 * Math.Cos(dLat) * Math.Sin(dLon)

                        'tuning process for the incrimental radius change to spread the cities out,
                        'otherwise cities end up stacked on each other, creating a single city for multiples
                        clat += 6371
                        clon += 6371

                        'here is where the above explained radius increments happens, note this is only useful for clustered cities
                        For C As Integer = 0 To atCities.Count - 1
                            If L2 = atCities(C).GetKey() Or (lat1 = atCities(C).Latitude And lon1 = atCities(C).Longitude) Then
                                clat += radiusVariation * 0.00001
                                radiusVariation += 1
                                Exit For
                            End If
                        Next

                        atCities.Add(New City(L2, sa(0), sa(1), New Point2(clon, clat)))
                    End If
                Else

                    lat1 = LatObj
                    lon1 = Lng

                    dLat = (lat1 * Math.PI / 180)
                    dLon = (lon1 * Math.PI / 180)
                    clat = 6371 * Math.Cos(dLat) * Math.Cos(dLon)
                    clon = 6371 * Math.Cos(dLat) * Math.Sin(dLon)

                    'tuning process for the incrimental radius change to spread the cities out,
                    'otherwise cities end up stacked on each other, creating a single city for multiples
                    clat += 6371
                    clon += 6371

                    'here is where the above explained radius increments happens, note this is only useful for clustered cities
                    For C As Integer = 0 To atCities.Count - 1
                        If L2 = atCities(C).GetKey() Then
                            clat += radiusVariation * 0.00001
                            radiusVariation += 1
                            Exit For
                        End If
                    Next

                    atCities.Add(New City(L2, LatObj, Lng, New Point2(clon, clat)))
                End If
            Next

            GeocodeWaypointsGoogle_SAVE = atCities
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Google variant of the routing step, with the fixed end taken from FixedEndGoogle.
    ''' </summary>
    Public Shared Function OptimizeRoutingWayPointsGoogle_SAVE(WPoints As Object) As IList(Of RouteOptimization.City)

        Dim cCities As List(Of RouteOptimization.City)

        Try
            Dim stopWatch As New Stopwatch()
            stopWatch.Start()

            cCities = GeocodeWaypointsGoogle_SAVE(WPoints)

            stopWatch.Stop()

            If cCities Is Nothing Then Return Nothing

            Dim tourDistance As Double

            If cCities.Count > 10 Then
                Dim aco = New RouteOptimization.ACO()
                aco.SetCities(cCities)
                ' FixedEndGoogle must be exactly 1 to keep the last stop in place.
                If UDF.FixedEndGoogle = 1 Then aco.ForceEndCity = True Else aco.ForceEndCity = False
                aco.Calculate()
                tourDistance = aco.BestRouteDistance()
                Return aco.BestRoute()
            Else
                Dim exhaust = New RouteOptimization.BruteForce()
                exhaust.SetCities(cCities)
                If UDF.FixedEndGoogle = 1 Then exhaust.ForceEndCity = True Else exhaust.ForceEndCity = False
                exhaust.Calculate()
                tourDistance = exhaust.BestRouteDistance()
                Return exhaust.BestRoute()
            End If

        Catch ex As Exception
        End Try

    End Function


#End Region
End Class
