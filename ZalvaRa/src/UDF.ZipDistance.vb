' Computes the distance between two zip codes for Excel, returning either a number rounded to four
' places or a message string. Coordinates come from the feed table named by UserSession, either
' through GetDistanceData or through inline queries. They are kept in DistanceCache, keyed by
' formatted zip, so later calls skip the query. JALRARENDistance checks the licence state first
' and sends unregistered users to DistanceDemoRequest, which caches whole results per pair and
' counts uncached requests against a demo limit. Each public path formats both zips with
' Common.FormatZip before any cache lookup, so cache keys and query values share one form, and
' turns exceptions into text prefixed by the function's name.
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports System.Text
Imports JALRAREN.Common
Imports JALRAREN.Common.Extensions
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.Utilities

Partial Public Class UDF
    Inherits ADXExcelAddinModule

    '=== DISTANCE

    Public Function JALRARENDistance(ByVal ZipCode1In As Object, ByVal Zipcode2In As Object, Optional ByVal DType As String = "") As Object
        ' Licence state is loaded on the first call; DataProvided then holds the tier text tested
        ' below.
        If DataProvided = Nothing Then SetLicense()
        ' Both arguments pass through Common.RangeCheck before the licence tests; the demo path
        ' receives these results and formats them itself.
        Dim Zipcode1 As String = Common.RangeCheck(ZipCode1In)
        Dim ZipCode2 As String = Common.RangeCheck(Zipcode2In)
        Dim OValue1 As Object = ""
        Dim OValue2 As Object = ""
        Dim OKey1 As String = ""
        Dim OKey2 As String = ""
        Dim Data1 As String = "Unknown Request Error"
        Dim Data2 As String = "Unknown Request Error"
        Try
            If DataProvided = "Trial Period Has Ended" Then Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            ' The comparisons are exact, so any DataProvided text not listed here falls through to
            ' the registration check.
            If DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data MapPoint" Or DataProvided = "Basic ZipCode Data Free" _
                Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population" Then Return "This feature is not included with the version you purchased.  Please upgrade."
            ' Unregistered users go to the demo path, which has its own per-pair cache and request
            ' count.
            If Not IsRegistered Then Return DistanceDemoRequest(Zipcode1, ZipCode2, DType)
            Zipcode1 = Common.FormatZip(Zipcode1)
            ZipCode2 = Common.FormatZip(ZipCode2)
            Dim Feed_val As String = UserSession.FeedDataTableName
            Dim Lat1 As String = 0
            Dim Lon1 As String = 0
            Dim Lat2val As String = 0
            Dim Lon2val As String = 0
            ' OValue1 is late-bound; on a miss OKey1 stays empty, which is what the Length test
            ' below relies on.
            If DistanceCache.Contains(Zipcode1) Then
                OValue1 = DistanceCache.Item(Zipcode1)
                OKey1 = OValue1.UniqueZip
            End If
            If DistanceCache.Contains(ZipCode2) Then
                OValue2 = DistanceCache.Item(ZipCode2)
                OKey2 = OValue2.UniqueZip
            End If
            ' A non-zero Length counts as True. The cache path needs no zero-coordinate check
            ' because the shown code returns before caching a coordinate equal to "0".
            If OKey1.Length Then
                Lat1 = OValue1.Latitude
                Lon1 = OValue1.Longitude
            Else
                ' On a miss, GetDistanceData queries and also stores the coordinates in
                ' DistanceCache; its sentinel strings are mapped to messages naming which input
                ' failed.
                Data1 = GetDistanceData(Feed_val, Zipcode1, Nothing)
                If Data1 = "ZipCode Not Found" Then Return "ZipCode1 Not Found"
                If Data1 = "Location data not available" Then Return "Location data not available for " & Zipcode1
                ' Success text is "lat|lon", so "40.7128|-74.0060" splits into "40.7128" and
                ' "-74.0060".
                Dim vals() As String = Data1.Split("|"c)
                Lat1 = vals(0) : Lon1 = vals(1)
            End If
            If OKey2.Length Then
                Lat2val = OValue2.Latitude
                Lon2val = OValue2.Longitude
            Else
                Data2 = GetDistanceData(Feed_val, ZipCode2, Nothing)
                If Data2 = "ZipCode Not Found" Then Return "ZipCode2 Not Found"
                If Data2 = "Location data not available" Then Return "Location data not available for " & ZipCode2
                Dim vals2() As String = Data2.Split("|"c)
                Lat2val = vals2(0) : Lon2val = vals2(1)
            End If
            ' Rounding keeps four decimals, so 12.345678 becomes 12.3457.
            Return Math.Round(Common.distance(Lat1, Lon1, Lat2val, Lon2val, DType), 4)
        Catch ex As Exception
            ' Exceptions, including those rethrown by GetDistanceData, become cell text instead of
            ' propagating to Excel.
            Return "ZalvaRa.Distance: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "lat|lon", or the sentinel "ZipCode Not Found" or "Location data not available",
    ''' which callers compare exactly. Exceptions are rethrown for the caller to report. With
    ''' SkipCache False the coordinates are stored in DistanceCache under ZipCode; OZip serves only
    ''' as a scratch reference and ends as Nothing.
    ''' </summary>
    Private Function GetDistanceData(ByVal Feed_val As String, ByVal ZipCode As String, ByRef OZip As clsZipCode, Optional ByVal SkipCache As Boolean = False) As String
        Dim res As String = "Unknown Request Error"
        Try
            Dim sb As New StringBuilder
            Dim query As String = "Latitude,Longitude"
            Dim Lat As String = 0
            Dim Lon As String = 0
            If Canada_flg And Len(ZipCode) > 5 Then
                ' With the Canada flag set, codes longer than 5 characters also search
                ' JALRARENCanada. Only the first row of the union is used.
                sb.Append("SELECT " & query & " FROM " & Feed_val & " WHERE ZipCode = '" & Replace(ZipCode, "'", "''") & "' Union Select Latitude, Longitude FROM JALRARENCanada WHERE ZipCode = '" & Replace(ZipCode, "'", "''") & "'")
            Else
                ' Single quotes in the zip are doubled so the value stays inside the quoted
                ' literal.
                sb.Append("SELECT " & query & " FROM " & Feed_val & " WHERE ZipCode = '" & Replace(ZipCode, "'", "''") & "'")
            End If
            Dim ds As DataTable = UserSession.FeedManager.ExecuteSql(sb.ToString)
            If ds.Rows.Count > 0 Then
                ' An empty first column, such as a null latitude, counts as not found rather than
                ' as zero.
                If ds.Rows(0)(0).ToString.IsNullOrEmpty Then
                    Return "ZipCode Not Found"
                Else
                    Lat = ds.Rows(0)(0).ToString
                    Lon = ds.Rows(0)(1).ToString
                    res = Lat & "|" & Lon
                    ' res is already set, but a coordinate whose text is exactly "0" returns the
                    ' sentinel before caching, so such values never enter DistanceCache from here.
                    If Lat = "0" Or Lon = "0" Then Return "Location data not available"
                    If Not SkipCache Then
                        OZip = New clsZipCode
                        OZip.UniqueZip = ZipCode
                        OZip.Latitude = Lat
                        OZip.Longitude = Lon
                        Try
                            ' Any entry under this key is removed first so Add does not meet a
                            ' duplicate key; a failing Remove is ignored.
                            DistanceCache.Remove(ZipCode)
                        Catch ex As Exception
                        End Try
                        DistanceCache.Add(OZip, ZipCode)
                        OZip = Nothing
                    End If
                End If
            Else
                Return "ZipCode Not Found"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Caches whole distances keyed by pair and DType, and counts each uncached request toward
    ''' DistanceCountDemoLimit.
    ''' </summary>
    Private Function DistanceDemoRequest(ByVal ZipCode1 As String, ByVal ZipCode2 As String, ByVal DType As String) As String
        Dim OZip As Object
        Dim OValue As Object = Nothing
        Dim OKey As String = ""
        Dim Res As Object = "Unknown Request Error"
        Dim Data1 As String = "Unknown Request Error"
        Dim Data2 As String = "Unknown Request Error"
        Try
            ZipCode1 = Common.FormatZip(ZipCode1)
            ZipCode2 = Common.FormatZip(ZipCode2)
            ' Zips 12345 and 67890 with an empty DType give "12345|67890|"; swapping the zips or
            ' changing DType makes a separate entry.
            OKey = ZipCode1 & "|" & ZipCode2 & "|" & DType
            Dim Feed_val As String = UserSession.FeedDataTableName
            Dim Lat1 As String = 0
            Dim Lon1 As String = 0
            Dim Lat2val As String = 0
            Dim Lon2val As String = 0
            If DistanceCacheDemo.Contains(OKey) Then OValue = DistanceCacheDemo.Item(OKey)
            If OValue Is Nothing Then
                ' The count rises before any lookup, so requests ending in a not-found message
                ' still use up the allowance, while cached pairs never count. With a limit of 10,
                ' the eleventh uncached request and every later one get the limit message.
                DistanceCount += 1
                If DistanceCount > DistanceCountDemoLimit Then Return String.Format("Demo Limited to {0} Distance Calculations. No Limit in Registered Version.", DistanceCountDemoLimit)
                ' SkipCache True keeps demo lookups out of the DistanceCache used by the
                ' registered path.
                Data1 = GetDistanceData(Feed_val, ZipCode1, OZip, True)
                If Data1 = "ZipCode Not Found" Then Return "ZipCode1 Not Found"
                If Data1 = "Location data not available" Then Return "Location data not available for " & ZipCode1
                Dim vals() As String = Data1.Split("|"c)
                Lat1 = vals(0) : Lon1 = vals(1)
                Data2 = GetDistanceData(Feed_val, ZipCode2, OZip, True)
                If Data2 = "ZipCode Not Found" Then Return "ZipCode2 Not Found"
                If Data2 = "Location data not available" Then Return "Location data not available for " & ZipCode2
                Dim vals2() As String = Data2.Split("|"c)
                Lat2val = vals2(0) : Lon2val = vals2(1)
                Res = Math.Round(Common.distance(Lat1, Lon1, Lat2val, Lon2val, DType), 4)
                ' The cached object holds only the two zips and the rounded distance, which the
                ' hit branch reads back.
                OZip = New clsZipCode
                OZip.ZipCode1 = ZipCode1
                OZip.ZipCode2 = ZipCode2
                OZip.Distance = Res
                Try
                    DistanceCacheDemo.Remove(OKey)
                Catch ex As Exception
                End Try
                DistanceCacheDemo.Add(OZip, OKey)
                OZip = Nothing
                ' Returned as text, so the demo answer is a string where the registered path
                ' returns a number.
                Return CStr(Res)
            Else
                ' Served from the cache without touching DistanceCount.
                Return OValue.Distance
            End If
        Catch ex As Exception
            Return "ZalvaRa.Distance: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Variant of JALRARENDistance with no licence-tier or registration check. It caches
    ''' coordinates in DistanceCache, beside JALRARENDistance's, and not in ZipCodeDataCache, whose
    ''' entries JALRARENZipCode reads as whole records.
    ''' </summary>
    Public Function JALRARENDistance2(ByVal ZipCode1 As String, ByVal Zipcode2 As String, Optional ByVal DType As String = "") As Object
        ' Unlike JALRARENDistance, the arguments are typed String and skip RangeCheck and the
        ' licence-tier checks.
        If DataProvided = Nothing Then SetLicense()
        Dim Lat1 As String = 0
        Dim Lon1 As String = 0
        Dim Lat2 As String = 0
        Dim Lon2 As String = 0
        Dim OValue1 As Object = ""
        Dim OValue2 As Object = ""
        Dim OKey1 As String = ""
        Dim OKey2 As String = ""
        Dim OZip As Object
        Dim Res As Object = ""
        Dim Feed_val As String = UserSession.FeedDataTableName
        Try
            ZipCode1 = Common.FormatZip(ZipCode1)
            Zipcode2 = Common.FormatZip(Zipcode2)
            If DistanceCache.Contains(ZipCode1) Then
                OValue1 = DistanceCache.Item(ZipCode1)
                OKey1 = OValue1.UniqueZip
            End If
            Dim sb As New StringBuilder
            ' When no row comes back, Res records "ZipCode1 Not Found" and the second zip is still
            ' looked up, so both failures can be reported together.
            If OKey1 = "" Then
                If Canada_flg And Len(ZipCode1) > 5 Then
                    sb.Append("SELECT Latitude, Longitude FROM " & Feed_val & " WHERE ZipCode = '" & Replace(ZipCode1, "'", "''") & "' Union Select Latitude, Longitude FROM JALRARENCanada WHERE ZipCode = '" & Replace(ZipCode1, "'", "''") & "'")
                Else
                    sb.Append("SELECT Latitude, Longitude FROM " & Feed_val & " WHERE ZipCode = '" & Replace(ZipCode1, "'", "''") & "'")
                End If
                Dim ds As DataTable = UserSession.FeedManager.ExecuteSql(sb.ToString)
                Res = "Unknown Request Error"
                If ds.Rows.Count > 0 Then
                    If ds.Rows(0)(0).ToString.IsNullOrEmpty Then
                        Return "ZipCode1 Not Found"
                    Else
                        Lat1 = ds.Rows(0)(0).ToString
                        Lon1 = ds.Rows(0)(1).ToString
                        If Lat1 = "0" Or Lon1 = "0" Then Return "Location data not available for " & ZipCode1
                        OZip = New clsZipCode
                        OZip.UniqueZip = ZipCode1
                        OZip.Latitude = Lat1
                        OZip.Longitude = Lon1
                        ' No Remove is needed because Contains returned False for this key above.
                        DistanceCache.Add(OZip, ZipCode1)
                        OZip = Nothing
                    End If
                Else
                    Res = "ZipCode1 Not Found"
                End If
            Else
                Lat1 = OValue1.Latitude
                Lon1 = OValue1.Longitude
                OValue1 = Nothing
                ' Cached coordinates are tested for zero again, though the shown writers never
                ' cache them.
                If Lat1 = "0" Or Lon1 = "0" Then Return "Location data not available for " & ZipCode1
            End If
            ' The builder is reused for the second query, so it must be emptied first.
            sb.Clear()
            If DistanceCache.Contains(Zipcode2) Then
                OValue2 = DistanceCache.Item(Zipcode2)
                OKey2 = OValue2.UniqueZip
            End If
            If OKey2 = "" Then
                If Canada_flg And Len(Zipcode2) > 5 Then
                    sb.Append("SELECT Latitude, Longitude FROM " & Feed_val & " WHERE ZipCode = '" & Replace(Zipcode2, "'", "''") & "' Union Select Latitude, Longitude FROM JALRARENCanada WHERE ZipCode = '" & Replace(Zipcode2, "'", "''") & "'")
                Else
                    sb.Append("SELECT Latitude, Longitude FROM " & Feed_val & " WHERE ZipCode = '" & Replace(Zipcode2, "'", "''") & "'")
                End If
                Dim ds2 As DataTable = UserSession.FeedManager.ExecuteSql(sb.ToString)
                If ds2.Rows.Count > 0 Then
                    If ds2.Rows(0)(0).ToString.IsNullOrEmpty Then
                        Return "ZipCode2 Not Found"
                    Else
                        Lat2 = ds2.Rows(0)(0).ToString
                        Lon2 = ds2.Rows(0)(1).ToString
                        OZip = New clsZipCode
                        OZip.UniqueZip = Zipcode2
                        OZip.Latitude = Lat2
                        OZip.Longitude = Lon2
                        ' Zero coordinates are not cached, as in GetDistanceData.
                        If Lat2 = "0" Or Lon2 = "0" Then Return "Location data not available for " & Zipcode2
                        DistanceCache.Add(OZip, Zipcode2)
                        OZip = Nothing
                        ' The second zip is cached even when the first was missing; the first
                        ' failure is then reported.
                        If Res = "ZipCode1 Not Found" Then Return "ZipCode1 Not Found"
                    End If
                Else
                    ' Both queries returning no rows give the combined message.
                    If Res = "ZipCode1 Not Found" Then Return "ZipCode1 and ZipCode2 Not Found" Else Return "ZipCode2 Not Found"
                End If
            Else
                Lat2 = OValue2.Latitude
                Lon2 = OValue2.Longitude
                OValue2 = Nothing
                If Lat2 = "0" Or Lon2 = "0" Then Return "Location data not available for " & Zipcode2
                If Res = "ZipCode1 Not Found" Then Return "ZipCode1 Not Found"
            End If
            ' Reached only when both coordinate pairs are known; rounded to four decimals like
            ' JALRARENDistance.
            Return Math.Round(Common.distance(Lat1, Lon1, Lat2, Lon2, DType), 4)
        Catch ex As Exception
            Return "ZalvaRa.Distance2: " & ex.Message
        Finally
        End Try
    End Function

#Region "Shared Even Modules and Variables"

#End Region

End Class
