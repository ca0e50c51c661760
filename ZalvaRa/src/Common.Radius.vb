' Finds the zip codes lying within a mileage of a center point and leaves them in the shared
' RadiusArray: row 0 holds each zip code, row 1 its rounded distance, UDF.Radius_Len the count,
' and UDF.Radius_set is raised to 1 on success. The center is either a "latitude|longitude" pair
' or a zip code. A zip code's coordinates are read from the feed table, JALRARENCanada or both, as
' UDF.Canada_flg and DB_Type select. The list of all zip codes is cached across calls, in ZipArray
' or ZipcodeCoordinates, and is reloaded when DB_Type differs from UDF.DB_Last. Small helpers test
' an address for content, restate a mileage message in kilometres and derive a latitude and
' longitude from a map object's distances.
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Linq
Imports System.Text
Imports JALRAREN.Common.Extensions
Imports JALRAREN.Data.Entities
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.DataClient


Partial Public Class Common


    ''' <summary>
    ''' Scans every cached zip code without a prefilter. It returns the number of matches, 1 when
    ''' the center zip code is not found, "N/A" for an empty input, "Database Error" when the zip
    ''' list query returns no rows, or the exception text. Only a count result sets Radius_set to 1.
    ''' </summary>
    Public Shared Function Radius_CountOld(ByVal ZipCode1 As String, ByVal Mileage As Double, _
                                     Optional ByVal dType As String = "", Optional ByVal DB_Type As Integer = 0) As Object
        UDF.Radius_set = 0
        Dim rowDistance As Double
        Dim ZipCode As String
        Dim LocX As Object
        Dim LocY As Object
        Dim RowNum As Long
        Dim i As Long
        Dim RowCnt As Long
        Dim RequestTable As String = UserSession.FeedDataTableName
        ' An empty input returns before RadiusArray is reset, so the previous results stay in it
        ' while Radius_set is 0.
        If ZipCode1 = "" Then : Return "N/A" : End If
        Array.Clear(RadiusArray, RadiusArray.GetLowerBound(0), RadiusArray.Length)

        ' ReDim gives a fresh array of 2 rows by 1001 columns (indexes 0 to 1000); it grows below
        ' by doubling its last bound.
        ReDim RadiusArray(1, 1000)
        Try
            Dim GoodPoint As Boolean = False
            Dim sChk As Object
            ' A center given as "latitude|longitude", e.g. "40.7|-74.0", splits at the first bar
            ' into LocX 40.7 and LocY -74.0.
            sChk = InStr(1, ZipCode1, "|")

            If sChk > 0 Then
                LocX = Trim(Left(ZipCode1, sChk - 1))
                LocY = Trim(Right(ZipCode1, Len(ZipCode1) - sChk))

                If IsNumeric(LocX) And IsNumeric(LocY) Then
                    'might be a goodpoint pass to radius
                    LocX = CDbl(LocX)
                    LocY = CDbl(LocY)
                    ' A pair outside latitude -90..90 or longitude -180..180, or one with a
                    ' non-numeric part, is treated as a zip code instead and looked up below, bar
                    ' included.
                    If LocX < -90 Or LocX > 90 Or LocY < -180 Or LocY > 180 Then
                        GoodPoint = False
                    Else
                        GoodPoint = True
                    End If

                Else
                    GoodPoint = False
                End If
            End If

            Dim oFeedManager As New FeedManager
            Dim query As New StringBuilder()
            Dim oDsZip As DataTable

            ' For a valid pair the parsed LocX and LocY are used as they are and no lookup is
            ' made.
            If GoodPoint = True Then

            Else
                '=================================================================================================
                'Come here when you need to look up the LocX LocY for a Zip code. Like a regular Zip code request 
                'is made for Radius! 
                'LocY and LocX become available for the center point of the radius search 
                ZipCode1 = FormatZip(ZipCode1)
                ' Doubling single quotes keeps the zip code inside its SQL string literal.
                ZipCode1 = Replace(ZipCode1, "'", "''")

                ' DB_Type 0 reads the feed table plus JALRARENCanada, 1 reads only the feed table,
                ' and 2 reads only JALRARENCanada.
                If UDF.Canada_flg = True Then
                    Select Case DB_Type
                        Case 0
                            Query.Append("SELECT Latitude, Longitude FROM " + RequestTable + " WHERE ZipCode = '" + ZipCode1 + "' " +
                                  "Union Select Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" + ZipCode1 + "'")
                        Case 1
                            Query.Append("SELECT Latitude, Longitude FROM " + RequestTable + " WHERE ZipCode = '" + ZipCode1 + "'")
                        Case 2
                            Query.Append("SELECT Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" + ZipCode1 + "'")
                    End Select
                Else
                    Query.Append("SELECT Latitude, Longitude FROM " + RequestTable + " WHERE ZipCode = '" + ZipCode1 + "'")
                    ' Without the Canada flag only the feed table is read, so DB_Type is set to 1
                    ' to keep the cache key in UDF.DB_Last matching that source.
                    DB_Type = 1
                End If


                oDsZip = oFeedManager.ExecuteSql(Query.ToString())
                ' Only the first row is used when both tables hold the zip code; LocX and LocY
                ' then hold the coordinates as text.
                If oDsZip.Rows.Count > 0 Then
                    LocX = oDsZip.Rows(0).Item(0).ToString
                    LocY = oDsZip.Rows(0).Item(1).ToString
                Else
                    ' An unknown zip code returns 1 with Radius_set left at 0 and RadiusArray
                    ' empty.
                    Return 1

                End If
            End If

            RowNum = 0
            i = 0

            ' Array.Clear sets every cell to Nothing. So a change of DB_Type makes the check below
            ' reload ZipArray from the new source. The cached table shares UDF.DB_Last and is
            ' dropped too.
            If ZipArray(0, 0) IsNot Nothing Then
                If DB_Type <> UDF.DB_Last Then
                    Array.Clear(ZipArray, ZipArray.GetLowerBound(0), ZipArray.Length)
                End If
            End If
            If DB_Type <> UDF.DB_Last Then ZipcodeCoordinates = Nothing
            UDF.DB_Last = DB_Type
            ' An empty first cell means the cache must be filled; the loop that fills ZipArray
            ' also measures each row, so a load costs one pass.
            If ZipArray(0, 0) Is Nothing Then
                Query.Clear()
                If UDF.Canada_flg = True Then
                    Select Case DB_Type
                        Case 0
                            Query.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " + RequestTable + " " +
                                         "Union Select Distinct ZipCode, Latitude, Longitude From JALRARENCanada " +
                                         "Order by ZipCode Asc")
                        Case 1
                            Query.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " + RequestTable + " " +
                                         "Order by ZipCode Asc")
                        Case 2
                            Query.Append("SELECT Distinct ZipCode, Latitude, Longitude From JALRARENCanada " +
                                         "Order by ZipCode Asc")
                    End Select
                Else
                    Query.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " + RequestTable + " " +
                             "Order by ZipCode Asc")
                End If


                Dim dsZip As DataTable = oFeedManager.ExecuteSql(Query.ToString())
                If dsZip.Rows.Count > 0 Then
                    RowCnt = dsZip.Rows.Count - 1
                    For RowNum = 0 To RowCnt
                        ZipCode = dsZip.Rows(RowNum).Item(0).ToString
                        ZipArray(RowNum, 0) = ZipCode
                        ZipArray(RowNum, 1) = dsZip.Rows(RowNum).Item(1).ToString
                        ZipArray(RowNum, 2) = dsZip.Rows(RowNum).Item(2).ToString

                        ' LocX is taken as latitude and LocY as longitude. The distance is rounded
                        ' to 4 decimals before it is compared with Mileage, so a zip code at
                        ' exactly the radius counts.
                        rowDistance = Math.Round(distance(LocX, LocY, ZipArray(RowNum, 1), ZipArray(RowNum, 2), dType), 4)
                        ' When i passes the last column the bound doubles, 1000 to 2000 to 4000.
                        ' ReDim Preserve keeps the filled entries because only the last dimension
                        ' changes.
                        If i > UBound(RadiusArray, 2) Then
                            ReDim Preserve RadiusArray(1, 2 * UBound(RadiusArray, 2))
                        End If
                        If rowDistance <= Mileage Then
                            RadiusArray(0, i) = ZipArray(RowNum, 0) 'If N2D is matched then add ZipCode and Distance to return array
                            RadiusArray(1, i) = rowDistance
                            i += 1
                        End If

                    Next
                Else
                    ' An empty zip query returns "Database Error" and leaves ZipArray empty, so
                    ' the next call queries again.
                    Return "Database Error"
                End If
            Else
                i = 0
                RowNum = 0
                ' The cached rows are read until the first empty zip cell or row 1000000,
                ' whichever comes first.
                Do
                    If ZipArray(RowNum, 0) Is Nothing Then
                        'if blank meaning end of array
                        Exit Do
                    End If
                    rowDistance = Math.Round(distance(LocX, LocY, ZipArray(RowNum, 1), ZipArray(RowNum, 2), dType), 4)
                    If i > UBound(RadiusArray, 2) Then
                        ReDim Preserve RadiusArray(1, 2 * UBound(RadiusArray, 2))
                    End If
                    If rowDistance <= Mileage Then

                        RadiusArray(0, i) = ZipArray(RowNum, 0) 'If N2D is matched then add ZipCode and Distance to return array
                        RadiusArray(1, i) = rowDistance
                        i += 1
                    End If
                    RowNum = RowNum + 1
                Loop While RowNum <= 1000000
            End If
            UDF.Radius_set = 1
            ' Radius_Len gives the number of filled columns; columns from i on hold Nothing.
            UDF.Radius_Len = i

            Return i
        Catch ex As Exception
            Return "ZalvaRa.JALRARENRadius: " & ex.Message
        Finally

        End Try

        Return "N/A"


    End Function

    ''' <summary>
    ''' Handles the input and center the same way as Radius_CountOld, but caches the zip list as the
    ''' ZipcodeCoordinates table. Only rows inside a latitude and longitude box get a distance
    ''' computed.
    ''' </summary>
    Public Shared Function Radius_Count(ByVal ZipCode1 As String, ByVal Mileage As Double,
                                     Optional ByVal dType As String = "", Optional ByVal DB_Type As Integer = 0) As Object
        Dim RequestTable As String = UserSession.FeedDataTableName
        UDF.Radius_set = 0
        If ZipCode1 = "" Then : Return "N/A" : End If

        Array.Clear(RadiusArray, RadiusArray.GetLowerBound(0), RadiusArray.Length)
        ReDim RadiusArray(1, 1000)

        Try


            Dim GoodPoint As Boolean = False
            Dim sChk As Object
            sChk = InStr(1, ZipCode1, "|")
            Dim LocX As Object
            Dim LocY As Object

            If sChk > 0 Then
                LocX = Trim(Left(ZipCode1, sChk - 1))
                LocY = Trim(Right(ZipCode1, Len(ZipCode1) - sChk))

                If IsNumeric(LocX) And IsNumeric(LocY) Then
                    'might be a goodpoint pass to radius
                    LocX = CDbl(LocX)
                    LocY = CDbl(LocY)
                    If LocX < -90 Or LocX > 90 Or LocY < -180 Or LocY > 180 Then
                        GoodPoint = False
                    Else
                        GoodPoint = True
                    End If

                Else
                    GoodPoint = False
                End If
            End If

            Dim feedManager As New FeedManager
            Dim query As New StringBuilder()
            Dim zipCodes As DataTable

            If GoodPoint = True Then

            Else
                '=================================================================================================
                'Come here when you need to look up the LocX LocY for a Zip code. Like a regular Zip code request 
                'is made for Radius! 
                'LocY and LocX become available for the center point of the radius search 
                ZipCode1 = FormatZip(ZipCode1)
                ZipCode1 = Replace(ZipCode1, "'", "''")

                If UDF.Canada_flg = True Then
                    Select Case DB_Type
                        Case 0
                            Query.Append("SELECT Latitude, Longitude FROM " + RequestTable + " WHERE ZipCode = '" + ZipCode1 + "' " +
                                  "Union Select Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" + ZipCode1 + "'")
                        Case 1
                            Query.Append("SELECT Latitude, Longitude FROM " + RequestTable + " WHERE ZipCode = '" + ZipCode1 + "'")
                        Case 2
                            Query.Append("SELECT Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" + ZipCode1 + "'")
                    End Select
                Else
                    Query.Append("SELECT Latitude, Longitude FROM " + RequestTable + " WHERE ZipCode = '" + ZipCode1 + "'")
                    DB_Type = 1
                End If

                zipCodes = feedManager.ExecuteSql(Query.ToString())

                If zipCodes.Rows.Count > 0 Then
                    LocX = zipCodes.Rows(0).Item(0).ToString
                    LocY = zipCodes.Rows(0).Item(1).ToString
                Else
                    Return 1
                End If
            End If

            Dim rowNum As Long = 0
            Dim i As Long = 0

            ' ZipArray shares UDF.DB_Last, so it is emptied on a change of DB_Type too.
            If DB_Type <> UDF.DB_Last Then
                ZipcodeCoordinates = Nothing
                Array.Clear(ZipArray, ZipArray.GetLowerBound(0), ZipArray.Length)
            End If
            UDF.DB_Last = DB_Type

            ' The table is queried once and reused by later calls until DB_Type changes or
            ' Radius_CountOld drops it.
            If ZipcodeCoordinates Is Nothing Then
                Query.Clear()
                If UDF.Canada_flg Then
                    Select Case DB_Type
                        Case 0
                            Query.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " + RequestTable + " " +
                                         "Union Select Distinct ZipCode, Latitude, Longitude From JALRARENCanada " +
                                         "Order by ZipCode Asc")
                        Case 1
                            Query.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " + RequestTable + " " +
                                         "Order by ZipCode Asc")
                        Case 2
                            Query.Append("SELECT Distinct ZipCode, Latitude, Longitude From JALRARENCanada " +
                                         "Order by ZipCode Asc")
                    End Select
                Else
                    Query.Append("SELECT DISTINCT ZipCode, Latitude, Longitude ")
                    Query.Append(String.Format("FROM {0} ", RequestTable))
                    Query.Append("ORDER BY ZipCode ASC")
                End If
                ZipcodeCoordinates = feedManager.ExecuteSql(Query.ToString())
            End If

            ' Only zip codes strictly inside a box around the center get a distance computed. d is
            ' Mileage/30, or Mileage/50 below latitude 49, and never under 0.25 degrees of
            ' latitude; a degree of longitude is shorter by the cosine of the latitude, so the
            ' longitude half-width is d divided by it. For example, 100 miles at latitude 40 gives
            ' d = 2, so latitudes 38 to 42 and longitudes LocY±2.61.
            Dim d As Double = Mileage / 30
            ' LocX may hold latitude text read from the table; late binding turns it into a number
            ' for this comparison and the arithmetic below.
            If LocX < 49 Then d = Mileage / 50

            If d < 0.25 Then d = 0.25
            Dim minLat As Double = LocX - d
            Dim maxLat As Double = LocX + d
            ' Near the poles the cosine nears zero, so dLng grows large and the box spans every
            ' longitude.
            Dim dLng As Double = d / Math.Cos(deg2rad(LocX))
            Dim minLng As Double = LocY - dLng
            Dim maxLng As Double = LocY + dLng

            ' The cached rows are turned into ZipLatLong items and filtered with strict
            ' comparisons, so a zip code lying exactly on the box edge is skipped.
            Dim zipsInBox = ZipcodeCoordinates.ToList(Of ZipLatLong)().Where(
                Function(z) minLat < z.Latitude AndAlso z.Latitude < maxLat AndAlso
                            minLng < z.Longitude AndAlso z.Longitude < maxLng).ToList()
            ' When no zip code falls inside the box the result is "Database Error" rather than 0,
            ' and Radius_set stays 0.
            If zipsInBox.Count > 0 Then
                Dim rowCnt As Long = zipsInBox.Count - 1
                rowNum = 0
                For rowNum = 0 To rowCnt

                    Dim zipDistance As Double = Math.Round(distance(LocX, LocY, zipsInBox(rowNum).Latitude, zipsInBox(rowNum).Longitude, dType), 4)
                    If i > UBound(RadiusArray, 2) Then
                        ReDim Preserve RadiusArray(1, 2 * UBound(RadiusArray, 2))
                    End If

                    ' The box corners lie further than d from the center, so the exact distance
                    ' still decides membership.
                    If zipDistance <= Mileage Then

                        RadiusArray(0, i) = zipsInBox(rowNum).Zipcode 'If N2D is matched then add ZipCode and Distance to return array
                        RadiusArray(1, i) = zipDistance
                        i += 1
                    End If
                Next
            Else
                Return "Database Error"
            End If

            ' Radius_set and Radius_Len are written only here, after RadiusArray is complete.
            UDF.Radius_set = 1
            UDF.Radius_Len = i

            Return i
        Catch ex As Exception
            Return "ZalvaRa.JALRARENRadius: " & ex.Message
        Finally

        End Try

        Return "N/A"


    End Function


    ''' <summary>
    ''' Returns True as soon as Address1 has a character other than a space or comma. An empty
    ''' string, or one of only spaces and commas such as " , ,", returns False.
    ''' </summary>
    Public Shared Function ChkWpoint(Address1 As String) As Boolean

        Dim i As Long
        Dim sList As String
        Dim A2Length As Long

        ChkWpoint = False

        A2Length = Len(Address1)

        For i = 1 To A2Length

            sList = Mid(Address1, i, 1)
            If (sList <> " " And sList <> ",") Then
                ChkWpoint = True
                Exit For
            End If
        Next i


    End Function


    ''' <summary>
    ''' Rewrites the number between "was" and "miles" in kilometres using the KM factor. For "Turn
    ''' (was 10 miles ago)" the Mid call starts after "was " and takes 2 characters, giving "Turn
    ''' (was " &amp; Math.Round(10 * KM, 2) &amp; " km ago)".
    ''' </summary>
    Public Shared Function DirM2KM(Direction As String) As Object
        On Error GoTo L0
        Dim Msgpos As Object
        Dim Milepos As Object

        Msgpos = InStr(1, Direction, "was", CompareMethod.Binary)
        Milepos = InStr(1, Direction, "miles", CompareMethod.Binary)

        ' Either word missing, or any error such as a non-numeric mileage, returns Direction
        ' unchanged through L0; matching is case-sensitive.
        If Msgpos = 0 Or Milepos = 0 Then : GoTo L0 : End If

        Dim msg1 As Object
        Dim msg2 As Object

        msg1 = Left(Direction, Msgpos - 1)
        msg2 = Math.Round(CDbl(Trim(Mid(Direction, Msgpos + 4, (Milepos - Msgpos) - 5))) * KM, 2)
        ' The text after "miles" is dropped and replaced by a fixed " km ago)".
        Return (msg1 & "was " & msg2 & " km ago)")
L0:
        Return Direction
    End Function

    ''' <summary>
    ''' Shared state, overwritten by every CalcPos call from objMap's own measurements.
    ''' </summary>
    Private Shared northPole As Object
    Private Shared equatorWest90 As Object
    Private Shared earth_diameter As Double
    Private Shared earth_radius As Double
    Private Shared PI As Double

    ''' <summary>
    ''' Derives dblLat and dblLon for the location Locx using only objMap's GetLocation and distance
    ''' members, which are bound late.
    ''' </summary>
    Public Shared Sub CalcPos(ByRef objMap As Object, ByRef Locx As Object, ByRef dblLat As Double, ByRef dblLon As Double)

        '  http://www.imc-networks.com/telecom/2006/08/21/geolocation-without-maps-a-mathematical-approach/

        northPole = objMap.GetLocation(90, 0)
        equatorWest90 = objMap.GetLocation(0, -90)

        ' earth_diameter is the pole-to-pole distance as objMap measures it; the formulas below
        ' treat it as 180 degrees of arc and earth_radius as 90.
        earth_diameter = objMap.distance(northPole, objMap.GetLocation(-90, 0))

        earth_radius = earth_diameter / 2
        PI = 3.14159265358979


        ' The distance from the north pole, scaled to 180 degrees, gives the latitude; a point a
        ' quarter of earth_diameter from the pole gets 90 - 45 = 45.
        dblLat = 90 - (180 * objMap.distance(northPole, Locx)) / earth_diameter
        Dim latDistance As Double = objMap.distance(objMap.GetLocation(dblLat, 0), Locx)
        Dim latRadians As Double = dblLat / 180 * PI
        ' Solves the spherical law of cosines for the longitude difference between (dblLat, 0) and
        ' Locx, with latDistance turned into an arc of latDistance*PI/earth_diameter radians. Acos
        ' yields 0 to 180 degrees, so the sign is set below.
        dblLon = 180 * Math.Acos((Math.Cos(latDistance * 2 * PI / (2 * earth_diameter)) - Math.Sin(latRadians) * Math.Sin(latRadians)) _
                                                                          / (Math.Cos(latRadians) * Math.Cos(latRadians))) / PI

        ' A point within 90 degrees of arc of (0, -90) lies in the western hemisphere, so its
        ' longitude becomes negative.
        If objMap.distance(equatorWest90, Locx) < earth_radius Then
            dblLon = -dblLon
        End If


    End Sub


End Class
