' Resolves an address, place name or coordinate pair to a single value for an Excel worksheet
' function by driving a MapPoint COM application that is kept in the shared field objappMP between
' calls. JALRARENLocateMP first checks licence state and the demo quota, then creates MapPoint or
' recreates it when needed. Text input goes through a find, and its first match supplies a name,
' coordinates, address part or census tract. Coordinate input is looked up on the map and probed
' for the nearest street address. Shared counters (MPCalc_num, Find_cnt) and MapPoint_Global
' persist across calls, so calls depend on what earlier calls left behind.
Imports System.Threading
Imports System.Threading.Thread
Imports JALRAREN.ZipStream

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

#Region "JALRARENLocateMP"
    ''' <summary>
    ''' Returns either the requested value or a message string. DataType selects the output: 0 is
    ''' the match name, 1 and 2 are the coordinates from Common.CalcPos, 3 is "X | Y", 4 to 7 are
    ''' street, city, region and postal code, 8 to 10 are census tract lookups with modes 2, 0 and
    ''' 1, and any other value returns the name or full address. Ambiguous widens which match
    ''' qualities are accepted.
    ''' </summary>
    Function JALRARENLocateMP(ByVal DataType As Integer, Optional ByVal WPointIn As Object = "", _
             Optional ByVal CityIn As Object = "", Optional ByVal StateIn As Object = "", Optional ByVal ZipCodeIn As Object = "", Optional ByVal CountryIn As Object = "", _
             Optional ByVal Ambiguous As Integer = 0) As Object
        Dim ret As Object
        Dim benVal As Object
        Dim routeObj As Object
        Dim findObj As Object
        Dim strFind As String
        Dim benX As Double, benY As Double
        Dim latX As Object, lonY As Object
        Dim Found As Boolean
        Dim loXTry As Double, loYTry As Double
        ' The licence is loaded lazily on first use, because the edition checks below compare
        ' against DataProvided.
        If DataProvided = Nothing Then SetLicense()
        Dim strWPoint As String = Common.RangeCheck(WPointIn)
        Dim strCity As String = Common.RangeCheck(CityIn)
        Dim strState As String = Common.RangeCheck(StateIn)
        Dim strZip As String = Common.RangeCheck(ZipCodeIn)
        Dim strCountry As String = Common.RangeCheck(CountryIn)
        Dim ActiveMap As Object, ActiveRoute As Object
        Try
            Dim ValueType As Integer
            ValueType = 0
            ' Counts calls since the current MapPoint instance was created. Creating a new
            ' instance resets it to 0, and it drives the periodic restart below.
            MPCalc_num = MPCalc_num + 1
            Dim nMapPoint_Global As Integer
            nMapPoint_Global = MapPoint
            If objappMP IsNot Nothing Then
                ' If the configured MapPoint edition differs from the one the running instance was
                ' created for, that instance is closed. The Select below then creates the right
                ' edition. Marking the map saved first lets Quit run without a save prompt.
                If nMapPoint_Global <> MapPoint_Global Then
                    objappMP.ActiveMap.Saved = True
                    objappMP.Quit()
                    objappMP = Nothing
                    objDrvProf = Nothing
                End If
            End If
            MapPoint_Global = nMapPoint_Global
            Dim bRestartMP As Boolean
            Dim RestartMPNum As Double
            bRestartMP = MPRestart
            RestartMPNum = RestartNum
            If DataProvided = "Trial Period Has Ended" Then
                ret = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
                Return ret
            ElseIf (DataProvided = "Basic ZipCode Data Lite" Or DataProvided = "Basic ZipCode Data FindZip" Or DataProvided = "Basic ZipCode Data Free" Or DataProvided = "Premium Data Express" Or DataProvided = "Premium Data Population") Then
                ret = "This feature is not included with the version you purchased.  Please upgrade."
                Return ret
            End If
            ' Find_cnt is incremented before the comparison, so with a limit of 50 the 51st
            ' unregistered call is refused.
            If IsRegistered = False Then
                Find_cnt = Find_cnt + 1
                If Find_cnt > UniversalDemoLimit Then
                    ret = String.Format("Demo Limited to {0} Address Checks. No Limit in Registered Version.", UniversalDemoLimit)
                    Return ret
                End If
            End If
            ' Optional periodic restart: once the per-instance call count reaches RestartNum,
            ' MapPoint is quit. The two-second pause gives the process time to exit before a new
            ' instance is created.
            If objappMP IsNot Nothing And bRestartMP Then
                If MPCalc_num >= RestartMPNum Then
                    objappMP.ActiveMap.Saved = True
                    objappMP.Quit()
                    objappMP = Nothing
                    objDrvProf = Nothing
                    System.Threading.Thread.Sleep(2000)
                End If
            End If
            ' Only values 0, 1 and 2 of the MapPoint setting create an instance. Units and
            ' visibility are set once per instance. MPVersion_Val records whether the European
            ' edition is running, which disables zip padding below.
            If objappMP Is Nothing Then
                Select Case nMapPoint_Global
                    Case 0
                        objappMP = CreateObject("MapPoint.Application")
                    Case 1
                        objappMP = CreateObject("MapPoint.Application.NA")
                    Case 2
                        objappMP = CreateObject("MapPoint.Application.EU")
                End Select
                objappMP.visible = False
                objappMP.Units = 0
                MPCalc_num = 0
                If InStr(1, objappMP.Caption, "Europe") > 0 Then MPVersion_Val = 1 Else MPVersion_Val = 0
            End If

            ' Y counts attempts. The Here block allows one retry through TryAgain when a pass
            ' produced no result.
            Dim Y As Integer
            Y = 1
TryAgain:
            ActiveMap = objappMP.ActiveMap
            ActiveRoute = ActiveMap.Activeroute
            ' The active route is cleared on every attempt so stops left by earlier calls do not
            ' affect this lookup.
            ActiveRoute.Clear()

            If Common.ChkWpoint(strWPoint) = False Then strWPoint = ""

            ' Short numeric-style waypoints are padded by Common.FormatZip only for non-European
            ' editions.
            If Len(strWPoint) < 5 And strWPoint <> "" And MPVersion_Val = 0 Then strWPoint = Common.FormatZip(strWPoint)

            ' This branch handles single-field input, or a coordinate pair split across the
            ' waypoint and city arguments. For example, WPointIn "47.6" and CityIn "-122.3" with
            ' the other fields empty give strFind "47.6 | -122.3". That string is split at the bar
            ' into 47.6 and -122.3 and then looked up as a location. Anything that does not split
            ' into two numbers goes to a plain text find.
            If (strCity = "" And strState = "" And strZip = "") Or (IsNumeric(strWPoint) And IsNumeric(strCity) And strState = "" And strZip = "") Then
                If strCity <> "" Then
                    strFind = strWPoint & " | " & strCity
                Else
                    strFind = strWPoint
                End If

                Dim intDivider As Integer
                intDivider = InStr(1, strFind, "|")

                If intDivider > 0 Then
                    latX = Trim(Left(strFind, intDivider - 1))
                    lonY = Trim(Right(strFind, Len(strFind) - intDivider))

                    If IsNumeric(latX) And IsNumeric(lonY) Then
                        latX = CDbl(latX)
                        lonY = CDbl(lonY)
                        routeObj = ActiveMap.GetLocation(latX, lonY, 1)
                        routeObj.GoTo()
                        ' ValueType 1 marks coordinate input. It skips the match-quality logic and
                        ' uses the nearest-address probe further down.
                        ValueType = 1
                    Else
                        routeObj = ActiveMap.FindResults(strWPoint)
                    End If
                Else
                    routeObj = ActiveMap.FindResults(strWPoint)
                End If
            Else
                ' Structured address input pads the zip the same way as the waypoint. The
                ' upper-cased country then chooses the numeric country argument passed as the last
                ' parameter of FindAddressResults. An empty country omits that argument, and an
                ' unlisted country leaves routeObj unassigned.
                If Len(strZip) < 5 And strZip <> "" And MPVersion_Val = 0 Then strZip = Common.FormatZip(strZip)

                strCountry = UCase(strCountry)
                Select Case strCountry
                    Case ""
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip)
                    Case "US", "United States", "UNITED STATES"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 244)
                    Case "Canada", "CANADA", "CA"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 39)
                    Case "Austria", "AUSTRIA", "AT"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 14)
                    Case "Belgium", "BELGIUM", "BE"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 21)
                    Case "Denmark", "DENMARK", "DK"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 61)
                    Case "Finland", "FINLAND", "FI"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 77)
                    Case "France", "FRANCE", "FR"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 84)
                    Case "Germany", "GERMANY", "DE"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 94)
                    Case "Italy", "ITALY", "IT"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 118)
                    Case "Luxembourg", "LUXEMBOURG", "LU"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 147)
                    Case "Netherlands", "NETHERLANDS", "NL"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 176)
                    Case "Norway", "NORWAY", "NO"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 177)
                    Case "Portugal", "PORTUGAL", "PT"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 193)
                    Case "Spain", "SPAIN", "ES", "SP"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 217)
                    Case "Sweden", "SWEDEN", "SE"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 221)
                    Case "Switzerland", "SWITZERLAND", "CH"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 223)
                    Case "United Kingdom", "UNITED KINGDOM", "UK"
                        routeObj = ActiveMap.FindAddressResults(strWPoint, strCity, , strState, strZip, 242)
                End Select
            End If
            If ValueType = 0 Then
                Dim intQual As Object
                intQual = routeObj.ResultsQuality
                ' Quality 1 is always accepted. Ambiguous 1 also accepts quality 2, and Ambiguous
                ' 2 accepts qualities 2 and 3. Any accepted result other than quality 1 is
                ' prefixed with "Top Result: " so the caller can see the result was not exact.
                If intQual = 1 Or (Ambiguous = 1 And intQual = 2) Or (Ambiguous = 2 And (intQual = 3 Or intQual = 2)) Then
                    If intQual = 1 Then
                        ret = routeObj.Item(1).Name
                    Else
                        ret = "Top Result: " & routeObj.Item(1).Name
                    End If

                    If DataType > 0 Then
                        ' Coordinates are computed only for outputs that need them. For DataType 8
                        ' and up, benVal is also kept for the census tract lookup.
                        If DataType = 1 Or DataType = 2 Or DataType = 3 Or DataType >= 8 Then
                            benVal = routeObj.Item(1)
                            Common.CalcPos(ActiveMap, benVal, benX, benY)
                        End If
                        ' Address-part outputs need a StreetAddress on the first match. A place
                        ' match without one ends with "Data Item Not Found" rather than failing on
                        ' a null member.
                        If DataType > 3 And DataType <> 8 And DataType <> 9 And DataType <> 10 Then
                            If routeObj.Item(1).StreetAddress Is Nothing Then
                                ret = "Data Item Not Found"
                                GoTo CleanUp
                            End If
                        End If

                        Select Case DataType
                            Case 1
                                ret = benX
                            Case 2
                                ret = benY
                            Case 3
                                ret = CStr(benX) & " | " & CStr(benY)
                            Case 4
                                ret = routeObj.Item(1).StreetAddress.Street
                            Case 5
                                ret = routeObj.Item(1).StreetAddress.City
                            Case 6
                                ret = routeObj.Item(1).StreetAddress.Region
                            Case 7
                                ret = routeObj.Item(1).StreetAddress.PostalCode
                            Case 8
                                ret = Common.FindCensusTract(ActiveMap, benVal, 2)
                            Case 9
                                ret = Common.FindCensusTract(ActiveMap, benVal, 0)
                            Case 10
                                ret = Common.FindCensusTract(ActiveMap, benVal, 1)
                            Case Else
                                If intQual = 1 Then
                                    ret = routeObj.Item(1).Name
                                Else
                                    ret = "Top Result: " & routeObj.Item(1).Name
                                End If
                        End Select
                        benVal = Nothing
                    End If
                Else
                    Select Case nMapPoint_Global
                        Case 0
                            ret = "Not Found - Address is ambiguous or invalid."
                        Case 1
                            ret = "Not Found in MapPoint North America - Address is ambiguous or invalid."
                        Case 2
                            ret = "Not Found in MapPoint Europe - Address is ambiguous or invalid."
                    End Select
                End If
                ' The quality path ends here. It jumps past CleanUp, so only the coordinate path
                ' below clears benVal at that label.
                GoTo Here
            End If
            ' Coordinate path: the objects at the located point's screen position are read, and
            ' the first one's location is tested for a street address.
            benVal = ActiveMap.ObjectsFromPoint(ActiveMap.LocationToX(routeObj), ActiveMap.LocationToY(routeObj))
            If benVal.Item(1).Location.StreetAddress Is Nothing Then
                Dim dblVal As Double
                dblVal = 0.001
                Dim z As Integer
                Dim x As Integer
                ' With no address at the exact point, the search probes outward in ten rings of
                ' eight compass directions, with a step of 0.001 times the ring number. For
                ' example, ring 3, direction 2 tries latX + 0.0015 and lonY + 0.0015. The
                ' diagonals use half the step on each axis. The first probe that yields a street
                ' address stops the search, for at most 80 tries.
                For z = 1 To 10
                    For x = 1 To 8
                        Select Case x
                            Case 1
                                loXTry = latX + dblVal * z
                                loYTry = lonY
                            Case 2
                                loXTry = latX + dblVal * z / 2
                                loYTry = lonY + dblVal * z / 2
                            Case 3
                                loXTry = latX
                                loYTry = lonY + dblVal * z
                            Case 4
                                loXTry = latX - dblVal * z / 2
                                loYTry = lonY + dblVal * z / 2
                            Case 5
                                loXTry = latX - dblVal * z
                                loYTry = lonY
                            Case 6
                                loXTry = latX - dblVal * z / 2
                                loYTry = lonY - dblVal * z / 2
                            Case 7
                                loXTry = latX
                                loYTry = lonY - dblVal * z
                            Case 8
                                loXTry = latX + dblVal * z / 2
                                loYTry = lonY - dblVal * z / 2
                        End Select
                        routeObj = ActiveMap.GetLocation(loXTry, loYTry, 1)
                        routeObj.GoTo()
                        benVal = ActiveMap.ObjectsFromPoint(ActiveMap.LocationToX(routeObj), ActiveMap.LocationToY(routeObj))
                        If benVal.Item(1).Location.StreetAddress IsNot Nothing Then
                            Found = True
                            GoTo LocFound
                        End If
                    Next
                Next
            Else
                Found = True
            End If
LocFound:

            If Found = True Then
                ' The street address found at the point is searched again as text. A find that
                ' returns nothing is reported as not found.
                findObj = ActiveMap.FindResults(benVal.Item(1).Location.StreetAddress.value)
                If findObj Is Nothing Then
                    ret = "Location Not Found"
                    GoTo CleanUp
                End If
            End If
            If Found = True Then
                ' For DataType 4 to 7 and above 10, benVal stays the object collection, which the
                ' Item(1).Location lines below expect. For 1 to 3 and 8 to 10, it is
                ' replaced by the Location itself.
                If DataType = 1 Or DataType = 2 Or DataType = 3 Or (DataType >= 8 And DataType <= 10) Then
                    benVal = benVal.Item(1).Location
                    Common.CalcPos(ActiveMap, benVal, benX, benY)
                End If
                Select Case DataType
                    Case 1
                        ret = benX
                    Case 2
                        ret = benY
                    Case 3
                        ret = CStr(benX) & " | " & CStr(benY)
                    Case 4
                        ret = benVal.Item(1).Location.StreetAddress.Street
                    Case 5
                        ret = benVal.Item(1).Location.StreetAddress.City
                    Case 6
                        ret = benVal.Item(1).Location.StreetAddress.Region
                    Case 7
                        ret = benVal.Item(1).Location.StreetAddress.PostalCode
                    Case 8
                        ret = Common.FindCensusTract(ActiveMap, benVal, 2)
                    Case 9
                        ret = Common.FindCensusTract(ActiveMap, benVal, 0)
                    Case 10
                        ret = Common.FindCensusTract(ActiveMap, benVal, 1)
                    Case Else
                        ' For DataType 0 and any other value not listed, the full address text of
                        ' the object found at the point is returned.
                        ret = benVal.Item(1).Location.StreetAddress.value
                End Select
            Else
                ret = "Location Not Found"
            End If
CleanUp:
            benVal = Nothing
Here:
            ActiveRoute = Nothing
            ActiveMap.Saved = True
            ' Pumps pending Windows messages so the host stays responsive between COM calls.
            System.Windows.Forms.Application.DoEvents()
            ' A pass that set no result is retried once after releasing the map reference and
            ' waiting half a second. The second empty pass returns a fixed message.
            If ret Is Nothing Then
                If Y = 1 Then
                    Y = Y + 1
                    ActiveMap = Nothing
                    Sleep(500)
                    GoTo TryAgain
                End If
                ret = "No data returned. Please try again."
            End If
        Catch ex As Exception
            ' Error 429 from a failed COM object creation is reported as MapPoint not being
            ' installed. Every other exception becomes a generic not-found message.
            If Err.Number = 429 Then
                ret = "Microsoft MapPoint Not Installed!"
            Else
                ret = "Error: Location Not Found"
            End If
        End Try
        ActiveMap = Nothing
        ' The map reference is released on every path, including after an exception, before the
        ' result is returned to the worksheet.
        JALRARENLocateMP = ret
    End Function
#End Region

End Class
