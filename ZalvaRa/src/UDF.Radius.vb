' Worksheet functions that return the postal codes within a given distance of a center point. The
' center is either a code looked up in the feed table (and JALRARENCanada when Canada_flg is set)
' or "latitude|longitude" text. Both versions share module state: license fields checked first, a
' demo call counter, RadiusArray that collects code and distance pairs, and a cached coordinate
' set tied to DB_Last. JALRARENRadiusOld measures every cached code, while JALRARENRadius first
' narrows the cached table to a latitude/longitude box. Each ends by trimming RadiusArray, passing
' it to QuickSort and returning a two-column array or a pipe-delimited string, with failures
' returned as message text.
Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Text
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.Common.Extensions

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Measures the distance from the center to every entry of the cached ZipArray. Inputs pass
    ''' through Common.RangeCheck, so they can be cell values or references. DType is handed to
    ''' distance, and "KM" also selects the kilometer demo limit. OutputType 1 returns a string and
    ''' any other value returns an array. DB_Type chooses tables only when Canada_flg is set.
    ''' </summary>
    Public Function JALRARENRadiusOld(ByVal ZipCode1In As Object, ByVal MileageIn As Object, Optional ByVal DType As String = "", Optional ByVal OutputType As Integer = 0, Optional ByVal DB_Type As Integer = 0) As Object

        Dim lat1 As Object
        Dim long1 As Object
        Dim iCnt As Long
        Dim iCntZip As Long
        Dim LocDist As Double
        Dim ZipOut As String
        Dim ZipCode1 As String
        Dim Miles As String
        Dim Output As Object
        Dim TableName As String = UserSession.FeedDataTableName
        Dim Top As Long
        Dim jCnt As Long
        Dim DataArray As Object = ""
        Dim sqlstmt As String = ""

        ' License state is loaded on first use, and every later branch on DataProvided and
        ' IsRegistered depends on it.
        If DataProvided = Nothing Then
            SetLicense()
        End If

        ZipCode1 = Common.RangeCheck(ZipCode1In)
        Miles = Common.RangeCheck(MileageIn)

        If DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        End If
        ' These data editions get a message instead of a result, before any query runs.
        If DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data MapPoint" Or DataProvided = "Basic ZipCode Data Free" Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population" Then
            Return "This feature is not included with the version you purchased.  Please upgrade."
        End If

        ' Miles is text, so these comparisons rely on VB converting it to a number. An oversized
        ' unregistered radius is rejected here, before Radius_cnt is touched.
        If Not IsRegistered And Miles > 50 And UCase(DType) <> "KM" Then Return "Demo Limited to 50 mile Radius. No Limit in Registered Version."
        If Not IsRegistered And Miles > 80 And UCase(DType) = "KM" Then Return "Demo Limited to 80 KM Radius. No Limit in Registered Version."

        If IsRegistered = False Then
            'Limit demo to 25 calculations
            Radius_cnt = Radius_cnt + 1
            ' The counter rises before the test and is not lowered in this method. The 26th and
            ' later unregistered calls therefore fail, and that includes calls that would have
            ' failed later for other reasons.
            If Radius_cnt > 25 Then Return "Demo Limited to 25 Radius Calculations. No Limit in Registered Version."
        End If


        Try

            ' When Radius_set is 1, the search is skipped and RadiusArray is used as already
            ' filled, with Radius_Len entries.
            If Radius_set = 1 Then GoTo Sizeing

            ' Row 0 holds codes and row 1 holds distances. The array starts with 1001 slots per
            ' row and is doubled as matches arrive.
            ReDim RadiusArray(1, 1000)

            Dim Square As Boolean = False

            ' Text with a pipe, such as "40.7|-74.0", is split into latitude then longitude and
            ' becomes the center, so the code lookup is skipped. Non-numeric parts or values
            ' outside ±90 and ±180 return an error.
            Top = InStr(1, ZipCode1, "|")
            If Top > 0 Then
                lat1 = Trim(Left(ZipCode1, Top - 1))
                long1 = Trim(Right(ZipCode1, Len(ZipCode1) - Top))
                If IsNumeric(lat1) And IsNumeric(long1) Then
                    lat1 = CDbl(lat1)
                    long1 = CDbl(long1)
                    If lat1 < -90 Or lat1 > 90 Or long1 < -180 Or long1 > 180 Then
                        Square = False
                        Return "Invalid Geographic Coordinates"
                    Else
                        Square = True
                    End If
                Else
                    Square = False
                    Return "Invalid Geographic Coordinates"
                End If
            End If

            Dim sqlstmt2 As New StringBuilder

            If Square Then GoTo Square

            ZipCode1 = Common.FormatZip(ZipCode1)
            ' Single quotes are doubled because the code is placed inside quoted SQL literals
            ' below.
            ZipCode1 = Replace(ZipCode1, "'", "''")
            ' DB_Type 0 reads both tables, 1 only the feed table, and 2 only JALRARENCanada. Any
            ' other value appends no query.
            If Canada_flg Then
                Select Case DB_Type
                    Case 0
                        sqlstmt2.Append("SELECT Latitude, Longitude FROM " & TableName & " WHERE ZipCode = '" & ZipCode1 & "' Union Select Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" & ZipCode1 & "'")
                    Case 1
                        sqlstmt2.Append("SELECT Latitude, Longitude FROM " & TableName & " WHERE ZipCode = '" & ZipCode1 & "'")
                    Case 2
                        sqlstmt2.Append("SELECT Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" & ZipCode1 & "'")
                End Select
            Else
                sqlstmt2.Append("SELECT Latitude, Longitude FROM " & TableName & " WHERE ZipCode = '" & ZipCode1 & "'")
                ' Without the Canada table only the feed table is read, so DB_Type is set to 1 and
                ' the later DB_Last comparison treats all such calls as the same table choice.
                DB_Type = 1
            End If

            Dim tbl As DataTable = UserSession.FeedManager.ExecuteSql(sqlstmt2.ToString)

            ' Only the first row is used. Latitude and longitude are kept as text here and
            ' converted wherever they are used as numbers.
            If tbl.Rows.Count > 0 Then
                lat1 = tbl.Rows(0).Item(0).ToString
                long1 = tbl.Rows(0).Item(1).ToString
            Else
                Return "ZipCode Not Found"
            End If

Square:
            ' Both paths meet here with lat1 and long1 set. jCnt counts the matches written into
            ' RadiusArray.
            iCnt = 0
            jCnt = 0
            If Not ZipArray(0, 0) Is Nothing Then
                ' Clearing the full Length empties every element of the 2-D array, so ZipArray(0,
                ' 0) becomes Nothing and the reload below runs.
                If (DB_Type <> DB_Last) Then Array.Clear(ZipArray, ZipArray.GetLowerBound(0), ZipArray.Length) 'Clear the array if changing database type
            End If
            ' The cached table shares DB_Last, so it is dropped as well.
            If (DB_Type <> DB_Last) Then ZipcodeCoordinates = Nothing
            DB_Last = DB_Type
            ' An empty cache is filled from the database and measured in the same pass. A filled
            ' cache is only measured.
            If ZipArray(0, 0) Is Nothing Then
                sqlstmt2.Clear()
                If Canada_flg Then
                    Select Case DB_Type
                        Case 0
                            sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " & TableName & " Union Select Distinct ZipCode, Latitude, Longitude From JALRARENCanada Order by ZipCode Asc")
                        Case 1
                            sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " & TableName & " Order by ZipCode Asc")
                        Case 2
                            sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude From JALRARENCanada Order by ZipCode Asc")
                    End Select
                Else
                    sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " & TableName & " Order by ZipCode Asc")
                End If

                Dim tbl2 As DataTable = UserSession.FeedManager.ExecuteSql(sqlstmt2.ToString)
                If tbl2.Rows.Count > 0 Then
                    iCntZip = tbl2.Rows.Count - 1
                    iCnt = 0

                    Do While iCnt <= iCntZip
                        ZipOut = tbl2.Rows(iCnt).Item(0).ToString
                        ' Columns 0 to 2 hold code, latitude and longitude as text, so later calls
                        ' can skip the query.
                        ZipArray(iCnt, 0) = ZipOut
                        ZipArray(iCnt, 1) = tbl2.Rows(iCnt).Item(1).ToString
                        ZipArray(iCnt, 2) = tbl2.Rows(iCnt).Item(2).ToString
                        ' The distance is rounded to four places before the radius test, so
                        ' 12.345678 becomes 12.3457, and both the comparison and the output use
                        ' the rounded value.
                        LocDist = Math.Round(distance(lat1, long1, ZipArray(iCnt, 1), ZipArray(iCnt, 2), DType), 4) 'This calls the Distance algorithm
                        ' Growth happens before the write. With an upper bound of 1000, the match
                        ' at jCnt 1001 doubles the bound to 2000.
                        If jCnt > UBound(RadiusArray, 2) Then
                            Top = 2 * UBound(RadiusArray, 2) : ReDim Preserve RadiusArray(1, Top)
                        End If
                        ' The test is inclusive, so a code exactly on the radius is kept.
                        If LocDist <= Miles Then
                            RadiusArray(0, jCnt) = ZipArray(iCnt, 0)
                            RadiusArray(1, jCnt) = LocDist
                            jCnt = jCnt + 1
                        End If
                        iCnt = iCnt + 1
                    Loop
                Else
                    ' An empty coordinate table is reported as text rather than as an empty list.
                    Return "Database Error"
                End If

            Else

                jCnt = 0
                iCnt = 0
                Do
                    ' The cache is read up to its first empty code cell, and the loop also stops
                    ' after index 1000000.
                    If ZipArray(iCnt, 0) Is Nothing Then
                        Exit Do
                    Else
                        LocDist = Math.Round(distance(lat1, long1, ZipArray(iCnt, 1), ZipArray(iCnt, 2), DType), 4) 'This calls the Distance algorithm

                        If jCnt > UBound(RadiusArray, 2) Then
                            Top = 2 * UBound(RadiusArray, 2) : ReDim Preserve RadiusArray(1, Top)
                        End If

                        If LocDist <= Miles Then
                            RadiusArray(0, jCnt) = ZipArray(iCnt, 0)
                            RadiusArray(1, jCnt) = LocDist
                            jCnt = jCnt + 1
                        End If

                    End If
                    iCnt = iCnt + 1

                Loop While iCnt <= 1000000

            End If
Sizeing:
            ' Radius_Len replaces the count only on the skipped-search path. The flag is then
            ' cleared so the next call searches again.
            If Radius_set = 1 Then jCnt = Radius_Len

            Radius_set = 0

            ' Trimming to jCnt entries drops the unused slots, so the sort and the output see only
            ' matches.
            ReDim Preserve RadiusArray(1, jCnt - 1)

            ' Index 1 is the distance row of RadiusArray. A single match needs no sort.
            If jCnt > 1 Then QuickSort(RadiusArray, 0, jCnt - 1, 1, True)

            If OutputType <> 1 Then
                Top = jCnt - 1
                ' The output bound is capped at 65000, so at most 65001 rows are returned and
                ' later sorted entries are dropped.
                If Top > 65000 Then Top = 65000

                ReDim Output(Top, 1)
                For iCnt = 0 To Top

                    Output(iCnt, 0) = RadiusArray(0, iCnt)
                    Output(iCnt, 1) = RadiusArray(1, iCnt)

                Next

                Return Output

            Else

                Output = ""
                For iCnt = 0 To jCnt - 1
                    ' Each match adds "|code,distance" and a final pipe closes the list. For
                    ' example, 12345 at 0 and 12346 at 1.5 give "|12345,0|12346,1.5|".
                    Output = Output & "|" & RadiusArray(0, iCnt) & "," & RadiusArray(1, iCnt)
                Next
                Output = Output & "|"
                ' 32767 characters is the most an Excel cell can hold, so a longer list returns a
                ' message instead.
                If Len(Output) > 32767 Then Return "Too many Zip Codes returned to display in a cell, try a smaller radius."
                Return Output

            End If

        Catch ex As Exception
            ' Any exception becomes cell text with this prefix instead of reaching Excel.
            Return "ZalvaRa.JALRARENRadius: " & ex.Message
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Same inputs and outputs as JALRARENRadiusOld, but caches the whole coordinate table and
    ''' computes distances only inside a bounding box.
    ''' </summary>
    Public Function JALRARENRadius(ByVal ZipCode1In As Object, ByVal MileageIn As Object, Optional ByVal DType As String = "", Optional ByVal OutputType As Integer = 0, Optional ByVal DB_Type As Integer = 0) As Object

        Dim lat1 As Object
        Dim long1 As Object
        Dim iCnt As Long
        Dim LocDist As Double
        Dim ZipCode1 As String
        Dim Miles As String
        Dim Output As Object
        Dim TableName As String = UserSession.FeedDataTableName
        Dim jCnt As Long
        Dim DataArray As String = ""

        If DataProvided = Nothing Then
            SetLicense()
        End If

        ZipCode1 = Common.RangeCheck(ZipCode1In)
        Miles = Common.RangeCheck(MileageIn)

        If DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        End If
        If DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data MapPoint" Or DataProvided = "Basic ZipCode Data Free" Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population" Then
            Return "This feature is not included with the version you purchased.  Please upgrade."
        End If

        If Not IsRegistered And Miles > 50 And UCase(DType) <> "KM" Then Return "Demo Limited to 50 mile Radius. No Limit in Registered Version."
        If Not IsRegistered And Miles > 80 And UCase(DType) = "KM" Then Return "Demo Limited to 80 KM Radius. No Limit in Registered Version."

        If IsRegistered = False Then
            'Limit demo to 25 calculations
            Radius_cnt = Radius_cnt + 1
            If Radius_cnt > 25 Then Return "Demo Limited to 25 Radius Calculations. No Limit in Registered Version."
        End If


        Try
            ' The license checks and demo counter above work as in JALRARENRadiusOld, and so does
            ' this shortcut that reuses a filled RadiusArray.
            If Radius_set = 1 Then GoTo Sizeing

            ReDim RadiusArray(1, 1000)

            Dim Square As Boolean = False

            ' The pipe parsing and coordinate range checks match JALRARENRadiusOld. Top is
            ' declared here and reused at Sizeing as the output bound.
            Dim Top = InStr(1, ZipCode1, "|")
            If Top > 0 Then
                lat1 = Trim(Left(ZipCode1, Top - 1))
                long1 = Trim(Right(ZipCode1, Len(ZipCode1) - Top))
                If IsNumeric(lat1) And IsNumeric(long1) Then
                    lat1 = CDbl(lat1)
                    long1 = CDbl(long1)
                    If lat1 < -90 Or lat1 > 90 Or long1 < -180 Or long1 > 180 Then
                        Square = False
                        Return "Invalid Geographic Coordinates"
                    Else
                        Square = True
                    End If
                Else
                    Square = False
                    Return "Invalid Geographic Coordinates"
                End If
            End If

            Dim sqlstmt2 As New StringBuilder

            If Square Then GoTo Square

            ZipCode1 = Common.FormatZip(ZipCode1)
            ZipCode1 = Replace(ZipCode1, "'", "''")

            If Canada_flg Then
                Select Case DB_Type
                    Case 0
                        sqlstmt2.Append("SELECT Latitude, Longitude FROM " & TableName & " WHERE ZipCode = '" & ZipCode1 & "' Union Select Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" & ZipCode1 & "'")
                    Case 1
                        sqlstmt2.Append("SELECT Latitude, Longitude FROM " & TableName & " WHERE ZipCode = '" & ZipCode1 & "'")
                    Case 2
                        sqlstmt2.Append("SELECT Latitude, Longitude From JALRARENCanada WHERE ZipCode = '" & ZipCode1 & "'")
                End Select
            Else
                sqlstmt2.Append("SELECT Latitude, Longitude FROM " & TableName & " WHERE ZipCode = '" & ZipCode1 & "'")
                ' Forcing DB_Type to 1 keeps the DB_Last comparison stable when only the feed
                ' table exists.
                DB_Type = 1
            End If

            Dim tbl As DataTable = UserSession.FeedManager.ExecuteSql(sqlstmt2.ToString)

            If tbl.Rows.Count > 0 Then
                lat1 = tbl.Rows(0).Item(0).ToString
                long1 = tbl.Rows(0).Item(1).ToString
            Else
                Return "ZipCode Not Found"
            End If

Square:
            iCnt = 0
            jCnt = 0
            ' The cached table belongs to the previous table choice, so it is dropped and reloaded
            ' below. ZipArray shares DB_Last and is emptied as well.
            If (DB_Type <> DB_Last) Then 'Clear the cached table if changing database type
                ZipcodeCoordinates = Nothing
                Array.Clear(ZipArray, ZipArray.GetLowerBound(0), ZipArray.Length)
            End If
            DB_Last = DB_Type


            ' The whole table is kept in ZipcodeCoordinates and queried again only when it is
            ' Nothing, which happens on the first call or after a DB_Type change.
            If ZipcodeCoordinates Is Nothing Then

                sqlstmt2.Clear()
                If Canada_flg Then
                    Select Case DB_Type
                        Case 0
                            sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " & TableName & " Union Select Distinct ZipCode, Latitude, Longitude From JALRARENCanada Order by ZipCode Asc")
                        Case 1
                            sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude FROM " & TableName & " Order by ZipCode Asc")
                        Case 2
                            sqlstmt2.Append("SELECT Distinct ZipCode, Latitude, Longitude From JALRARENCanada Order by ZipCode Asc")
                    End Select
                Else
                    sqlstmt2.Append("SELECT DISTINCT ZipCode, Latitude, Longitude ")
                    sqlstmt2.Append(String.Format("FROM {0} ", TableName))
                    sqlstmt2.Append("ORDER BY ZipCode ASC")
                End If

                ZipcodeCoordinates = UserSession.FeedManager.ExecuteSql(sqlstmt2.ToString)

            End If

            Dim dTolerance As Double

            ' Tolerance is a half-width in degrees of latitude. A degree of longitude is shorter by
            ' the cosine of the latitude, so the longitude half-width is the tolerance divided by
            ' it. Example: 100 miles at latitude 40 gives 100/50 = 2 degrees of latitude and 2.61
            ' of longitude each side, and 5 miles gives 0.1, which is raised to the 0.25 floor.
            dTolerance = Miles / 30
            ' Below latitude 49 the divisor is 50, and at or above 49 the divisor is 30. The same
            ' divisors apply when DType is KM.
            If lat1 < 49 Then dTolerance = Miles / 50

            ' The floor keeps small radii from producing a box too narrow to hold nearby codes.
            If dTolerance < 0.25 Then
                dTolerance = 0.25
            End If

            Dim zipToFindMinLat As Double = lat1 - dTolerance
            Dim zipToFindMaxLat As Double = lat1 + dTolerance

            ' Near the poles the cosine approaches zero, so the longitude half-width grows very
            ' large and admits nearly every longitude close to latitude 90.
            Dim lngTolerance As Double = dTolerance / Math.Cos(Common.deg2rad(lat1))
            Dim zipToFindMinLng As Double = long1 - lngTolerance
            Dim zipToFindMaxLng As Double = long1 + lngTolerance

            ' Rows are mapped to ZipLatLong and kept only inside the inclusive box. Only these
            ' rows reach distance, and the circle test below removes the box corners.
            Dim rows As List(Of ZipLatLong) = ZipcodeCoordinates.ToList(Of ZipLatLong)().Where(Function(c) c.Latitude >= zipToFindMinLat AndAlso c.Latitude <= zipToFindMaxLat AndAlso c.Longitude >= zipToFindMinLng AndAlso c.Longitude <= zipToFindMaxLng).ToList()

            If rows.Count > 0 Then
                iCnt = rows.Count - 1
                jCnt = 0

                For index As Long = 0 To iCnt
                    ' Rounding to four places happens before the inclusive radius test, as in
                    ' JALRARENRadiusOld.
                    LocDist = Math.Round(distance(lat1, long1, rows(index).Latitude, rows(index).Longitude, DType), 4) 'This calls the Distance algorithm
                    ' The array doubles from its current upper bound when the next match would
                    ' overflow it.
                    If jCnt > UBound(RadiusArray, 2) Then
                        Dim dUbound As Double = 2 * UBound(RadiusArray, 2) : ReDim Preserve RadiusArray(1, dUbound)
                    End If
                    If LocDist <= Miles Then
                        RadiusArray(0, jCnt) = rows(index).Zipcode
                        RadiusArray(1, jCnt) = LocDist
                        jCnt = jCnt + 1
                    End If
                Next

            Else
                ' An empty box lands here too, for example when the center is far from any stored
                ' code, so the message does not always mean a database failure.
                Output = "Database Error"
                Return Output
            End If


Sizeing:
            ' On the shortcut path the count comes from Radius_Len. Clearing the flag afterwards
            ' restores normal searching.
            If Radius_set = 1 Then jCnt = Radius_Len

            Radius_set = 0

            ' Trimming leaves exactly jCnt code and distance pairs for sorting and output.
            ReDim Preserve RadiusArray(1, jCnt - 1)

            If jCnt > 1 Then QuickSort(RadiusArray, 0, jCnt - 1, 1, True)

            If OutputType <> 1 Then
                Top = jCnt - 1
                ' At most 65001 rows go into the array result, and later sorted entries are
                ' dropped.
                If Top > 65000 Then Top = 65000

                ReDim Output(Top, 1)
                For iCnt = 0 To Top

                    Output(iCnt, 0) = RadiusArray(0, iCnt)
                    Output(iCnt, 1) = RadiusArray(1, iCnt)

                Next

                Return Output

            Else

                Output = ""
                For iCnt = 0 To jCnt - 1
                    ' The result is built as "|code,distance" pieces closed by a trailing pipe,
                    ' the same format as JALRARENRadiusOld.
                    Output = Output & "|" & RadiusArray(0, iCnt) & "," & RadiusArray(1, iCnt)
                Next
                Output = Output & "|"
                ' Strings longer than the 32767-character Excel cell limit are replaced by advice
                ' to shrink the radius.
                If Len(Output) > 32767 Then Return "Too many Zip Codes returned to display in a cell, try a smaller radius."
                Return Output

            End If

        Catch ex As Exception
            ' Exceptions, including failed queries, come back as prefixed cell text.
            Return "ZalvaRa.JALRARENRadius: " & ex.Message
        Finally

        End Try

    End Function

End Class
