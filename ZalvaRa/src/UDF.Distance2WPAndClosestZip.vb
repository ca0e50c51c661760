' Two Excel worksheet functions: one returns the great-circle distance between two
' latitude/longitude points, and the other scans a list of zip codes for the three nearest to a
' target zip and returns one of them or its distance. Both call SetLicense when DataProvided is
' still empty, refuse certain data tiers by comparing DataProvided with fixed strings, and count
' calls against a demo limit while IsRegistered is False. The closest-zip function gets each
' distance from a separate helper and keeps only numeric results. For unregistered users it caches
' single-argument results in ClosestZipCacheDemo, and a repeated call with the same key returns
' the stored output without being counted. Failures come back to the cell as strings instead of
' being raised.
Imports System.Runtime.InteropServices
Imports JALRAREN.Common
Imports AddinExpress.MSO

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Returns the distance in statute miles by default, or in kilometres or nautical miles when
    ''' Unit is "KM" or "NM". Any problem is returned as a text message in place of the number, so
    ''' the cell shows the message instead of an Excel error.
    ''' </summary>
    Public Function JALRARENDistance2WP(Lat1In As Object, Lon1In As Object, Lat2In As Object, Lon2In As Object, Optional Unit As String = "M") As Object
        ' DataProvided is read by every tier check below, so SetLicense is called first when it is
        ' still empty.
        If DataProvided = vbNullString Then
            SetLicense()
        End If

        ' Each argument passes through Common.RangeCheck and is handled as a string from here on,
        ' so a cell or a typed value reach the same checks.
        Dim Lat1 As String = Common.RangeCheck(Lat1In)
        Dim Lon1 As String = Common.RangeCheck(Lon1In)
        Dim Lat2 As String = Common.RangeCheck(Lat2In)
        Dim Lon2 As String = Common.RangeCheck(Lon2In)

        Try
            If DataProvided = "Trial Period Has Ended" Then
                JALRARENDistance2WP = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
                Exit Function
            End If
            ' This tier list is not the one in JALRARENClosestZip: Lite is refused here but
            ' MapPoint is allowed, and the reverse there.
            If DataProvided = "Basic ZipCode Data Lite" Or DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data Free" _
                Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population" Then
                JALRARENDistance2WP = "This feature is not included with the version you purchased.  Please upgrade."
                Exit Function
            End If

            If IsRegistered = False Then
                ' The demo count goes up before any validation, so a call with bad coordinates
                ' still uses one of the allowed calculations.
                D2WP_cnt = D2WP_cnt + 1
                If D2WP_cnt > UniversalDemoLimit Then
                    Return String.Format("Demo Limited to {0} Distance Calculations. No Limit in Registered Version.", UniversalDemoLimit)
                End If
            End If

            ' For example, "40.5" becomes "40,5", which IsNumeric and CDbl read as a number under
            ' the comma setting.
            If Common.DecimalSeparator = "," Then   'if the local system is set up to use a comma then parse it this way, instead of a decimal
                Lat1 = Replace(Lat1, ".", ",")
                Lon1 = Replace(Lon1, ".", ",")
                Lat2 = Replace(Lat2, ".", ",")
                Lon2 = Replace(Lon2, ".", ",")
            End If

            ' A single "lat|lon" argument can carry a whole point. "40.7|-74.0" in Lat1In fills
            ' both Lat1 and Lon1 and replaces whatever Lon1In held. A piece that is not numeric,
            ' as in "a|b", makes CDbl throw, and the Catch returns the message.
            Dim Point1 As String = Lat1
            Dim Pipe1 As Integer = InStr(1, Point1, "|")
            If Pipe1 > 0 Then
                Lat1 = CDbl(Trim(Left(Point1, Pipe1 - 1)))
                Lon1 = CDbl(Trim(Right(Point1, Len(Point1) - Pipe1)))
            End If

            Dim Point2 As String = Lat2
            Dim Pipe2 As Integer = InStr(1, Point2, "|")
            If Pipe2 > 0 Then
                Lat2 = CDbl(Trim(Left(Point2, Pipe2 - 1)))
                Lon2 = CDbl(Trim(Right(Point2, Len(Point2) - Pipe2)))
            End If
            ' The blank, numeric and range checks run in that order for point 1 and then point 2,
            ' so only the first failing field is reported.
            If Lat1 = "" Then
                JALRARENDistance2WP = "You must enter a latitude for WayPoint 1"
                Return JALRARENDistance2WP
            End If
            If Lon1 = "" Then
                JALRARENDistance2WP = "You must enter a longitude for WayPoint 1"
                Return JALRARENDistance2WP
            End If
            If Lat2 = "" Then
                JALRARENDistance2WP = "You must enter a latitude for WayPoint 2"
                Return JALRARENDistance2WP
            End If
            If Lon2 = "" Then
                JALRARENDistance2WP = "You must enter a longitude for WayPoint 2"
                Return JALRARENDistance2WP
            End If

            If IsNumeric(Lat1) = False Then
                JALRARENDistance2WP = "You must enter a valid latitude for WayPoint 1"
                Return JALRARENDistance2WP
            End If
            If IsNumeric(Lon1) = False Then
                JALRARENDistance2WP = "You must enter a valid longtitude for WayPoint 1"
                Return JALRARENDistance2WP
            End If
            If IsNumeric(Lat2) = False Then
                JALRARENDistance2WP = "You must enter a valid latitude for WayPoint 2"
                Return JALRARENDistance2WP
            End If
            If IsNumeric(Lon2) = False Then
                JALRARENDistance2WP = "You must enter a valid longtitude for WayPoint 2"
                Return JALRARENDistance2WP
            End If

            If IsNumeric(Lat1) Then
                If CDbl(Lat1) < -90 Or CDbl(Lat1) > 90 Then
                    JALRARENDistance2WP = "You must enter a valid latitude for WayPoint 1 between -90 and 90"
                    Return JALRARENDistance2WP
                End If
            End If
            If IsNumeric(Lon1) Then
                If CDbl(Lon1) < -180 Or CDbl(Lon1) > 180 Then
                    JALRARENDistance2WP = "You must enter a valid longtitude for WayPoint 1 between -180 and 180"
                    Return JALRARENDistance2WP
                End If
            End If
            If IsNumeric(Lat2) Then
                If CDbl(Lat2) < -90 Or CDbl(Lat2) > 90 Then
                    JALRARENDistance2WP = "You must enter a valid latitude for WayPoint 2 between -90 and 90"
                    Return JALRARENDistance2WP
                End If
            End If
            If IsNumeric(Lon2) Then
                If CDbl(Lon2) < -180 Or CDbl(Lon2) > 180 Then
                    JALRARENDistance2WP = "You must enter a valid longtitude for WayPoint 2 between -180 and 180"
                    Return JALRARENDistance2WP
                End If
            End If

            ' Identical text for both points returns 0 without doing the trig. Rounding can push
            ' the cosine sum just past 1, and Math.Acos would then give NaN.
            If Lat1 = Lat2 And Lon1 = Lon2 Then
                JALRARENDistance2WP = 0
                Return JALRARENDistance2WP
            End If

            ' Only the longitude difference matters for the formula below, so its sign makes no
            ' difference: cos(-x) equals cos(x).
            Dim Theta As Object = CDbl(Lon1) - CDbl(Lon2)

            ' Spherical law of cosines: the cosine of the central angle between the points. For
            ' example, (0,0) to (0,1) gives cos(1°), so the angle is 1°.
            Dim Dist As Object = Math.Sin(Common.deg2rad(Lat1)) * Math.Sin(Common.deg2rad(Lat2)) + Math.Cos(Common.deg2rad(Lat1)) * Math.Cos(Common.deg2rad(Lat2)) * Math.Cos(Common.deg2rad(Theta))


            Dist = Math.Acos(Dist)
            ' The angle is turned back into degrees because the scale below works per degree of
            ' arc.
            Dist = Common.rad2deg(Dist)
            ' One degree of arc is 60 nautical miles, and each nautical mile is about 1.1515
            ' statute miles. The 1° example gives 60 × 1.1515 = 69.09 miles.
            JALRARENDistance2WP = Dist * 60 * 1.1515

            ' UCase makes the unit case-insensitive. Any other text, including the default "M",
            ' leaves the result in miles. The 69.09-mile example becomes about 60.0 in "NM".
            Select Case UCase(Unit)
                Case "KM" : JALRARENDistance2WP = JALRARENDistance2WP * KM
                Case "NM" : JALRARENDistance2WP = JALRARENDistance2WP * 0.8684
            End Select

            Return JALRARENDistance2WP

        Catch ex As Exception
            ' Any exception, such as a failed CDbl, is returned as text with this prefix.
            Return "ZalvaRa: " & ex.Message
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Finds the closest, second and third closest zips to TargetZipIn among all the cells and
    ''' values in Zips. Output selects which rank to return and whether to return the zip itself or
    ''' its distance.
    ''' </summary>
    Public Function JALRARENClosestZip(TargetZipIn As Object, Output As Integer, ParamArray Zips() As Object) As Object
        'Parameters:
        'Zips           - [Required] Single cell references, ranges of cells either horizontal or vertical, or Zip Codes to compare with the target Zip Code.
        'Output         - [Required] How the output of the function should appear.  0 = Closest Zip Code, 1 = Closest Point in Miles, 2 = Closest Point in Km, 3 = Closest Point in Nautical Miles, 4 = Second Closest Zip Code, 5 = Second Closest Point in Miles, 6 = Second Closest Point in Km, 7 = Second Closest Point in Nautical Miles, 8 = Third Closest Zip Code, 9 = Third Closest Point in Miles, 10 = Third Closest Point in Km, 11 = Third Closest Point in Nautical Miles

        Dim JALRARENUnit As String

        ' compareObject, CompObj2 and CompObj3 hold the first, second and third smallest
        ' distances. The CompObjCity fields hold the matching zip text. A slot is Nothing until
        ' something has been placed in it.
        Dim compareObject As Object = Nothing

        Dim CompObj2 As Object
        Dim CompObj3 As Object

        Dim CompObjCity1 As Object = Nothing
        Dim CompObjCity2 As Object
        Dim CompObjCity3 As Object

        Dim Dist As Object
        Dim zipItem As Object
        Dim cell As Object

        Dim TargetZip As String = Common.RangeCheck(TargetZipIn)

        ' A blank target is rejected before the license or demo count is touched, so it costs no
        ' demo calculation.
        If TargetZip = "" Then
            JALRARENClosestZip = "Target Zip Field Can Not Be Blank"
            Exit Function
        Else
            If DataProvided = vbNullString Then
                SetLicense()
            End If
            If DataProvided = "Trial Period Has Ended" Then
                JALRARENClosestZip = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
                Exit Function
            End If
            If DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data MapPoint" Or DataProvided = "Basic ZipCode Data Free" _
                 Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population" Then
                JALRARENClosestZip = "This feature is not included with the version you purchased.  Please upgrade."
                Exit Function
            End If

            Dim tempZip As Object = Nothing

            ' With more than one argument the key stays empty, and the cache lookup below is
            ' skipped.
            Dim CacheKey As String = ""
            ' A cache key exists only for single-argument calls. It combines the target, the
            ' output code and the range address, or a literal zip's own value.
            If UBound(Zips) = 0 Then
                ' For example, target "10001", Output 1 and range A1:A10 give
                ' "10001|1|$A$1:$A$10". The same range with a different Output is a different
                ' entry.
                CacheKey = TargetZip + "|" + Output.ToString + "|" + If(TypeOf Zips(0) Is Excel.Range, Zips(0).Address, CStr(Zips(0)))
            End If
            ' Calls with several arguments are counted on every call. Single-argument calls are
            ' counted only when the cache has nothing stored under their key.
            If UBound(Zips) > 0 Then
                If IsRegistered = False Then
                    ClosestZip_cnt = ClosestZip_cnt + 1
                    If ClosestZip_cnt > ClosestZipDemoLimit Then
                        Return String.Format("Demo Limited to {0} ClosestZip Calculations. No Limit in Registered Version.", ClosestZipDemoLimit)
                    End If
                End If
            Else
                If IsRegistered = False Then
                    ' A cache hit returns the stored output straight away, without counting and
                    ' without recomputing.
                    If ClosestZipCacheDemo.Contains(CacheKey) Then
                        tempZip = ClosestZipCacheDemo.Item(CacheKey)
                    End If
                    If tempZip IsNot Nothing Then
                        Return tempZip.ClosestZipOutput
                    Else
                        ClosestZip_cnt = ClosestZip_cnt + 1
                        If ClosestZip_cnt > ClosestZipDemoLimit Then
                            Return String.Format("Demo Limited to {0} ClosestZip Calculations. No Limit in Registered Version.", ClosestZipDemoLimit)
                        End If
                    End If
                End If
            End If
            Try

                ' Distance outputs pick a unit. For the zip outputs (0, 4, 8) and any other code,
                ' no unit is set here.
                Select Case Output
                    Case 1, 5, 9
                        JALRARENUnit = "M"
                    Case 2, 6, 10
                        JALRARENUnit = "KM"
                    Case 3, 7, 11
                        JALRARENUnit = "NM"
                End Select
                ' The scan keeps the three smallest distances in order, compareObject <= CompObj2
                ' <= CompObj3, each with its zip. A new entry must beat a place strictly, so on a tie
                ' the entry seen first keeps the better place.
                For Each zipItem In Zips
                    If TypeOf zipItem Is Excel.Range Then
                        Dim ZipToCompare As String
                        For Each cell In zipItem
                            ' Text is the cell's displayed value, so the zip is passed as shown. A
                            ' cell formatted to show 02134 passes "02134" rather than the number
                            ' 2134.
                            ZipToCompare = cell.Text
                            Dist = JALRARENDistance2(TargetZip, ZipToCompare, JALRARENUnit)
                            If compareObject Is Nothing Then
                                ' Non-numeric results, such as messages for unknown zips, are
                                ' skipped, so a bad entry never takes a slot.
                                If IsNumeric(Dist) Then
                                    compareObject = Dist
                                    CompObjCity1 = cell.Text
                                End If
                            Else
                                If IsNumeric(Dist) Then
                                    ' Trace of distances 5, 3, 8, 1: 5 goes to first place, 3
                                    ' moves 5 down to second, 8 goes to third, and 1 shifts 3 and
                                    ' 5 down. The final order is 1, 3, 5.
                                    If Dist < compareObject Then
                                        If CompObj2 Is Nothing Then
                                            CompObj2 = compareObject
                                            CompObjCity2 = CompObjCity1
                                        Else

                                            ' Before a new closest value takes first place, the
                                            ' old first moves to second and the old second moves
                                            ' down to third.
                                            If compareObject <= CompObj2 Then
                                                If CompObj3 Is Nothing Then
                                                    CompObj3 = CompObj2
                                                    CompObjCity3 = CompObjCity2

                                                Else

                                                    If CompObj2 < CompObj3 Then
                                                        CompObj3 = CompObj2
                                                        CompObjCity3 = CompObjCity2

                                                    End If

                                                End If

                                                CompObj2 = compareObject
                                                CompObjCity2 = CompObjCity1

                                            End If

                                        End If
                                        compareObject = Dist
                                        CompObjCity1 = cell.Text
                                    Else
                                        ' A value that is not below first place is tried against
                                        ' second and then third. Beating second pushes the old
                                        ' second down to third.
                                        If CompObj2 Is Nothing Then
                                            CompObj2 = Dist
                                            CompObjCity2 = cell.Text
                                        Else
                                            If Dist < CompObj2 Then
                                                CompObj3 = CompObj2
                                                CompObjCity3 = CompObjCity2
                                                CompObj2 = Dist
                                                CompObjCity2 = cell.Text
                                            Else
                                                If CompObj3 Is Nothing Then
                                                    CompObj3 = Dist
                                                    CompObjCity3 = cell.Text
                                                Else
                                                    If Dist < CompObj3 Then
                                                        CompObj3 = Dist
                                                        CompObjCity3 = cell.Text
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' A literal argument is compared as its string form and is reported back
                        ' as given.
                        Dim ZipToCompare As String
                        ZipToCompare = zipItem
                        Dist = JALRARENDistance2(TargetZip, ZipToCompare, JALRARENUnit)
                        If compareObject Is Nothing Then
                            If IsNumeric(Dist) Then
                                compareObject = Dist
                                CompObjCity1 = zipItem
                            End If
                        Else
                            If IsNumeric(Dist) Then
                                ' Same ranking steps as in the range branch above, applied to one
                                ' value.
                                If Dist < compareObject Then
                                    If CompObj2 Is Nothing Then
                                        CompObj2 = compareObject
                                        CompObjCity2 = CompObjCity1
                                    Else
                                        If compareObject <= CompObj2 Then
                                            If CompObj3 Is Nothing Then
                                                CompObj3 = CompObj2
                                                CompObjCity3 = CompObjCity2
                                            Else
                                                If CompObj2 < CompObj3 Then
                                                    CompObj3 = CompObj2
                                                    CompObjCity3 = CompObjCity2
                                                End If
                                            End If
                                            CompObj2 = compareObject
                                            CompObjCity2 = CompObjCity1
                                        End If
                                    End If
                                    compareObject = Dist
                                    CompObjCity1 = zipItem
                                Else
                                    If CompObj2 Is Nothing Then
                                        CompObj2 = Dist
                                        CompObjCity2 = zipItem
                                    Else
                                        If Dist < CompObj2 Then
                                            CompObj3 = CompObj2
                                            CompObjCity3 = CompObjCity2
                                            CompObj2 = Dist
                                            CompObjCity2 = zipItem
                                        Else
                                            If CompObj3 Is Nothing Then
                                                CompObj3 = Dist
                                                CompObjCity3 = zipItem
                                            Else
                                                If Dist < CompObj3 Then
                                                    CompObj3 = Dist
                                                    CompObjCity3 = zipItem
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Nothing in the list produced a numeric distance.
                If compareObject Is Nothing Then
                    JALRARENClosestZip = "Error - Invalid Zip Codes"
                    Return JALRARENClosestZip
                End If


                ' If fewer valid zips were found than the requested rank, that slot is still
                ' Nothing. An Output outside 0 to 11 falls back to the closest zip.
                Select Case Output

                    Case 0
                        JALRARENClosestZip = CompObjCity1
                    Case 1, 2, 3
                        JALRARENClosestZip = compareObject
                    Case 4
                        JALRARENClosestZip = CompObjCity2
                    Case 5, 6, 7
                        JALRARENClosestZip = CompObj2
                    Case 8
                        JALRARENClosestZip = CompObjCity3
                    Case 9, 10, 11
                        JALRARENClosestZip = CompObj3
                    Case Else
                        JALRARENClosestZip = CompObjCity1
                End Select
                If IsRegistered = False Then
                    ' The result is stored as a clsZipCode. Its ClosestZipOutput is what a later
                    ' cache hit returns.
                    Dim tempZip1 As Object = New clsZipCode
                    tempZip1.UniqueZip = TargetZip
                    tempZip1.ClosestZipOutput = JALRARENClosestZip
                    Try
                        ' Adding a key that is already present would fail, so any earlier entry is
                        ' removed first. Remove throws when the key is absent, and the empty Catch
                        ' lets the Add go ahead.
                        ClosestZipCacheDemo.Remove(CacheKey)
                    Catch ex As Exception
                    End Try
                    ClosestZipCacheDemo.Add(tempZip1, CacheKey)
                    tempZip1 = Nothing
                End If

                ' Lets the application handle pending window messages before the result is
                ' returned to the cell.
                System.Windows.Forms.Application.DoEvents()
                Return JALRARENClosestZip

            Catch ex As Exception
                ' The prefix here differs from the distance function's, which shows which function
                ' failed.
                Return "ZalvaRa.ClosestZip: " & ex.Message
            Finally

            End Try
        End If
    End Function


End Class
