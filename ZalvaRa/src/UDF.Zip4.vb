Imports JALRAREN.Data.Entities.ZipStream.JALRARENGeoData

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    Private Shared Zip4_cnt As Long

#Region "JALRARENZip4"
    ''' <summary>
    ''' Excel cell function that verifies an address with the JALRARENGeoData service and returns
    ''' one field of the verified address. DataType is the index in the Zip4 dialog's list: 0
    ''' addressIn, 1 cityStateZipIn, 2 addressOut, 3 streetAddressOut, 4 cityStateZipOut, 5
    ''' fullAddressOut, 6 city, 7 state, 8 zipcode, 9 zip4, 10 addressType, 11 county, 12 countyFIPs,
    ''' 13 stateFIPs, 14 timeZone, 15 dpbc, 16 congressionalDistrict, 17 nineDigitZipcode, 18
    ''' boxTypes, 19 boxType, 20 boxNumber, 21 preferredCity, 22 preferredState. With only AddressIn
    ''' the address is one line (=JALRARENZip4(5,"1 Main St, Town, ST 12345")); otherwise it is
    ''' street, city, state and zip. Failures are returned as text.
    ''' </summary>
    Public Function JALRARENZip4(ByVal DataType As Integer, Optional ByVal AddressIn As Object = "",
                                 Optional ByVal CityIn As Object = "", Optional ByVal StateIn As Object = "",
                                 Optional ByVal ZipCodeIn As Object = "") As Object

        If DataProvided = Nothing Then SetLicense()

        Dim strAddress As String = Trim(Common.RangeCheck(AddressIn))
        Dim strCity As String = Trim(Common.RangeCheck(CityIn))
        Dim strState As String = Trim(Common.RangeCheck(StateIn))
        Dim strZip As String = Trim(Common.RangeCheck(ZipCodeIn))

        If DataProvided = "Trial Period Has Ended" Then
            Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
        End If

        If JALRARENGeoDataKey = "" Then
            Return "You must have a JALRARENGeoData API key.  Enter this in ""JALRARENGeoData Key""."
        End If

        ' The flags are set from earlier answers and cleared by the JALRARENGeoData settings page,
        ' so a refused key is not sent again in every cell.
        If JALRARENGeoDataKeyDenied Then Return "Access Key Denied"
        If JALRARENGeoDataKeyInactive Then Return "Access Key Inactive"
        If JALRARENGeoDataKeyLimitReached Then Return "Token Limit Reached"

        If strAddress = "" And strCity = "" And strState = "" And strZip = "" Then
            Return "Address Required"
        End If

        If IsRegistered = False Then
            Zip4_cnt = Zip4_cnt + 1
            If Zip4_cnt > UniversalDemoLimit Then
                Return String.Format("Demo Limited to {0} Address Checks. No Limit in Registered Version.", UniversalDemoLimit)
            End If
        End If

        Dim resp As Response

        Try
            If strCity = "" And strState = "" And strZip = "" Then
                resp = UserSession.JALRARENGeoData.GeoVerifySingle(strAddress)
            Else
                Dim lastLine As String = Trim(strState & " " & strZip)
                If strCity <> "" And lastLine <> "" Then lastLine = ", " & lastLine
                resp = UserSession.JALRARENGeoData.GeoVerify(strAddress, strCity & lastLine)
            End If
        Catch ex As Exception
            Return "Unable to contact the JALRARENGeoData service.  Check your internet connection."
        End Try

        If resp Is Nothing Then Return "Address Not Found"

        If UCase(resp.Status) <> "SUCCESS" Then
            If resp.Message = "Access Key Denied" Then JALRARENGeoDataKeyDenied = True
            If InStr(1, resp.Message, "Inactive", CompareMethod.Text) > 0 Then JALRARENGeoDataKeyInactive = True
            If resp.Usage IsNot Nothing AndAlso resp.Usage.Remaining <= 0 Then JALRARENGeoDataKeyLimitReached = True
            Return resp.Message
        End If

        Dim results As IEnumerable(Of AddressVerification) = TryCast(resp.Results, IEnumerable(Of AddressVerification))
        If results Is Nothing OrElse Not results.Any() Then
            If resp.Message <> "" Then Return resp.Message
            Return "Address Not Found"
        End If

        Dim av As AddressVerification = results.First()

        Dim value As String
        Select Case DataType
            Case 0 : value = av.AddressIn
            Case 1 : value = av.CityStateZipIn
            Case 2 : value = av.AddressOut
            Case 3 : value = av.StreetAddressOut
            Case 4 : value = av.CityStateZipOut
            Case 5 : value = av.FullAddressOut
            Case 6 : value = av.City
            Case 7 : value = av.State
            Case 8 : value = av.Zipcode
            Case 9 : value = av.Zip4
            Case 10 : value = av.AddressType
            Case 11 : value = av.County
            Case 12 : value = av.CountyFIPs
            Case 13 : value = av.StateFIPs
            Case 14 : value = av.TimeZone
            Case 15 : value = av.Dpbc
            Case 16 : value = av.CongressionalDistrict
            Case 17 : value = av.NineDigitZipcode
            Case 18 : value = av.BoxTypes
            Case 19 : value = av.BoxType
            Case 20 : value = av.BoxNumber
            Case 21 : value = av.PreferredCity
            Case 22 : value = av.PreferredState
            Case Else : Return "Invalid Type"
        End Select

        ' A field the service leaves out shows as an empty cell.
        Return If(value, "")

    End Function
#End Region

End Class
