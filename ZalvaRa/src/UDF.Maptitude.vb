' Keeps a set of route and trip options as shared properties backed by the registry, and exposes a
' worksheet lookup that returns one field of data for a ZIP code. Each option property loads
' lazily: a backing field holding -1 (or an empty string for text options) means not yet read. The
' first Get writes a default into the registry when the key is empty, then caches the stored
' value, and each Set updates the cache and the registry together. JALRARENZipCode filters
' requests by the license tier in DataProvided, answers basic fields from ZipCodeDataCache when it
' can, and otherwise calls GetZipCodeData, counting uncached lookups while unregistered.
Imports MapInfo.Addin.ZipStream

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Default is 3. The registry returns text that is converted implicitly to Integer on
    ''' assignment, so the stored value must be numeric; only WayPointListMaptitude checks this
    ''' before converting.
    ''' </summary>
    Public Shared Property FuelTypeMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_FueltypeMaptitude = -1) Then
                ' The default is written to the registry and then read back, so the cache is
                ' always filled from what the registry holds. After the first Get, reads no longer
                ' touch the registry while the field stays above -1.
                If (RegistryHelper.GetValue("FuelTypeMaptitude") = "") Then
                    RegistryHelper.SetValue("FuelTypeMaptitude", 3)
                End If
                _FueltypeMaptitude = RegistryHelper.GetValue("FuelTypeMaptitude")
            End If
            Return _FueltypeMaptitude
        End Get
        Set(ByVal value As Integer)
            ' The field is updated before the registry write, so the next Get returns the new
            ' value without a registry read. Assigning -1 puts the getter back into its unloaded
            ' state, and the next Get reads the registry again.
            _FueltypeMaptitude = value
            RegistryHelper.SetValue("FuelTypeMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy pattern with a default of 0; an existing registry value, even 0, is left
    ''' untouched.
    ''' </summary>
    Public Shared Property CostTypeMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_CostTypeMaptitude = -1) Then
                If (RegistryHelper.GetValue("CostTypeMaptitude") = "") Then
                    RegistryHelper.SetValue("CostTypeMaptitude", 0)
                End If
                _CostTypeMaptitude = RegistryHelper.GetValue("CostTypeMaptitude")
            End If
            Return _CostTypeMaptitude
        End Get
        Set(ByVal value As Integer)
            _CostTypeMaptitude = value
            RegistryHelper.SetValue("CostTypeMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy pattern with a default of 0.
    ''' </summary>
    Public Shared Property SummaryMapMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_SummaryMapMaptitude = -1) Then
                If (RegistryHelper.GetValue("SummaryMapMaptitude") = "") Then
                    RegistryHelper.SetValue("SummaryMapMaptitude", 0)
                End If
                _SummaryMapMaptitude = RegistryHelper.GetValue("SummaryMapMaptitude")
            End If
            Return _SummaryMapMaptitude
        End Get
        Set(ByVal value As Integer)
            _SummaryMapMaptitude = value
            RegistryHelper.SetValue("SummaryMapMaptitude", value)
        End Set
    End Property
    Public Shared Property WayPointListMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_WayPointListMaptitude = -1) Then
                ' This option also replaces any non-numeric stored text with 1. Without that, a
                ' value such as "abc" would fail the implicit Integer conversion on the next line,
                ' not just fall back to a default.
                If (RegistryHelper.GetValue("WayPointListMaptitude") = "" Or IsNumeric(RegistryHelper.GetValue("WayPointListMaptitude")) = False) Then
                    RegistryHelper.SetValue("WayPointListMaptitude", 1)
                End If
                _WayPointListMaptitude = RegistryHelper.GetValue("WayPointListMaptitude")
            End If
            Return _WayPointListMaptitude
        End Get
        Set(ByVal value As Integer)
            _WayPointListMaptitude = value
            RegistryHelper.SetValue("WayPointListMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy pattern with a default of 0.
    ''' </summary>
    Public Shared Property DirArrayMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_DirArrayMaptitude = -1) Then
                If (RegistryHelper.GetValue("DirArrayMaptitude") = "") Then
                    RegistryHelper.SetValue("DirArrayMaptitude", 0)
                End If
                _DirArrayMaptitude = RegistryHelper.GetValue("DirArrayMaptitude")
            End If
            Return _DirArrayMaptitude
        End Get
        Set(ByVal value As Integer)
            _DirArrayMaptitude = value
            RegistryHelper.SetValue("DirArrayMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy pattern, but the default is 1 rather than 0.
    ''' </summary>
    Public Shared Property MaptitudeSet() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_MaptitudeSet = -1) Then
                If (RegistryHelper.GetValue("MaptitudeSet") = "") Then
                    RegistryHelper.SetValue("MaptitudeSet", 1)
                End If
                _MaptitudeSet = RegistryHelper.GetValue("MaptitudeSet")
            End If
            Return _MaptitudeSet
        End Get
        Set(ByVal value As Integer)
            _MaptitudeSet = value
            RegistryHelper.SetValue("MaptitudeSet", value)
        End Set
    End Property
    ''' <summary>
    ''' Text options use an empty string as their unloaded marker instead of -1. Setting this
    ''' property to "" therefore stores "" and clears the cache, so the next Get writes "9:00:00 AM"
    ''' back into the registry and returns it.
    ''' </summary>
    Public Shared Property StartTimeMaptitude() As String     'Added for Maptitude On 08-13-2014
        Get
            If (_StartTimeMaptitude = "") Then
                If (RegistryHelper.GetValue("StartTimeMaptitude") = "") Then
                    RegistryHelper.SetValue("StartTimeMaptitude", "9:00:00 AM")
                End If
                _StartTimeMaptitude = RegistryHelper.GetValue("StartTimeMaptitude")
            End If
            Return _StartTimeMaptitude
        End Get
        Set(ByVal value As String)
            _StartTimeMaptitude = value
            RegistryHelper.SetValue("StartTimeMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same text pattern; an empty value is restored to "5:00:00 PM" on the next read.
    ''' </summary>
    Public Shared Property EndTimeMaptitude() As String     'Added for Maptitude On 08-13-2014
        Get
            If (_EndTimeMaptitude = "") Then
                If (RegistryHelper.GetValue("EndTimeMaptitude") = "") Then
                    RegistryHelper.SetValue("EndTimeMaptitude", "5:00:00 PM")
                End If
                _EndTimeMaptitude = RegistryHelper.GetValue("EndTimeMaptitude")
            End If
            Return _EndTimeMaptitude
        End Get
        Set(ByVal value As String)
            _EndTimeMaptitude = value
            RegistryHelper.SetValue("EndTimeMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same text pattern with the default "1/4 hour"; the value is kept as text and is not parsed
    ''' here.
    ''' </summary>
    Public Shared Property FlexibilityMaptitude() As String 'Added for Maptitude On 08-13-2014
        Get
            If (_FlexibilityMaptitude = "") Then
                If (RegistryHelper.GetValue("FlexibilityMaptitude") = "") Then
                    RegistryHelper.SetValue("FlexibilityMaptitude", "1/4 hour")
                End If
                _FlexibilityMaptitude = RegistryHelper.GetValue("FlexibilityMaptitude")
            End If
            Return _FlexibilityMaptitude
        End Get
        Set(ByVal value As String)
            _FlexibilityMaptitude = value
            RegistryHelper.SetValue("FlexibilityMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy Integer pattern with a default of 0.
    ''' </summary>
    Public Shared Property StopForMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_StopForMaptitude = -1) Then
                If (RegistryHelper.GetValue("StopForMaptitude") = "") Then
                    RegistryHelper.SetValue("StopForMaptitude", 0)
                End If
                _StopForMaptitude = RegistryHelper.GetValue("StopForMaptitude")
            End If
            Return _StopForMaptitude
        End Get
        Set(ByVal value As Integer)
            _StopForMaptitude = value
            RegistryHelper.SetValue("StopForMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy Integer pattern; when the key is empty, 15 is written and then returned.
    ''' </summary>
    Public Shared Property StopTimeMaptitude() As Integer    'Added for Maptitude On 07-31-2014
        Get
            If (_StopTimeMaptitude = -1) Then
                If (RegistryHelper.GetValue("StopTimeMaptitude") = "") Then
                    RegistryHelper.SetValue("StopTimeMaptitude", 15)
                End If
                _StopTimeMaptitude = RegistryHelper.GetValue("StopTimeMaptitude")
            End If
            Return _StopTimeMaptitude
        End Get
        Set(ByVal value As Integer)
            _StopTimeMaptitude = value
            RegistryHelper.SetValue("StopTimeMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same text pattern with the default "4:00 AM", which has no seconds, unlike the other time
    ''' defaults here.
    ''' </summary>
    Public Shared Property StopAfterMaptitude() As String     'Added for Maptitude On 08-13-2014
        Get
            If (_StopAfterMaptitude = "") Then
                If (RegistryHelper.GetValue("StopAfterMaptitude") = "") Then
                    RegistryHelper.SetValue("StopAfterMaptitude", "4:00 AM")
                End If
                _StopAfterMaptitude = RegistryHelper.GetValue("StopAfterMaptitude")
            End If
            Return _StopAfterMaptitude
        End Get
        Set(ByVal value As String)
            _StopAfterMaptitude = value
            RegistryHelper.SetValue("StopAfterMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same text pattern with the default "12:15:00 AM", kept as text rather than converted to a
    ''' time.
    ''' </summary>
    Public Shared Property StopWaitMaptitude() As String     'Added for Maptitude On 08-13-2014
        Get
            If (_StopWaitMaptitude = "") Then
                If (RegistryHelper.GetValue("StopWaitMaptitude") = "") Then
                    RegistryHelper.SetValue("StopWaitMaptitude", "12:15:00 AM")
                End If
                _StopWaitMaptitude = RegistryHelper.GetValue("StopWaitMaptitude")
            End If
            Return _StopWaitMaptitude
        End Get
        Set(ByVal value As String)
            _StopWaitMaptitude = value
            RegistryHelper.SetValue("StopWaitMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy Integer pattern with a default of 0.
    ''' </summary>
    Public Shared Property WaitForMaptitude() As Integer    'Added for Maptitude On 08-13-2014
        Get
            If (_WaitForMaptitude = -1) Then
                If (RegistryHelper.GetValue("WaitForMaptitude") = "") Then
                    RegistryHelper.SetValue("WaitForMaptitude", 0)
                End If
                _WaitForMaptitude = RegistryHelper.GetValue("WaitForMaptitude")
            End If
            Return _WaitForMaptitude
        End Get
        Set(ByVal value As Integer)
            _WaitForMaptitude = value
            RegistryHelper.SetValue("WaitForMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Same lazy Integer pattern with a default of 0.
    ''' </summary>
    Public Shared Property FuelWarnMaptitude() As Integer    'Added for Maptitude On 08-13-2014
        Get
            If (_FuelWarnMaptitude = -1) Then
                If (RegistryHelper.GetValue("FuelWarnMaptitude") = "") Then
                    RegistryHelper.SetValue("FuelWarnMaptitude", 0)
                End If
                _FuelWarnMaptitude = RegistryHelper.GetValue("FuelWarnMaptitude")
            End If
            Return _FuelWarnMaptitude
        End Get
        Set(ByVal value As Integer)
            _FuelWarnMaptitude = value
            RegistryHelper.SetValue("FuelWarnMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other options, the getter returns the shared field directly and never reads the
    ''' registry; only the setter writes the key.
    ''' </summary>
    Public Shared Property HasMaptitude() As Boolean
        Get
            Return _HasMaptitude
        End Get
        Set(ByVal value As Boolean)
            _HasMaptitude = value
            RegistryHelper.SetValue("HasMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Returns one named field for a ZIP code, or a message string when the license tier, demo
    ''' limit or an exception stops the lookup.
    ''' </summary>
    Public Function JALRARENZipCode(ByVal ZipCodeIn As Object, ByVal FieldName As String) As Object

        Dim ZipCodeInfo As Object = ""
        Dim uniqueZip As String = ""
        Dim Temp As Object = "Unknown Request Error"
        Dim ZipData As Object

        Try
            ' Every demo-zip comparison below uses this RangeCheck result; FormatZip is applied
            ' only later, just before the cache lookup.
            Dim ZipCode As String = Common.RangeCheck(ZipCodeIn)
            ' Upper-casing makes field names case-insensitive, so "latitude" and "Latitude" both
            ' match "LATITUDE" in every Select below.
            FieldName = UCase(FieldName)

            ' In Visual Basic, a string compared with = Nothing is also true when it is empty.
            ' SetLicense therefore runs for both an unset and an empty tier, and the next check
            ' returns the trial message if the tier is still empty afterwards.
            If DataProvided = Nothing Then
                SetLicense()
            End If

            If DataProvided = "Trial Period Has Ended" Or DataProvided = "" Then
                Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            End If

            ' In the demo tier, the four listed ZIP codes get every field, and other ZIP codes get
            ' only the nine basic fields. For example, ZIP "10001" with field "population" returns
            ' "Not Available in Demo", while "90210" with the same field carries on to the lookup.
            ' An empty Case branch lets allowed fields fall through.
            If DataProvided = "Premium ZipCode Demo" And ZipCode <> "90210" And ZipCode <> "90272" And ZipCode <> "78746" And ZipCode <> "06830" Then
                Select Case FieldName
                    Case "CITY", "CITYALIASNAME", "COUNTYNAME", "LATITUDE", "LONGITUDE", "REGION", "STATE", "STATEFULLNAME", "ZIPCODE"
                    Case Else
                        Return "Not Available in Demo"
                End Select
            End If
            ' The basic tier allows the same nine fields for every ZIP code and returns "N/A" for
            ' anything else.
            If DataProvided = "Basic ZipCode Data" Then
                Select Case FieldName
                    Case "CITY", "CITYALIASNAME", "COUNTYNAME", "LATITUDE", "LONGITUDE", "REGION", "STATE", "STATEFULLNAME", "ZIPCODE"
                    Case Else
                        Return "N/A"
                End Select
            End If
            ' This tier adds POPULATION and POPULATIONESTIMATE to the nine basic fields.
            If DataProvided = "Premium Data Population" Then
                Select Case FieldName
                    Case "CITY", "CITYALIASNAME", "COUNTYNAME", "LATITUDE", "LONGITUDE", "REGION", "STATE", "STATEFULLNAME", "ZIPCODE", "POPULATION", "POPULATIONESTIMATE"
                    Case Else
                        Return "N/A"
                End Select
            End If
            Dim db As String = UserSession.FeedDataTableName
            ZipCode = Common.FormatZip(ZipCode)

            ' A cache hit is used only when its UniqueZip is non-empty. Otherwise uniqueZip stays
            ' "", its Length of 0 is treated as False, and the request goes to GetZipCodeData.
            If (ZipCodeDataCache.Contains(ZipCode)) Then
                ZipCodeInfo = ZipCodeDataCache(ZipCode)
                uniqueZip = ZipCodeInfo.UniqueZip
            End If
            If Not IsRegistered Then 'fastest way to get JALRARENZipCode
                ' Only these nine fields are served from the cache; any other field, such as
                ' POPULATION, falls out of the Select even on a cache hit.
                If uniqueZip.Length Then
                    Select Case FieldName
                        Case "ZIPCODE" : Return ZipCodeInfo.UniqueZip
                        Case "LATITUDE" : Return ZipCodeInfo.Latitude
                        Case "LONGITUDE" : Return ZipCodeInfo.Longitude
                        Case "CITY" : Return ZipCodeInfo.City
                        Case "CITYALIASNAME" : Return ZipCodeInfo.CityAliasName
                        Case "STATE" : Return ZipCodeInfo.State
                        Case "STATEFULLNAME" : Return ZipCodeInfo.StateFullName
                        Case "COUNTYNAME" : Return ZipCodeInfo.CountyName
                        Case "REGION" : Return ZipCodeInfo.Region
                    End Select
                End If
                ' The counter rises only for requests not answered from the cache. With
                ' ZipCodeDemoLimit at 100, the 101st such request returns the limit message, but
                ' cached basic fields keep being answered.
                ZipCode_cnt += 1
                If ZipCode_cnt > ZipCodeDemoLimit Then
                    Return String.Format("Demo Limited to {0} ZipCode Calculations. No Limit in Registered Version.", ZipCodeDemoLimit)
                End If
                ' ZipData is passed in without being assigned here; GetZipCodeData receives it
                ' along with the database name and formatted ZIP code.
                Temp = GetZipCodeData(FieldName, db, ZipCode, ZipData)
            Else
                ' Registered users follow the same cache-first path, with no counter and no limit.
                If uniqueZip.Length Then
                    Select Case FieldName
                        Case "ZIPCODE" : Return ZipCodeInfo.UniqueZip
                        Case "LATITUDE" : Return ZipCodeInfo.Latitude
                        Case "LONGITUDE" : Return ZipCodeInfo.Longitude
                        Case "CITY" : Return ZipCodeInfo.City
                        Case "CITYALIASNAME" : Return ZipCodeInfo.CityAliasName
                        Case "STATE" : Return ZipCodeInfo.State
                        Case "STATEFULLNAME" : Return ZipCodeInfo.StateFullName
                        Case "COUNTYNAME" : Return ZipCodeInfo.CountyName
                        Case "REGION" : Return ZipCodeInfo.Region
                    End Select
                End If
                Temp = GetZipCodeData(FieldName, db, ZipCode, ZipData)
            End If
        Catch ex As Exception
            ' Any exception, including late-bound member access on the cached entry, comes back as
            ' cell text prefixed with "Field Name Not Found -" instead of an error.
            Return "Field Name Not Found -" & ex.Message
        End Try
        Return Temp
    End Function
End Class
