' Builds route maps and ordered routes for an Excel add-in. Way points arrive as cell ranges or
' plain values and are flattened to text. ProcessWayPointsEntries then resolves each one to a pair
' of the original entry and either a "lat,lng" string, an error text or the unchanged text.
' OptimizeRoutingWayPoints projects those pairs to City points and picks a visiting order by brute
' force or ant colony search. The two map methods ask the Here or Google service on UserSession
' for an image, save it to one shared temp bitmap and place it on the active sheet at
' InsertMapLeft/InsertMapTop.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.ZipStream.Data.Entities
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Common.Extensions
Imports JALRAREN.ZipStream.Utilities.GeoSpatial.BingApi
Imports JALRAREN.ZipStream.Utilities.RouteOptimization
Imports JALRAREN.ZipStream.Utilities

Partial Public Class Common

    Public Shared Function InsertRoutingMapHere(ByRef objExcel As Excel.Application, ByVal WPoints As List(Of String), polyline As String)

        ' Here expects the size as "width,height" with a comma. UDF.HereMapSize is an index from 0
        ' to 8, so 4 gives "700,700", and any other value falls back to "400,400".
        Dim MapSize As String = "400,400"
        Select Case UDF.HereMapSize
            Case 0 : MapSize = "300,300"
            Case 1 : MapSize = "350,350"
            Case 2 : MapSize = "400,400"
            Case 3 : MapSize = "500,500"
            Case 4 : MapSize = "700,700"
            Case 5 : MapSize = "1000,1000"
            Case 6 : MapSize = "1200,1200"
            Case 7 : MapSize = "1500,1500"
            Case 8 : MapSize = "2000,1500"
            Case Else
                MapSize = "400,400"
        End Select

        Dim geocode As Boolean = True
        Dim Cache As Boolean = False
        Dim ErrMsg As String = ""
        ' The image is used only when one comes back and ErrMsg is still empty after the call.
        Dim MapImage = UserSession.HereApi.RoutingMap(ErrMsg, Cache, WPoints.ToArray(), polyline, CStr(UDF.HereMapStyle), MapSize, "JALRARENZipCodePremium", "car", "fast", geocode, False, False)
        ' The file name is fixed and also used by the Google path, so each insert overwrites the
        ' previous bitmap in the temp folder.
        Dim filepath As String = Path.GetTempPath() & "ZalvaRaRoute.bmp"
        If MapImage Is Nothing Or ErrMsg <> "" Then
            MsgBox($"Could not create Routing Map: {ErrMsg}")
        Else
            MapImage.Save(filepath, ImageFormat.Bmp)
            ' LinkToFile False with SaveWithDocument True embeds a copy, so overwriting the temp
            ' file later leaves this picture intact. Width and Height of -1 keep the image's own
            ' size.
            objExcel.ActiveSheet.Shapes.AddPicture(filepath, LinkToFile:=False, SaveWithDocument:=True, Left:=InsertMapLeft, Top:=InsertMapTop, Width:=-1, Height:=-1)
        End If
    End Function

    Public Shared Function InsertRoutingMapGoogle(ByRef objExcel As Excel.Application, ByVal WPoints As List(Of String))

        ' Unlike the Here path, Google takes the size as "widthxheight"; for example, index 3
        ' gives "500x500".
        Dim MapSize As String = "400x400"
        Select Case UDF.GoogleMapSize
            Case 0 : MapSize = "300x300"
            Case 1 : MapSize = "350x350"
            Case 2 : MapSize = "400x400"
            Case 3 : MapSize = "500x500"
            Case 4 : MapSize = "700x700"
            Case 5 : MapSize = "1000x1000"
            Case 6 : MapSize = "1200x1200"
            Case 7 : MapSize = "1500x1500"
            Case 8 : MapSize = "2000x1500"
            Case Else
                MapSize = "400x400"
        End Select

        ' UDF.MapStyle indexes 0 to 3 select the Google map type names; any other value means
        ' "roadmap".
        Dim MapStyle As String = "roadmap"
        Select Case UDF.MapStyle
            Case 0 : MapStyle = "roadmap"
            Case 1 : MapStyle = "satellite"
            Case 2 : MapStyle = "terrain"
            Case 3 : MapStyle = "hybrid"
            Case Else
                MapStyle = "roadmap"
        End Select

        Dim Cache As Boolean = False
        Dim ErrMsg As String = ""
        ' This call takes no polyline or geocode flag; the service receives only the way point
        ' texts.
        Dim MapImage = UserSession.GoogleMapsApi.RoutingMap(ErrMsg, Cache, WPoints.ToArray(), "JALRARENZipCodePremium", MapStyle, MapSize, False, False)
        Dim filepath As String = Path.GetTempPath() & "ZalvaRaRoute.bmp"
        If MapImage Is Nothing Or ErrMsg <> "" Then
            MsgBox($"Could not create Routing Map: {ErrMsg}")
        Else
            MapImage.Save(filepath, ImageFormat.Bmp)
            objExcel.ActiveSheet.Shapes.AddPicture(filepath, LinkToFile:=False, SaveWithDocument:=True, Left:=InsertMapLeft, Top:=InsertMapTop, Width:=-1, Height:=-1)
        End If
    End Function

    ''' <summary>
    ''' Only the first argument is read, and it must have a Length and be indexable. A 3-element
    ''' string array becomes a 3-element Object array. With no arguments, strings(0) throws.
    ''' </summary>
    Public Shared Function ConvertStringArrayToObjectArray(ParamArray strings() As Object) As Object()
        Dim UserWayPoints() As Object
        ReDim UserWayPoints(strings(0).Length - 1)

        For x As Integer = 0 To strings(0).Length - 1 Step 1
            UserWayPoints(x) = strings(0)(x)
        Next

        Return UserWayPoints

    End Function

    ''' <summary>
    ''' Older variant of ProcessWayPointsEntries. A blank cell makes V.value.ToString throw, and the
    ''' inner Catch then stops flattening at that cell. Zip codes are detected by a hyphen or an
    ''' integer test, and the coordinates are joined in the current culture.
    ''' </summary>
    Public Shared Function ProcessWayPointsEntries_SAVE(ByRef UserWayPoints As List(Of String), ByRef ModifiedWayPoints As List(Of Tuple(Of String, String)), ParamArray WPoints() As Object)

        Try

            'WPoints is given input string or range is selection.. make sure we can flatten it.
            Dim strErrorMessage = String.Empty

            ' Both ByRef lists are replaced, so the caller always gets fresh lists, never ones
            ' appended to its old lists.
            UserWayPoints = New List(Of String)
            ModifiedWayPoints = New List(Of Tuple(Of String, String))

            'create a list of waypoints from user input
            Try
                For Each U In WPoints
                    If TypeOf (U) Is Excel.Range Then
                        For Each V In U
                            UserWayPoints.Add(V.value.ToString().Trim())
                        Next
                    Else
                        UserWayPoints.Add(U.ToString.Trim())
                    End If
                Next
            Catch ex As Exception

            End Try

            'if user input is a list of latitude|longitude values, add them to a list of modified values else
            'look up the zip code in the feed data, else if there's no match, issue error message
            Try
                ' Gives the 1-based position of the entry, used only in error texts.
                Dim indexOfUserEnteredValue As Short = 0

                For Each pt As String In UserWayPoints
                    indexOfUserEnteredValue += 1
                    If pt.Contains("|") Then 'pt is a latitude longitude value
                        Dim Latlng As String() = pt.Split("|")
                        If Latlng(0).IsValidLatitude And Latlng(1).IsValidLongitude Then
                            ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, Latlng(0) & "," & Latlng(1)))
                        Else
                            strErrorMessage = "Address " & indexOfUserEnteredValue & " is ambiguous or invalid"
                            strErrorMessage &= " (" & pt & ")"
                            ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, strErrorMessage))
                        End If
                    Else

                        ' Hyphenated input is formatted first so that the IsInteger test sees the
                        ' formatted value.
                        If pt.Contains("-") Then pt = Common.FormatZip(pt)
                        If pt.IsInteger() Then
                            pt = Common.FormatZip(pt)
                            Dim zipQuery As String = $"SELECT Latitude, Longitude FROM {UserSession.FeedDataTableName} WHERE ZipCode = '{Replace(Common.FormatZip(pt), "'", "''")}'"
                            Dim zipDt As DataTable = UserSession.FeedManager.ExecuteSql(zipQuery)

                            If zipDt.Columns.Count = 2 And zipDt.Rows.Count <> 0 Then
                                ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, zipDt.Rows(0)(0) & "," & zipDt.Rows(0)(1)))
                            Else
                                strErrorMessage = "Address " & indexOfUserEnteredValue & " is ambiguous or invalid"
                                strErrorMessage &= " (" & pt & ")"
                                ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, strErrorMessage))
                            End If
                        Else
                            ' Any entry that is neither coordinates nor a number is kept unchanged
                            ' in both items.
                            ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, pt))
                        End If

                    End If
                Next
            Catch ex As Exception

            End Try


        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Fills ModifiedWayPoints with one tuple per flattened entry, in input order, until an
    ''' exception ends the loop. Item1 is the entry, or the formatted zip. Item2 is "lat,lng", an
    ''' "ambiguous or invalid" text, or the entry unchanged. Callers must tell these apart before
    ''' parsing, because the function itself returns no value.
    ''' </summary>
    Public Shared Function ProcessWayPointsEntries(ByRef UserWayPoints As List(Of String), ByRef ModifiedWayPoints As List(Of Tuple(Of String, String)), ParamArray WPoints() As Object)

        Try

            'WPoints is given input string or range is selection.. make sure we can flatten it.
            Dim strErrorMessage = String.Empty

            UserWayPoints = New List(Of String)
            ModifiedWayPoints = New List(Of Tuple(Of String, String))

            'create a list of waypoints from user input
            Try
                For Each U In WPoints
                    If TypeOf (U) Is Excel.Range Then
                        For Each V In U
                            ' Empty cells are skipped, so a blank inside the selection does not
                            ' cut the list short.
                            If V.value IsNot Nothing Then UserWayPoints.Add(V.value.ToString().Trim())
                        Next
                    Else
                        UserWayPoints.Add(U.ToString.Trim())
                    End If
                Next
            Catch ex As Exception

            End Try

            'if user input is a list of latitude|longitude values, add them to a list of modified values else
            'look up the zip code in the feed data, else if there's no match, issue error message
            Try
                Dim indexOfUserEnteredValue As Short = 0

                For Each pt As String In UserWayPoints
                    indexOfUserEnteredValue += 1
                    ' "40.7|-74.0" becomes Item2 "40.7,-74.0". An entry with nothing after the bar
                    ' makes Latlng(1) throw, and the inner Catch then drops all remaining entries.
                    ' And evaluates both checks.
                    If pt.Contains("|") Then 'pt is a latitude longitude value
                        Dim Latlng As String() = pt.Split("|")
                        If Latlng(0).IsValidLatitude And Latlng(1).IsValidLongitude Then
                            ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, Latlng(0) & "," & Latlng(1)))
                        Else
                            strErrorMessage = "Address " & indexOfUserEnteredValue & " is ambiguous or invalid"
                            strErrorMessage &= " (" & pt & ")"
                            ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, strErrorMessage))
                        End If
                    Else

                        'Does way point contain a zip or zip + 4 ?
                        If pt.IsZipOrZipPlus4() Then
                            ' pt is reassigned, so Item1 holds the formatted zip rather than the
                            ' raw input.
                            pt = Common.FormatZip(pt)
                            ' Single quotes are doubled so that the value stays inside the SQL
                            ' string literal.
                            Dim zipQuery As String = $"SELECT Latitude, Longitude FROM {UserSession.FeedDataTableName} WHERE ZipCode = '{Replace(Common.FormatZip(pt), "'", "''")}'"
                            Dim zipDt As DataTable = UserSession.FeedManager.ExecuteSql(zipQuery)

                            ' A match needs exactly the two selected columns and at least one row.
                            ' When several rows match, the first row is used.
                            If zipDt.Columns.Count = 2 And zipDt.Rows.Count <> 0 Then
                                ' InvariantCulture fixes '.' as the decimal mark, so the ","
                                ' separator stays unambiguous and OptimizeRoutingWayPoints can
                                ' parse the values back with InvariantCulture.
                                ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, Convert.ToString(zipDt.Rows(0)(0), CultureInfo.InvariantCulture) & "," & Convert.ToString(zipDt.Rows(0)(1), CultureInfo.InvariantCulture)))
                            Else
                                strErrorMessage = "Address " & indexOfUserEnteredValue & " is ambiguous or invalid"
                                strErrorMessage &= " (" & pt & ")"
                                ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, strErrorMessage))
                            End If
                        Else
                            ModifiedWayPoints.Add(New Tuple(Of String, String)(pt, pt))
                        End If

                    End If
                Next
            Catch ex As Exception

            End Try


        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Each Item2 must be "lat,lng". An error text or plain address makes Double.Parse or Latlng(1)
    ''' throw, and the Catch then leaves the function returning Nothing.
    ''' </summary>
    Public Shared Function OptimizeRoutingWayPoints(WayPoints As List(Of Tuple(Of String, String))) As IList(Of City)

        Try

            Dim repeatCount As Single = 1
            Dim cities As New List(Of City)()

            For Each pt In WayPoints

                Dim Latlng As String() = pt.Item2.Split(",")

                ' Converts degrees to radians for Math.Cos and Math.Sin.
                Dim rLat = Double.Parse(Latlng(0), CultureInfo.InvariantCulture) * Math.PI / 180
                Dim rLon = Double.Parse(Latlng(1), CultureInfo.InvariantCulture) * Math.PI / 180

                ' Projects onto a sphere of radius 6371 km, the mean Earth radius: x =
                ' R·cos(lat)·cos(lon) and y = R·cos(lat)·sin(lon).
                Dim clat = 6371 * Math.Cos(rLat) * Math.Cos(rLon)
                Dim clon = 6371 * Math.Cos(rLat) * Math.Sin(rLon)

                ' Each component lies in [-6371, 6371], so adding 6371 moves it into [0, 12742].
                ' For lat 0 and lon 0, clat goes from 6371 to 12742 and clon goes from 0 to 6371.
                clat = clat + 6371
                clon = clon + 6371

                ' An entry whose text matches an existing city's key gets clat raised by
                ' repeatCount * 0.00001, so repeated waypoints do not sit on the same point.
                ' repeatCount grows after each repeat, so a second repeat is shifted 0.00002 and a
                ' third 0.00003.
                For X = 0 To cities.Count - 1
                    If pt.Item1 = cities.Item(X).GetKey Then
                        clat = clat + (repeatCount * 0.00001)
                        repeatCount = repeatCount + 1
                        Exit For
                    End If
                Next

                ' The City keeps Item1 as its key, the original degrees and the projected point.
                ' Note that Point2 receives clon first and clat second.
                cities.Add(New City(pt.Item1, Double.Parse(Latlng(0), CultureInfo.InvariantCulture), Double.Parse(Latlng(1), CultureInfo.InvariantCulture), New Point2(clon, clat)))

            Next

            Dim dist As Double
            Dim route As IList(Of City)

            ' Up to 10 points use the exhaustive BruteForce search, so 10 points go there and 11
            ' go to ACO.
            If WayPoints.Count > 10 Then
                Dim BestACO As New ACO()
                BestACO.SetCities(cities)
                ' Only the value 1 forces a fixed end city; any other value lets the solver choose
                ' the last stop.
                If UDF.FixedEndGoogle = 1 Then BestACO.ForceEndCity = True Else BestACO.ForceEndCity = False
                BestACO.Calculate()
                dist = BestACO.BestRouteDistance()
                route = BestACO.BestRoute()
            Else
                Dim BestBF As New BruteForce()
                BestBF.SetCities(cities)
                If UDF.FixedEndGoogle = 1 Then BestBF.ForceEndCity = True Else BestBF.ForceEndCity = False
                BestBF.Calculate()
                dist = BestBF.BestRouteDistance()
                route = BestBF.BestRoute()

            End If

            ' Returns the solver's ordered cities. After any exception the function returns
            ' Nothing.
            Return route
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Reduces an argument to a string. A range gives the trimmed value of its first cell, and any
    ''' other value gives its ToString. A thrown exception, for example from a Nothing argument,
    ''' gives String.Empty. A range with no cells falls through and returns Nothing.
    ''' </summary>
    Public Shared Function RangeCheck(valueIn As Object) As String

        Try
            If TypeOf valueIn Is Excel.Range Then
                For Each cell In valueIn
                    ' Returning inside the loop means that only the first cell is ever read.
                    Return Trim(cell.value)
                Next
            Else
                Return valueIn.ToString()
            End If
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

End Class
