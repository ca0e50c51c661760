' Provides two Excel worksheet functions on the add-in module: one forwards a route request to
' JALRARENRouteBing, the other geocodes through the Maptitude object held on UserSession.
' JALRARENLocateMaptitude runs in a fixed order. It first prepares the shared licence and
' Maptitude state (DataProvided, MaptitudeChecked, UserSession), then applies the gates and the
' demo counter, then sorts the input into an address or coordinate lookup, and finally returns one
' field chosen by DataType. Almost every failure comes back as cell text rather than as an
' exception, so a formula shows a message instead of an error value.
Imports AddinExpress.MSO
Imports Microsoft.Office.Core
Imports Microsoft.Office
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Globalization
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Common


Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule
    ''' <summary>
    ''' Wraps the single WPoints argument in a one-element array and converts it with
    ''' Common.ConvertStringArrayToObjectArray before forwarding. Only InvalidCastException is
    ''' turned into message text; any other exception goes to the caller unchanged.
    ''' </summary>
    Public Function JALRARENRouteBingWrapper(oType As Int32, Output As Int32, tType As Int32, WPoints As Object) As Object
        Try
            Dim ws() As Object = Common.ConvertStringArrayToObjectArray(New Object(0) {WPoints})
            Return JALRARENRouteBing(oType, Output, tType, ws)
        Catch ex As System.InvalidCastException
            Return "Unexpected Erro Connecting to ZalvaRa"
        End Try
    End Function
    ''' <summary>
    ''' DataType selects the value returned: 0 full address, 1 latitude, 2 longitude, 3
    ''' "latitude|longitude", 4 street, 5 city, 6 state, 7 zip, 8 county, 9 country, 10 confidence.
    ''' The optional arguments may be cell ranges or plain values, and Ambiguous is passed through
    ''' unchanged to every address lookup.
    ''' </summary>
    Public Function JALRARENLocateMaptitude( _
        ByVal DataType As Integer, _
                Optional AddressIn As Object = "", _
                Optional CityIn As Object = "", _
                Optional StateIn As Object = "", _
                Optional ZipCodeIn As Object = "", _
                Optional CountryIn As Object = "", _
                Optional Ambiguous As Integer = 0) As Object


        ' Licence setup runs while DataProvided holds no value yet; its result is tested against
        ' the trial-ended text further down.
        If DataProvided = Nothing Then
            SetLicense()
        End If
        ' Maptitude detection runs until MaptitudeChecked is set, so the UserSession.Maptitude
        ' checks below see a populated session.
        If Not MaptitudeChecked Then
            SetMaptitude()
        End If
        
        ' These gates must stay in this order. The Nothing test has to come before HasUSData,
        ' which dereferences UserSession.Maptitude. The first check that fails decides the message
        ' returned.
        If UserSession.Maptitude Is Nothing Then
            Return "Maptitude wasn't found on your system.  Please check that it has been properly installed."
        End If
        If UserSession.MaptitudeDemoExpired Then
            Return "Your Maptitude Demo has expired."
        End If
        If Not UserSession.HasMaptitude Then
            Return "Your account is not entitled to this feature."
        End If
        If Not UserSession.Maptitude.HasUSData Then
            Return "Only US data is currently supported for Maptitude features."
        End If
        ' Each optional argument is reduced to a string, so the empty-string defaults and blank
        ' cells are both handled as "".
        Dim _address As String = Common.RangeCheck(AddressIn)
        Dim _city As String = Common.RangeCheck(CityIn)
        Dim _state As String = Common.RangeCheck(StateIn)
        Dim _zip As String = Common.RangeCheck(ZipCodeIn)
        Dim _country As String = Common.RangeCheck(CountryIn)
        ' The user's decimal separator is captured so that latitude and longitude text returned
        ' later can be rewritten to match it.
        Dim decSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim licen As New Licensing
        Dim lclsRandom As New Random
        ' Set only for DataType 1, 2, 3 and 10, and passed to every lookup call below.
        Dim blnEncoded As Boolean = False

        If DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        Else
            ' The counter grows on every unregistered or demo call before it is compared with the
            ' limit, so calls past the limit keep counting. With a limit of 5, the fifth call
            ' still runs and the sixth and every later one in the session return the message.
            If Not IsRegistered Or UserSession.IsMaptitudeDemo Then
                Maptitude_cnt += 1
                If Maptitude_cnt > UniversalDemoLimit Then
                    Return String.Format("Demo Limited to {0} Maptitude Requests per Excel session.", UniversalDemoLimit)
                End If
            End If

            If DataType = 1 Or DataType = 2 Or DataType = 3 Or DataType = 10 Then
                blnEncoded = True
            End If

            Try
                Dim _type As Integer
                Dim x, y As Object

              
                ' A non-empty address shorter than five characters, such as "1234", goes through
                ' Common.FormatZip before the input is classified.
                If Len(_address) < 5 And _address <> "" Then _address = Common.FormatZip(_address)
                ' Coordinates are recognised in two layouts: one cell holding "x|y", or numeric
                ' address and city cells with state and zip blank. Both layouts are split at the
                ' first "|". _type 1 means reverse geocode, 0 means single-cell address text and 2
                ' means multi-cell address. DataType 11 to 13 turns a coordinate input into _type
                ' 3.
                If (_city = "" And _state = "" And _zip = "") Or (IsNumeric(_address) And IsNumeric(_city) And _state = "" And _zip = "") Then
                    If _city <> "" Then
                        ' The two numeric cells are joined with "|" so they go through the same
                        ' split as the single-cell form. For example, "40.7" and "-74.0" become
                        ' "40.7 | -74.0", which gives x = "40.7" and y = "-74.0".
                        Dim address2 As String = _address & " | " & _city
                        Dim pos As Integer = InStr(1, address2, "|")
                        If pos > 0 Then
                            x = Trim(Left(address2, pos - 1))
                            y = Trim(Right(address2, Len(address2) - pos))
                            If IsNumeric(x) And IsNumeric(y) Then
                                x = CDbl(x)
                                y = CDbl(y)
                                _type = 1
                                If DataType = 11 Or DataType = 12 Or DataType = 13 Then _type = 3
                            Else
                                _type = 0
                            End If
                        End If
                    Else
                        ' Without a city, the address itself must contain "|" to count as
                        ' coordinates. Text without it, such as a street line, falls to _type 0.
                        Dim pos As Integer = InStr(1, _address, "|")
                        If pos > 0 Then
                            x = Trim(Left(_address, pos - 1))
                            y = Trim(Right(_address, Len(_address) - pos))
                            If IsNumeric(x) And IsNumeric(y) Then
                                x = CDbl(x)
                                y = CDbl(y)
                                _type = 1
                                If DataType = 11 Or DataType = 12 Or DataType = 13 Then _type = 3
                            Else
                                _type = 0
                            End If
                        Else
                            _type = 0
                        End If
                    End If
                Else
                    _type = 2
                    If _city = "" And _state = "" And _zip = "" Then _type = 0
                End If

                ' Starts as a fresh Location, and _type 3 leaves it unchanged, so the ErrorMessage
                ' reads below always have an instance to use.
                Dim locationMaptitude As New JALRAREN.Data.Entities.ZipStream.Maptitude.Location()
                ' The timings are only written to debug output and have no effect on the result.
                Dim s As New Stopwatch
                Select Case _type
                    Case 0
                        'Single cell address contents
                        If _city = "" And _state = "" And _zip = "" And IsNumeric(_address) Then
                            'We have just a zip code in the address
                            s.Start()
                            ' A bare number in the address cell is treated as a zip code and
                            ' passed only in the zip position.
                            locationMaptitude = UserSession.Maptitude.GetLocationByAddress("", "", "", _address, blnEncoded, Ambiguous)
                            s.Stop()
                            System.Diagnostics.Debug.Write(s.ElapsedMilliseconds)
                            s.Reset()

                        Else
                            ' Free text in one cell is split into street, city, state and zip by
                            ' AddressParser. If the parser returns Nothing, the raw fields are
                            ' sent instead.
                            Dim addressParser As New AddressParser.AddressParser
                            Dim address As AddressParser.AddressParseResult = addressParser.ParseAddress(_address)
                            s.Start()
                            If Not address Is Nothing Then
                                locationMaptitude = UserSession.Maptitude.GetLocationByAddress(address.StreetLine, address.City, address.State, address.Zip, blnEncoded, Ambiguous)
                            Else
                                locationMaptitude = UserSession.Maptitude.GetLocationByAddress(_address, _city, _state, _zip, blnEncoded, Ambiguous)
                            End If
                            s.Stop()
                            System.Diagnostics.Debug.Write(s.Elapsed.TotalSeconds)
                            s.Reset()
                        End If
                    Case 1
                        'New Reverse Geocode Function used
                        x = Replace(x, ",", ".")
                        y = Replace(y, ",", ".")
                        locationMaptitude = UserSession.Maptitude.GetLocationByCoordinatesRev(Double.Parse(CStr(x), CultureInfo.InvariantCulture), Double.Parse(CStr(y), CultureInfo.InvariantCulture), blnEncoded)
                    ' Separate cells are passed exactly as entered, with no parsing.
                    Case 2
                        'Multiple cell address content
                        locationMaptitude = UserSession.Maptitude.GetLocationByAddress(_address, _city, _state, _zip, blnEncoded, Ambiguous)
                    Case 3
                End Select

                ' Every output case handles errors the same way. An ErrorMessage whose first eight
                ' characters are "Location" is returned as it is, and any other error is replaced
                ' by a message specific to that field. Error paths leave with Return, while
                ' successful values are assigned to the function name and carry on to DoEvents.
                Select Case DataType
                    Case 0
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "Best Match Not Found"
                            End If
                        Else
                            Try
                                ' Builds "street, city, state zip", for example "1 Main St,
                                ' Springfield, IL 62701", with the zip passed through
                                ' Common.FormatZip as in case 7.
                                JALRARENLocateMaptitude = locationMaptitude.StreetDetails & ", " & _
                                       locationMaptitude.City & ", " & _
                                       locationMaptitude.State & " " & _
                                       Common.FormatZip(locationMaptitude.Zipcode)
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "Address Not Found"
                            End Try
                        End If
                    Case 1
                        Try
                            If locationMaptitude.ErrorMessage <> "" Then
                                If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                    Return locationMaptitude.ErrorMessage
                                Else
                                    Return "Latitude Not Found"
                                End If
                            Else
                                Dim vRes As Object = locationMaptitude.Latitude
                                ' In a comma-decimal locale, 40.7128 becomes the text "40,7128".
                                ' Otherwise the latitude is returned unchanged.
                                If decSeparator = "," Then
                                    vRes = Replace(vRes, ".", ",")
                                End If
                                JALRARENLocateMaptitude = vRes
                            End If
                        Catch ex As Exception
                            JALRARENLocateMaptitude = "Latitude Not Found"
                        End Try
                    Case 2
                        Try
                            If locationMaptitude.ErrorMessage <> "" Then
                                If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                    Return locationMaptitude.ErrorMessage
                                Else
                                    Return "Longitude Not Found"
                                End If
                            Else
                                Dim vRes As Object = locationMaptitude.Longitude
                                If decSeparator = "," Then
                                    vRes = Replace(vRes, ".", ",")
                                End If
                                JALRARENLocateMaptitude = vRes
                            End If
                        Catch ex As Exception
                            JALRARENLocateMaptitude = "Longitude Not Found"
                        End Try
                    Case 3
                        Try
                            If locationMaptitude.ErrorMessage <> "" Then
                                If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                    Return locationMaptitude.ErrorMessage
                                Else
                                    Return "Coordinates Not Found"
                                End If
                            Else
                                ' Joined with "|", the same separator this function accepts as
                                ' coordinate input. In a comma-decimal locale "40.7|-74.0" becomes
                                ' "40,7|-74,0", and the pipe keeps the two numbers distinct.
                                Dim vRes As Object = locationMaptitude.Latitude & "|" & locationMaptitude.Longitude
                                If decSeparator = "," Then
                                    vRes = Replace(vRes, ".", ",")
                                End If
                                JALRARENLocateMaptitude = vRes
                            End If
                        Catch ex As Exception
                            JALRARENLocateMaptitude = "Coordinates Not Found"
                        End Try
                    Case 4
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "Street Details Not Found"
                            End If
                        Else
                            Try
                                JALRARENLocateMaptitude = locationMaptitude.StreetDetails
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "Street Details Not Found"
                            End Try
                        End If
                    Case 5
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "City Not Found"
                            End If
                        Else
                            Try
                                JALRARENLocateMaptitude = locationMaptitude.City
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "City Not Found"
                            End Try
                        End If
                    Case 6
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "State (Region) Not Found"
                            End If
                        Else
                            Try
                                JALRARENLocateMaptitude = locationMaptitude.State
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "State (Region) Not Found"
                            End Try
                        End If
                    Case 7
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "Zip (Postal Code) Not Found"
                            End If
                        Else
                            Try
                                ' The zip is formatted with Common.FormatZip, as in the
                                ' full-address case.
                                JALRARENLocateMaptitude = Common.FormatZip(locationMaptitude.Zipcode)
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "Zip (Postal Code) Not Found"
                            End Try
                        End If
                    Case 8
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "County Not Found"
                            End If
                        Else
                            Try
                                JALRARENLocateMaptitude = locationMaptitude.County
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "County Not Found"
                            End Try
                        End If
                    Case 9
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "Country Not Found"
                            End If
                        Else
                            Try
                                JALRARENLocateMaptitude = locationMaptitude.Country
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "Country Not Found"
                            End Try
                        End If
                    Case 10
                        If locationMaptitude.ErrorMessage <> "" Then
                            If Left(locationMaptitude.ErrorMessage, 8) = "Location" Then
                                Return locationMaptitude.ErrorMessage
                            Else
                                Return "Confidence Not Available"
                            End If
                        Else
                            Try
                                JALRARENLocateMaptitude = locationMaptitude.Confidence
                            Catch ex As Exception
                                JALRARENLocateMaptitude = "Confidence Not Available"
                            End Try
                        End If
                End Select

                ' Lets Excel process pending window messages before the assigned result is
                ' returned. Paths that used Return skip this call.
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                ' Any other exception's message is returned to the cell. Exceptions raised before
                ' the Try reach Excel as they are.
                If ex.Message.Contains("???") Then
                    Return "Maptitude is not running. Please Check."
                End If
                Return ex.Message
            End Try
        End If
    End Function

End Class 'UDF
