' Builds a route map from a list of waypoints through the Maptitude session and inserts the map
' into the active Excel sheet. It also provides shared helpers that read and write string settings
' under one per-user registry key. InsertRouteMapMaptitude first checks availability, entitlement
' and US data on UserSession.Maptitude. It then turns each waypoint, either a literal value or
' each non-blank cell of an Excel range, into a Location, and passes the list with route options
' read from UDF settings to GetRoute. Each registry helper opens the shared key under
' HKEY_CURRENT_USER, creating it where it does so, and closes it before returning.
Imports System.Globalization
Imports Microsoft.Win32
Imports JALRAREN.Common.Extensions
Imports JALRAREN.Data.Entities.ZipStream.Maptitude
Imports JALRAREN.ZipStream.Utilities.AddressParser

Partial Public Class Common

    ''' <summary>
    ''' With no declared return type the function returns Object. It returns a message string when a
    ''' waypoint's address cannot be parsed, and otherwise leaves the result unassigned, reporting
    ''' other outcomes through MsgBox. iMPType 0 selects a distance route and any other value
    ''' selects time. Output 6, 7 or 8 requests a summary.
    ''' </summary>
    Public Shared Function InsertRouteMapMaptitude(ByRef objExcel As Excel.Application, iMPType As Integer, Output As Integer, ParamArray WPoints() As Object)

        ' SetMaptitude runs only while UDF.MaptitudeChecked is false, and always before
        ' UserSession.Maptitude is tested below.
        If Not UDF.MaptitudeChecked Then UDF.SetMaptitude()

        If UserSession.Maptitude Is Nothing Then
            MsgBox("Maptitude wasn't found on your system.  Please check that it has been properly installed.")
            Exit Function
        End If

        If Not UserSession.HasMaptitude Then

            MsgBox("Your account is not entitled to this feature.")

            Exit Function

        End If

        If Not UserSession.Maptitude.HasUSData Then
            MsgBox("Only US data is currently supported for Maptitude features.")
            Exit Function
        End If


        Dim wpoint As String, pipePos
        Dim isCoordinate As Boolean
        Dim lat As Double = 0.0R, lon As Double = 0.0R
        Dim I3
        Dim for_pntcnt As Integer
        Dim wpointCell As Object, dr_cnt As Long
        Dim formattedAddress As String = ""
        Dim zipcitystate_cmb As Object = Nothing
        Dim sw As New Stopwatch()

        Try

            sw.Start()

            OleMessageFilter.Register()

            Dim m = New AddressParser()
            Dim am As Location
            Dim mp As AddressParseResult
            Dim arC As New List(Of Location)
            ' Records every raw waypoint in input order as a 1 x 1000 array. The waypoints run
            ' along the second dimension because ReDim Preserve can only grow the last one.
            zipcitystate_cmb = New Object(0, 999) {}
            dr_cnt = 0
            ' WPoints mixes plain values and Excel ranges. A non-range value is one waypoint,
            ' while a range contributes each of its cells.
            For Each PNT As Object In WPoints
                If Not TypeOf PNT Is Excel.Range Then
                    ' A value rejected by ChkWpoint becomes an empty string. Its length of 0 then
                    ' sends it through FormatZip below, and it is still counted and looked up.
                    If Not ChkWpoint(PNT) Then
                        PNT = ""
                    End If
                    ' Values of five characters or fewer are treated as possible postal codes and
                    ' normalised through FormatZip. Longer values are kept as typed.
                    If Len(PNT) <= 5 Then
                        PNT = Common.FormatZip(PNT)
                    End If

                    ' Once dr_cnt passes the upper bound, the record grows by 999 slots. For
                    ' example, at dr_cnt 1000 with bound 999 the second dimension becomes 0..1998.
                    If dr_cnt > UBound(zipcitystate_cmb, 2) Then ReDim Preserve zipcitystate_cmb(0, UBound(zipcitystate_cmb, 2) + 999)
                    zipcitystate_cmb(0, dr_cnt) = PNT
                    dr_cnt = dr_cnt + 1

                    isCoordinate = False
                    ' A "lat|lon" input such as "40.7|-74.0" gives pipePos = 5, so lat = 40.7 and
                    ' lon = -74.0.
                    pipePos = InStr(1, PNT, "|")
                    If pipePos > 0 Then
                        lat = Trim(Left(PNT, pipePos - 1))
                        lon = Trim(Right(PNT, Len(PNT) - pipePos))
                        If IsNumeric(lat) And IsNumeric(lon) Then
                            lat = CDbl(lat)
                            lon = CDbl(lon)
                            ' Only pairs inside -90..90 latitude and -180..180 longitude count as
                            ' coordinates. For example, "95|10" stays a non-coordinate and is
                            ' looked up as text.
                            If lat < -90.0 Or lat > 90.0 Or lon < -180.0 Or lon > 180.0 Then
                                isCoordinate = False
                            Else
                                isCoordinate = True
                            End If
                        Else
                            isCoordinate = False
                        End If
                    End If

                    ' Non-coordinate values go to postal-code lookup when IsValidZip accepts the
                    ' text, and to the address parser otherwise. A parse failure returns the error
                    ' string at once, so no route or map is produced.
                    If Not isCoordinate Then
                        If PNT.ToString.IsValidZip Then
                            ' Literal values pass True and 1 here, while range cells pass False
                            ' and 0 to the same lookup.
                            am = UserSession.Maptitude.GetLocationByPostalCode(PNT, True, 1)
                        Else
                            mp = m.ParseAddress(PNT)
                            If mp Is Nothing Then
                                InsertRouteMapMaptitude = "Unknown or Invalid Address (" & PNT & ")"
                                Exit Function
                            Else
                                am = UserSession.Maptitude.GetLocationByAddress(mp.StreetLine, mp.City, mp.State, mp.Zip, True, 1)
                            End If
                        End If
                        arC.Add(am)
                    Else
                        If I3 = 1 Or I3 = 2 Or isCoordinate = True Then
                            If isCoordinate = False Then
                                mp = m.ParseAddress(PNT)
                                If mp Is Nothing Then
                                    InsertRouteMapMaptitude = "Unknown or Invalid Address (" & PNT & ")"
                                    Exit Function
                                Else
                                    am = UserSession.Maptitude.GetLocationByAddress(mp.StreetLine, mp.City, mp.State, mp.Zip, True, 1)
                                End If
                            Else
                                ' A valid lat|lon pair is resolved by reverse lookup on the parsed
                                ' numbers instead of by text.
                                am = UserSession.Maptitude.GetLocationByCoordinatesRev(lat, lon, False)
                            End If
                            arC.Add(am)
                        Else
                            arC.Add(New Location("Address" & for_pntcnt & " is ambiguous or invalid"))
                        End If
                    End If
                    ' for_pntcnt counts every literal waypoint, including ones blanked by
                    ' ChkWpoint. It is the count tested against 2 after the loop.
                    for_pntcnt = for_pntcnt + 1
                Else
                    ' Each cell is read by value and trimmed. Every cell, blank or not, is
                    ' recorded in zipcitystate_cmb before ChkWpoint is applied.
                    For Each wpointCell In PNT
                        wpoint = Trim(wpointCell.value)
                        If dr_cnt > UBound(zipcitystate_cmb, 2) Then ReDim Preserve zipcitystate_cmb(0, UBound(zipcitystate_cmb, 2) + 999)
                        zipcitystate_cmb(0, dr_cnt) = wpoint
                        dr_cnt = dr_cnt + 1
                        If Not ChkWpoint(wpoint) Then wpoint = ""
                        If wpoint <> "" Then
                            ' Only the formatted text decides the postal-code test. The address
                            ' parser still receives the raw trimmed cell.
                            If Len(wpoint) > 5 Then
                                formattedAddress = wpoint
                            Else
                                formattedAddress = Common.FormatZip(wpoint)
                            End If
                            isCoordinate = False
                            pipePos = InStr(1, wpoint, "|")
                            If pipePos > 0 Then
                                lat = Trim(Left(wpoint, pipePos - 1))
                                lon = Trim(Right(wpoint, Len(wpoint) - pipePos))
                                If IsNumeric(lat) And IsNumeric(lon) Then
                                    lat = CDbl(lat)
                                    lon = CDbl(lon)
                                    If lat < -90.0 Or lat > 90.0 Or lon < -180.0 Or lon > 180.0 Then
                                        isCoordinate = False
                                    Else
                                        isCoordinate = True
                                    End If
                                Else
                                    isCoordinate = False
                                End If
                            End If

                            If Not isCoordinate Then
                                If formattedAddress.IsValidZip Then
                                    am = UserSession.Maptitude.GetLocationByPostalCode(formattedAddress, False, 0)
                                Else
                                    mp = m.ParseAddress(wpoint)
                                    If mp Is Nothing Then
                                        InsertRouteMapMaptitude = "Unknown or Invalid Address (" & wpoint & ")"
                                        Exit Function
                                    Else
                                        am = UserSession.Maptitude.GetLocationByAddress(mp.StreetLine, mp.City, mp.State, mp.Zip, True, 1)
                                    End If
                                End If
                                arC.Add(am)
                            Else
                                If I3 = 1 Or I3 = 2 Or isCoordinate = True Then
                                    If isCoordinate = False Then
                                        mp = m.ParseAddress(wpoint)
                                        If mp Is Nothing Then
                                            InsertRouteMapMaptitude = "Unknown or Invalid Address (" & wpoint & ")"
                                            Exit Function
                                        Else
                                            am = UserSession.Maptitude.GetLocationByAddress(mp.StreetLine, mp.City, mp.State, mp.Zip, True, 1)
                                        End If
                                    Else
                                        am = UserSession.Maptitude.GetLocationByCoordinatesRev(lat, lon, False)
                                    End If
                                    arC.Add(am)
                                Else
                                    arC.Add(New Location("Address" & for_pntcnt & " is ambiguous or invalid"))
                                End If
                            End If
                            ' This sits inside the blank test, so empty cells in a range do
                            ' not add to the count.
                            for_pntcnt = for_pntcnt + 1
                        End If
                    Next
                End If
            Next

            ' At least two counted waypoints are needed before a route is requested, so one
            ' literal value plus one non-blank cell is enough.
            If for_pntcnt < 2 Then
                MsgBox("You must have at least two valid addresses.")
                Exit Function
            End If

            Dim init As String

            If iMPType = 0 Then
                init = "DISTANCE"
            Else
                init = "TIME"
            End If

            Dim rOptim As String = "nullify"
            Dim loopFlag As Boolean = False

            ' "First" and the loop flag are set only when RouteOptimizeMaptitude is 1. Otherwise
            ' rOptim stays "nullify" and loopFlag stays False whatever LoopMaptitude holds.
            If UDF.RouteOptimizeMaptitude = 1 Then

                rOptim = "First"

                If UDF.LoopMaptitude = 0 Then
                    loopFlag = False
                Else
                    loopFlag = True
                End If

            Else
                rOptim = "nullify"
            End If

            Dim stW As String = UDF.StartTimeMaptitude
            Dim enW As String = UDF.EndTimeMaptitude

            Dim flexibleWind As Integer = 0
            ' Maps the flexibility label to minutes, so "1/4 hour" becomes 15. A label not listed
            ' here leaves 0.
            Select Case UDF.FlexibilityMaptitude
                Case "None"
                    flexibleWind = 0
                Case "1 min"
                    flexibleWind = 1
                Case "5 mins"
                    flexibleWind = 5
                Case "10 mins"
                    flexibleWind = 10
                Case "1/4 hour"
                    flexibleWind = 15
                Case "1/2 hour"
                    flexibleWind = 30
                Case "1 hour"
                    flexibleWind = 60
                Case "2 hours"
                    flexibleWind = 120
            End Select

            Dim stopFor As Boolean = UDF.StopForMaptitude <> 0
            Dim stopSeconds As Integer = UDF.StopTimeMaptitude
            Dim fixedRateTall As Double = UDF.CostFixedRateMaptitude
            Dim cityMPGMaptitude As Double = UDF.CityMPGMaptitude
            Dim highwayMPGMaptitude As Double = UDF.HighwayMPGMaptitude
            Dim fuelEconomyUnitsTall As String

            ' Fuel types 1, 2 and 3 name the economy units, and any other value falls back to "US
            ' Gallons".
            Select Case UDF.FuelTypeMaptitude
                Case 1
                    fuelEconomyUnitsTall = "Liters"
                Case 2
                    fuelEconomyUnitsTall = "US Gallons"
                Case 3
                    fuelEconomyUnitsTall = "UK Gallons"
                Case Else
                    fuelEconomyUnitsTall = "US Gallons"
            End Select

            Dim fuelCostTall As Double = 0.0
            fuelCostTall = UDF.CostFuelMaptitude
            Dim includeStops As Boolean = False

            ' includeStops is true only when StopForMaptitude is exactly 1, whereas stopFor above
            ' is true for any nonzero value. includeStops is the one passed to GetRoute.
            If UDF.StopForMaptitude = 1 Then includeStops = True

            stopSeconds = UDF.StopTimeMaptitude

            Dim stopAfterMinutes As Integer

            Dim stopAfterStr As Double = UDF.CityMPGMaptitude

            Dim T1, T2 As Date

            T1 = Date.Today

            ' The stop-after setting is read as a time of day. Appending it to today's date and
            ' counting minutes from midnight turns it into a duration, so "02:30" gives 150.
            T2 = CDate(Date.Today & " " & UDF.StopAfterMaptitude)
            stopAfterMinutes = DateDiff(DateInterval.Minute, T1, T2)

            Dim checkAtTime As Boolean = False

            If UDF.WaitForMaptitude = 1 Then checkAtTime = True

            ' The wait setting uses the same midnight base, so "00:45" becomes 45 minutes.
            T2 = CDate(Date.Today & " " & UDF.StopWaitMaptitude)
            Dim at_time As Single = DateDiff(DateInterval.Minute, T1, T2)

            Dim costTP As Boolean = False
            If UDF.CostTypeMaptitude = 1 Then costTP = True

            Dim saveMap As Boolean = True
            Dim showSummary As Boolean = False

            ' showSummary is true only for Output 6, 7 or 8, while saveMap is always True.
            If Output = 6 Or Output = 7 Or Output = 8 Then showSummary = True

            ' Arguments are positional and must match GetRoute's parameter order one for one. The
            ' Location list keeps the waypoint order built above, and optimisation, when
            ' requested, is left to GetRoute.
            Dim rtePath As RoutePath = UserSession.Maptitude.GetRoute(arC, init, rOptim, loopFlag, stW,
                enW, flexibleWind, includeStops, stopSeconds, stopAfterMinutes,
                fuelCostTall, fuelEconomyUnitsTall, cityMPGMaptitude, highwayMPGMaptitude, checkAtTime,
                at_time, costTP, fixedRateTall, saveMap, showSummary)

            sw.Stop()

            Dim secondsElapsed As String = sw.Elapsed.Seconds.ToString

            ' A non-empty ErrorMessage from the route ends the function before any picture is
            ' added.
            If rtePath.ErrorMessage.Length Then
                MsgBox(rtePath.ErrorMessage)
                Exit Function
            End If

            ' Embeds the saved map file at the active cell's top-left corner, not as a link. Width
            ' and height of -1 keep the image's own size.
            Dim pic As Object = objExcel.ActiveSheet.Shapes.AddPicture(rtePath.MapFilePath, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)

            pic = Nothing

        Catch ex As Exception
            ' Any exception from the lookups, date conversions, routing or picture insert ends
            ' here with a message. The function then returns without a value.
            MsgBox("Error: " + Err.Description())
        End Try

    End Function

End Class

Public Class RegistryHelper

    ''' <summary>
    ''' Every helper below works under this single HKEY_CURRENT_USER subkey.
    ''' </summary>
    Private Const JALRARENStreamerKey As String = "SOFTWARE\JALRARENTechnologies\ZalvaRa\"

    ''' <summary>
    ''' Stores "1" only when ShowInstructionsAtStartup is missing, leaving an existing value alone.
    ''' It opens the key without creating it or catching errors, so the key must already exist, as
    ''' InitValues makes sure.
    ''' </summary>
    Public Shared Sub SetInstructions()

        Dim rk As RegistryKey

        rk = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, True)

        If rk.GetValue("ShowInstructionsAtStartup") Is Nothing Then

            rk.SetValue("ShowInstructionsAtStartup", "1", RegistryValueKind.String)

        End If

        rk.Close()

    End Sub

    ''' <summary>
    ''' Creates the key when missing, then seeds ShowInstructionsAtStartup and UseUndoAndRedoFeature
    ''' with "False" only where absent, so repeated calls keep existing choices. Any registry
    ''' exception turns into a False result.
    ''' </summary>
    Public Shared Function InitValues() As Boolean

        Dim ret As Boolean = True

        Try

            Dim rk As RegistryKey

            rk = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, True)

            If rk Is Nothing Then

                'JALRARENStreamer key isn't there create
                rk = Registry.CurrentUser.CreateSubKey(JALRARENStreamerKey, RegistryKeyPermissionCheck.ReadWriteSubTree)

            End If

            If rk.GetValue("ShowInstructionsAtStartup") Is Nothing Then
                rk.SetValue("ShowInstructionsAtStartup", "False", RegistryValueKind.String)
            End If

            If rk.GetValue("UseUndoAndRedoFeature") Is Nothing Then

                rk.SetValue("UseUndoAndRedoFeature", "False", RegistryValueKind.String)

            End If

            rk.Close()


        Catch ex As Exception
            ret = False
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Walks the Excel option keys for versions 9.0 through 15.0 under the current user and skips
    ''' any version whose key is absent. It returns False only when a registry call throws.
    ''' </summary>
    Public Shared Function UdfRegistration(ByVal applicationPath As String) As Boolean

        Dim ret As Boolean = True

        Try

            For i = 9 To 15

                Dim rkPath As String = "SOFTWARE\MICROSOFT\OFFICE\" & i & ".0\EXCEL\OPTIONS\"

                Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(rkPath, True)

                If Not rk Is Nothing Then

                    For j = 1 To 1000

                        Dim v As String = CStr(rk.GetValue("OPEN", ""))

                    Next

                End If

            Next


        Catch ex As Exception
            ret = False
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Creates the key if absent, then writes RegValue under the name RegKey. It returns False
    ''' instead of throwing when the registry call fails.
    ''' </summary>
    Public Shared Function SetValue(RegKey As String, RegValue As String) As Boolean

        Dim ret As Boolean = True

        Try

            Dim rk As RegistryKey
            rk = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, True)
            If rk Is Nothing Then
                rk = Registry.CurrentUser.CreateSubKey(JALRARENStreamerKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            rk.SetValue(RegKey, RegValue)
            rk.Close()

        Catch ex As Exception
            ret = False
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' A missing value yields an empty string, while any exception yields the literal "Error", so
    ''' callers must test for both.
    ''' </summary>
    Public Shared Function GetValue(RegKey As String) As String

        Dim ret As String = ""

        Try

            Dim rk As RegistryKey
            rk = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, True)
            If rk Is Nothing Then
                rk = Registry.CurrentUser.CreateSubKey(JALRARENStreamerKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            ret = CStr(rk.GetValue(RegKey, ""))
            rk.Close()

        Catch ex As Exception
            ret = "Error"
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Converts the stored text to the current culture's decimal mark. With "," as the mark, "1.5"
    ''' becomes "1,5", and otherwise "1,5" becomes "1.5". Every occurrence is swapped, including any
    ''' group separators, and a failure returns "Error" as in GetValue.
    ''' </summary>
    Public Shared Function GetValueIntl(RegKey As String) As String

        Dim ret As String = "" 'Ret value as an expression with intl decimal marks
        Dim decimalMark As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        Try

            Dim rk As RegistryKey
            rk = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, True)
            If rk Is Nothing Then
                rk = Registry.CurrentUser.CreateSubKey(JALRARENStreamerKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            ret = CStr(rk.GetValue(RegKey, "")) 'get stored value without decimal marks
            rk.Close()
            'create expression with intl decimal marks
            If decimalMark = "," Then
                ret = Replace(ret, ".", ",")
            Else
                ret = Replace(ret, ",", ".")
            End If

        Catch ex As Exception
            ret = "Error"
        End Try

        Return ret

    End Function

End Class
