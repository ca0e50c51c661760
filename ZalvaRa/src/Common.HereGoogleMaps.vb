' Turns worksheet locations into static map images from HERE or Google Maps and places them on the
' active sheet at the active cell. Each function first normalises its input (Excel ranges or
' strings, short zip codes, and "lat|lon" pairs) into location strings. It then picks an image
' size from a stored user setting and asks the session's HERE or Google client for a bitmap. That
' bitmap is written to one fixed file in the temp folder and inserted as a picture. The routing
' function gathers up to 100 stops into a parameter array and can check address stops through
' CheckLocateHere, while the two locate functions take a single place, optionally split into city,
' state, zip and country. Problems are reported in message boxes, and none of the functions
' assigns a return value.
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.ZipStream.Utilities
Imports System.Net
Imports System.Security.Cryptography
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

Partial Public Class Common
#Region "Spatial Functions"

    ''' <summary>
    ''' Takes any mix of Excel ranges and single values as stops, in argument order, and builds one
    ''' driving route map from all of them.
    ''' </summary>
    Public Shared Function InsertRoutingMapHereOLD(ByRef objExcel As Excel.Application, ByVal ParamArray WPoints() As Object)
        'code fucntion used when there are multiple waypoints in a column 2/28/2025
        Dim LatLon As Boolean
        Dim Cnt As Integer
        Dim NA As Boolean
        Dim LastcellLatLon As Boolean
        Dim Validate As Object
        Dim WPlocation As String
        Dim Wp1 As String
        Dim Wp2 As String
        Dim Pos As Object
        Dim Lat As Double
        Dim Lon As Double
        Dim Waypoint As Object
        Dim UrlParam(100) As String
        Dim FileName As String
        Dim UriSize As String
        Dim loc As Single
        Dim lic As New Licensing
        Dim ipaddress As String = lic.IpAddress
        Dim MaxWP As Integer
        Dim random As New Random
        Dim lowerRandom As Integer
        Dim mRouteMap As Image = Nothing
        Dim ErrMsg As String
        Dim ex As Exception
        Dim xLeft As Object
        Dim xTop As Object
        Dim mStaticDrivingMap As Image
        Dim fileMapPath As String

        ' Without a HERE key the function only shows a prompt and returns before reading any
        ' waypoint.
        If UDF.HereApiKey = "" Then
            MsgBox("You must enter a valid HERE Api key.")
            Exit Function
        End If

        Try

            ' A Range argument is read cell by cell in range order; any other argument counts as
            ' one stop.
            For Each Waypoint In WPoints
                If TypeOf Waypoint Is Excel.Range Then
                    For Each wp As Object In Waypoint
                        loc = loc + 1
                    Next
                    ' loc is never reset between ranges and includes blank cells, so the limit is
                    ' cumulative: a 60-cell range followed by a 50-cell range fails on the second
                    ' with 110.
                    If loc > 100 Then
                        MsgBox("Please use 100 waypoints or less")
                        Exit Function
                    End If

                    For Each WP As Object In Waypoint
                        WPlocation = Trim(WP.value)
                        'Validate proper point location for Calculate and Map
                        If Not ChkWpoint(WPlocation) Then
                            WPlocation = ""
                        End If
                        If WPlocation <> "" Then
                            ' Values shorter than five characters are passed through FormatZip
                            ' before any parsing.
                            If Len(WPlocation) < 5 Then
                                WPlocation = FormatZip(WPlocation)
                            End If
                            LatLon = False
                            ' Text before the pipe is read as latitude and text after it as
                            ' longitude, so "40.5|-74.25" gives Lat 40.5 and Lon -74.25.
                            Pos = InStr(1, WPlocation, "|")
                            If Pos > 0 Then
                                ' CDbl throws on non-numeric text on either side of the pipe, and
                                ' that ends in the Catch below rather than in the address path.
                                Lat = CDbl(Trim(Left(WPlocation, Pos - 1)))
                                Lon = CDbl(Trim(Right(WPlocation, Len(WPlocation) - Pos)))
                                If Not IsNumeric(Lat) Or Not IsNumeric(Lon) Then
                                    LatLon = False
                                Else
                                    Lat = CDbl(Lat)
                                    Lon = CDbl(Lon)
                                    ' Pairs outside ±90 latitude or ±180 longitude are treated as
                                    ' address text instead of coordinates.
                                    If (Lat < -90 Or Lat > 90) Or (Lon < -180 Or Lon > 180) Then
                                        LatLon = False
                                    Else
                                        LatLon = True
                                    End If
                                End If
                            End If
                            If Not LatLon Then
                                ' With HereValidateWP set to 1, each address is checked by
                                ' CheckLocateHere and only a "High" result is accepted; with any
                                ' other setting every address passes.
                                If UDF.HereValidateWP = 1 Then
                                    Validate = CheckLocateHere(12, WPlocation, "", "", "", "", 1)
                                Else
                                    Validate = "High"
                                End If
                            End If
                            ' Accepted stops fill UrlParam in order, with coordinates as "lat,lon"
                            ' (the example above becomes "40.5,-74.25") and addresses as their
                            ' text.
                            If Validate = "High" Or LatLon = True Then
                                If Not LatLon Then
                                    UrlParam(Cnt) = WPlocation
                                Else
                                    UrlParam(Cnt) = Lat & "," & Lon
                                End If
                            Else
                                ' Cnt + 1 is the stop's position among non-blank stops, so the
                                ' third accepted value is reported as "Address3".
                                ErrMsg = "Address" & Cnt + 1 & " is ambiguous or invalid in HERE"
                                ErrMsg = ErrMsg & " (" & WPlocation & ")"
                                MsgBox(ErrMsg)
                                Exit Function
                            End If
                            Cnt = Cnt + 1
                        End If
                        ' NA stays True once any stop is an address, which must then be geocoded.
                        ' Blank cells skip the block that resets LatLon, so they carry the
                        ' previous state through.
                        If LatLon = False Then NA = True
                        LastcellLatLon = LatLon
                    Next
                Else
                    ' A single value goes through the same check, zip formatting, parsing and
                    ' validation as a cell, but nothing here skips it when ChkWpoint blanks it, so
                    ' it still takes a slot.
                    If Not ChkWpoint(Waypoint) Then Waypoint = ""
                    If Len(Waypoint) < 5 Then Waypoint = FormatZip(Waypoint)

                    LatLon = False
                    Pos = InStr(1, Waypoint, "|")
                    If Pos > 0 Then
                        Lat = CDbl(Trim(Left(Waypoint, Pos - 1)))
                        Lon = CDbl(Trim(Right(Waypoint, Len(Waypoint) - Pos)))
                        If Not IsNumeric(Lat) Or Not IsNumeric(Lon) Then
                            LatLon = False
                        Else
                            Lat = CDbl(Lat)
                            Lon = CDbl(Lon)
                            If (Lat < -90 Or Lat > 90) Or (Lon < -180 Or Lon > 180) Then
                                LatLon = False
                            Else
                                LatLon = True
                            End If
                        End If
                    End If

                    If Not LatLon Then
                        If UDF.HereValidateWP = 1 Then
                            Validate = CheckLocateHere(12, Waypoint, "", "", "", "", 1)
                        Else
                            Validate = "High"
                        End If
                    End If
                    If Validate = "High" Or LatLon = True Then
                        If Not LatLon Then
                            UrlParam(Cnt) = Waypoint
                        Else
                            UrlParam(Cnt) = Lat & "," & Lon
                        End If
                    Else
                        ErrMsg = "Address" & Cnt + 1 & " is ambiguous or invalid in HERE"
                        ErrMsg = ErrMsg & " (" & Waypoint & ")"
                        MsgBox(ErrMsg)
                        Exit Function
                    End If
                    Cnt = Cnt + 1
                End If

                ' After a range, LatLon holds the state of its last non-blank cell, so this
                ' repeats that cell's check; for a single value it is the only place NA is set.
                If LatLon = False Then NA = True
                LastcellLatLon = LatLon
            Next

            ' Cnt counts only stops that were accepted, so blank or rejected cells do not count
            ' toward this limit.
            If Cnt > 100 Then
                MsgBox("Please use 100 waypoints or less.")
                Exit Function
            End If

            ' Trims UrlParam to exactly the Cnt collected stops before it is handed to RoutingMap.
            ReDim Preserve UrlParam(Cnt - 1)

            UriSize = "400,400"

            ' Maps the HereMapSize setting to a "width,height" string; index 8 is the only
            ' non-square size, and unknown indexes fall back to 400 by 400.
            Select Case UDF.HereMapSize
                Case 0 '300x300
                    UriSize = "300,300"
                Case 1 '350x350
                    UriSize = "350,350"
                Case 2 '400x400
                    UriSize = "400,400"
                Case 3 '500x500
                    UriSize = "500,500"
                Case 4 '700x700
                    UriSize = "700,700"
                Case 5 '1000x1000
                    UriSize = "1000,1000"
                Case 6 '1200x1200
                    UriSize = "1200,1200"
                Case 7 '1500x1500
                    UriSize = "1500,1500"
                Case 8 '2000x1500
                    UriSize = "2000,1500"
                Case Else
                    UriSize = "400,400"

            End Select

            Dim geocode As Boolean = False
            ' And binds tighter than Or, so this is (Not LatLon And Not NA) Or NA, which reduces
            ' to Not LatLon Or NA. If every stop is a coordinate pair, geocode is False; if any
            ' stop is an address, it is True.
            If Not LatLon And Not NA Or NA Then geocode = True

            Dim fromCache As Boolean = False

            'Make a temp file name
            Dim sTempFolder As String = System.IO.Path.GetTempPath
            ' All three functions write this same file name, so each map replaces the previous
            ' bitmap on disk.
            fileMapPath = sTempFolder & "ZalvaRaRoute.bmp"
            Dim routingError As String = ""

            ' Receives the ordered stops, the style setting as text, the size string and the
            ' geocode flag; routingError is read afterwards as the failure text.
            mStaticDrivingMap = UserSession.HereApi.RoutingMap(routingError, fromCache, UrlParam, "", CStr(UDF.HereMapStyle), UriSize, "JALRARENZipCodePremium", "car", "fast", geocode, False, False)
            ' A non-empty routingError after the call counts as failure and is shown as the reason,
            ' even if an image came back.
            If mStaticDrivingMap Is Nothing Or routingError <> "" Then
                MsgBox(String.Format("Could not create Routing Map: {0}", routingError))
            Else
                'Save Bitmap for cross-check
                mStaticDrivingMap.Save(fileMapPath, ImageFormat.Bmp)

                ' LinkToFile False with SaveWithDocument True embeds a copy in the workbook; width
                ' and height of -1 keep the picture's own size, and its top-left corner is set at
                ' the active cell.
                objExcel.ActiveSheet.Shapes.AddPicture(fileMapPath, False, True,
                                              objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)
            End If

            Exit Function


        Catch ee As Exception
            ' Any exception, including a CDbl failure while parsing, ends here with its
            ' description shown.
            MsgBox("Error: " & Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Builds a map of one place, given either as a single string or split into city, state, zip
    ''' and country parts.
    ''' </summary>
    Public Shared Function InsertLocateMapHere(ByRef objExcel As Excel.Application,
                                                   ByVal WPoint As String,
                                                Optional ByVal City As String = "",
                                                Optional ByVal State As String = "",
                                                Optional ByVal Zip As String = "",
                                                Optional ByVal Country As String = "")

        'used to create an image of the locate map and put it in excel - Mar 2023

        Dim cnt As Integer
        Dim UrlParam(100) As String
        Dim FileName As String
        Dim UriSize As String
        Dim loc As Integer
        Dim geocode As Boolean = True
        Dim ex As Exception
        Dim mStaticMap As Image
        Dim fileMapPath As String
        Dim wp As String
        Dim lat As Double
        Dim lon As Double
        Dim loc2 As Object
        Dim location As String
        Dim city1 As String
        Dim ComboName As String
        Dim pos As Long
        Dim a As Object
        Dim b As Object
        Dim Xleft As Object
        Dim Xtop As Object

        Try

            If Not ChkWpoint(WPoint) Then WPoint = ""
            ' A numeric City is taken as a longitude, so WPoint is then left as a latitude instead
            ' of being run through FormatZip.
            If Len(WPoint) < 5 And Not IsNumeric(City) Then
                WPoint = FormatZip(WPoint)
            End If

            ' The first form covers the whole place in WPoint, or latitude in WPoint with
            ' longitude in City; e.g. WPoint "40.5" and City "-74.25" join as "40.5 | -74.25" and
            ' become "40.5,-74.25".
            If (City = "" And State = "" And Zip = "") Or (IsNumeric(WPoint) And IsNumeric(City) And State = "" And Zip = "") Then
                If City <> "" Then
                    ComboName = WPoint & " | " & City
                Else
                    ComboName = WPoint
                End If
                pos = InStr(1, ComboName, "|")
                location = ComboName
                If pos > 0 Then
                    a = Trim(Left(ComboName, pos - 1))
                    b = Trim(Right(ComboName, Len(ComboName) - pos))
                    ' If either side of the pipe is not numeric, location falls back to WPoint
                    ' alone and City is dropped.
                    If IsNumeric(a) And IsNumeric(b) Then
                        a = CDbl(a)
                        b = CDbl(b)
                        location = a & "," & b
                        ' Only coordinate input turns geocode off. Plain addresses keep True.
                        geocode = False
                    Else
                        location = WPoint
                    End If
                Else
                    location = WPoint
                End If
            Else
                ' Only a non-empty zip shorter than five characters goes through FormatZip; the
                ' parts are then joined as "1 Main St, Town, ST, 01234 US".
                If Len(Zip) < 5 And Zip <> "" Then
                    Zip = FormatZip(Zip)
                End If
                location = WPoint & ", " & City & ", " & State & ", " & Zip & " " & Country
            End If

            loc = 1

            ReDim Preserve UrlParam(loc - 1)

            UriSize = "400,400"

            ' Same size table as the routing map, in HERE's "width,height" form.
            Select Case UDF.HereMapSize
                Case 0 '300x300
                    UriSize = "300,300"
                Case 1 '350x350
                    UriSize = "350,350"
                Case 2 '400x400
                    UriSize = "400,400"
                Case 3 '500x500
                    UriSize = "500,500"
                Case 4 '700x700
                    UriSize = "700,700"
                Case 5 '1000x1000
                    UriSize = "1000,1000"
                Case 6 '1200x1200
                    UriSize = "1200,1200"
                Case 7 '1500x1500
                    UriSize = "1500,1500"
                Case 8 '2000x1500
                    UriSize = "2000,1500"
                Case Else
                    UriSize = "400,400"
            End Select

            Dim fromCache As Boolean = False
            Dim errorMessage As String = ""

            'Make a temp file name
            Dim sTempFolder As String = System.IO.Path.GetTempPath

            fileMapPath = sTempFolder & "ZalvaRaRoute.bmp"

            ' A place HERE can't find gives no image, and its error is shown.
            mStaticMap = UserSession.HereApi.LocationMap(errorMessage, fromCache, location, CStr(UDF.HereMapStyle), UriSize, "JALRARENZipCodePremium", "car", "fast", geocode, False, False)
            ' A place that gives no image shows errorMessage and stops before anything is saved or
            ' inserted.
            If mStaticMap Is Nothing Then
                MsgBox("Error: " & errorMessage)
                Exit Function
            End If

            'Save Bitmap for cross-check
            mStaticMap.Save(fileMapPath, ImageFormat.Bmp)

            ' Embeds the saved bitmap at its own size with the top-left corner at the active cell,
            ' the same way as the routing map.
            objExcel.ActiveSheet.Shapes.AddPicture(fileMapPath, False, True,
                                          objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)

            Exit Function


        Catch ee As Exception
            MsgBox("Error: " & Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Google Maps version of the locate map, which parses WPoint, City, State, Zip and Country in
    ''' the same way as the HERE function above.
    ''' </summary>
    Public Shared Function InsertLocateMapGoogle(ByRef objExcel As Excel.Application,
                                                   ByVal WPoint As String,
                                                Optional ByVal City As String = "",
                                                Optional ByVal State As String = "",
                                                Optional ByVal Zip As String = "",
                                                Optional ByVal Country As String = "")

        'used to create an image of the locate map and put it in excel - Mar 2023

        Dim cnt As Integer
        Dim UrlParam(100) As String
        Dim FileName As String
        Dim UriSize As String
        Dim loc As Integer
        Dim noGeometry As Boolean = True
        Dim ex As Exception
        Dim mStaticMap As Image
        Dim fileMapPath As String
        Dim wp As String
        Dim lat As Double
        Dim lon As Double
        Dim loc2 As Object
        Dim location As String
        Dim city1 As String
        Dim ComboName As String
        Dim pos As Long
        Dim a As Object
        Dim b As Object
        Dim Xleft As Object
        Dim Xtop As Object


        Try

            If Not ChkWpoint(WPoint) Then WPoint = ""
            If Len(WPoint) < 5 And Not IsNumeric(City) Then
                WPoint = FormatZip(WPoint)
            End If

            ' Same two input forms as the HERE version: coordinates become "lat,lon", and anything
            ' else becomes WPoint alone or the joined address parts.
            If (City = "" And State = "" And Zip = "") Or (IsNumeric(WPoint) And IsNumeric(City) And State = "" And Zip = "") Then
                If City <> "" Then
                    ComboName = WPoint & " | " & City
                Else
                    ComboName = WPoint
                End If
                pos = InStr(1, ComboName, "|")
                location = ComboName
                If pos > 0 Then
                    a = Trim(Left(ComboName, pos - 1))
                    b = Trim(Right(ComboName, Len(ComboName) - pos))
                    If IsNumeric(a) And IsNumeric(b) Then
                        a = CDbl(a)
                        b = CDbl(b)
                        location = a & "," & b
                        noGeometry = False
                    Else
                        location = WPoint
                    End If
                Else
                    location = WPoint
                End If
            Else
                If Len(Zip) < 5 And Zip <> "" Then
                    Zip = FormatZip(Zip)
                End If
                location = WPoint & ", " & City & ", " & State & ", " & Zip & " " & Country
            End If

            loc = 1

            ReDim Preserve UrlParam(loc - 1)

            ' Google takes sizes as "widthxheight" with an x separator, for example "400x400",
            ' unlike HERE's comma form.
            UriSize = "400x400"

            Select Case UDF.GoogleMapSize
                Case 0 '300x300
                    UriSize = "300x300"
                Case 1 '350x350
                    UriSize = "350x350"
                Case 2 '400x400
                    UriSize = "400x400"
                Case 3 '500x500
                    UriSize = "500x500"
                Case 4 '700x700
                    UriSize = "700x700"
                Case 5 '1000x1000
                    UriSize = "1000x1000"
                Case 6 '1200x1200
                    UriSize = "1200x1200"
                Case 7 '1500x1500
                    UriSize = "1500x1500"
                Case 8 '2000x1500
                    UriSize = "2000x1500"
                Case Else
                    UriSize = "400x400"
            End Select

            Dim strMapType As String = "roadmap"
            ' The MapStyle setting 0 to 3 selects roadmap, satellite, terrain or hybrid; any other
            ' value gives roadmap.
            Select Case UDF.MapStyle
                Case 0 'road
                    strMapType = "roadmap"
                Case 1 'satellite
                    strMapType = "satellite"
                Case 2 'terrain
                    strMapType = "terrain"
                Case 3 'hybrid
                    strMapType = "hybrid"
                Case Else
                    strMapType = "roadmap"
            End Select

            Dim fromCache As Boolean = False
            Dim errorMessage As String = ""

            'Make a temp file name
            Dim sTempFolder As String = System.IO.Path.GetTempPath

            fileMapPath = sTempFolder & "ZalvaRaRoute.bmp"

            ' Requests a single-location image by place text, map type and size; errorMessage and
            ' fromCache are the same kind of arguments as in the HERE calls.
            mStaticMap = UserSession.GoogleMapsApi.LocationMap(errorMessage, fromCache, location, strMapType, UriSize, False)

            'Save Bitmap for cross-check
            mStaticMap.Save(fileMapPath, ImageFormat.Bmp)

            objExcel.ActiveSheet.Shapes.AddPicture(fileMapPath, False, True,
                                          objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)

            Exit Function


        Catch ee As Exception
            ' Errors from parsing, the request, saving or inserting the picture all end here with
            ' their description shown.
            MsgBox("Error: " & Err.Description)
        End Try
    End Function


#End Region

End Class
