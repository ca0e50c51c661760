Imports System.Text
Imports AddinExpress.MSO
Imports Newtonsoft.Json
Imports JALRAREN.Common.Extensions
Imports JALRAREN.Data.Entities
Imports JALRAREN.ZipStream.Utilities
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports microsoft.mapping.interfaces
Imports Microsoft.Office.Core
Imports JALRAREN.ZipStream.UserState
Imports JALRAREN.ZipStream.Interfaces
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel.XlFileFormat

Partial Public Class UDF
    Inherits ADXExcelAddinModule

#Region "Global Properties"

    ''' <summary>
    ''' Pattern shared by every saved property. The first get writes a default when the registry
    ''' value is empty, then reads the value back, so the cache holds what the registry holds. A set
    ''' updates the cache before the registry, so if the registry write fails, the new value stays
    ''' cached for this process.
    ''' </summary>
    Public Shared Property BingAvoidmTolls As Integer
        Get
            ' UDF's properties are Shared, so a single cached copy serves every caller in the
            ' process. The registry is touched only while the field holds -1. Once a value has
            ' been loaded or set, later gets return the field without any registry read.
            If _BingAvoidmTolls = -1 Then
                ' The default is written to the registry, not only returned, so the stored value
                ' exists after the first read.
                If RegistryHelper.GetValue("BingAvoidmTolls") = "" Then RegistryHelper.SetValue("BingAvoidmTolls", 0)
                ' The value is read back rather than assigned 0 directly, so a value already
                ' stored in the registry wins over the default. The text is converted to Integer
                ' on assignment, so a stored "1" loads as 1.
                _BingAvoidmTolls = RegistryHelper.GetValue("BingAvoidmTolls")
            End If
            ' After the first load this returns the cached field. A change made to the registry by
            ' another process is not seen until this process starts again.
            Return _BingAvoidmTolls
        End Get
        Set(value As Integer)
            ' Setting -1 stores -1 in both the field and the registry. Every later get then finds
            ' -1, reads the registry, gets "-1" (which is not empty), and loads -1 again.
            _BingAvoidmTolls = value
            ' The value is passed as an Integer, and the get later compares the stored value with
            ' "". That check works only while SetValue stores a value that GetValue returns as
            ' non-empty text.
            RegistryHelper.SetValue("BingAvoidmTolls", value)
        End Set
    End Property
    ''' <summary>
    ''' This uses the same load-once pattern and the same default of 0 as BingAvoidmTolls, under its
    ''' own registry value name. The two settings never read or write each other's value.
    ''' </summary>
    Public Shared Property BingValidateWP As Integer
        Get
            ' While the field holds -1, each get calls GetValue twice: once for the empty check
            ' and once for the load. After that, no registry call is made.
            If _BingValidateWP = -1 Then
                If RegistryHelper.GetValue("BingValidateWP") = "" Then RegistryHelper.SetValue("BingValidateWP", 0)
                _BingValidateWP = RegistryHelper.GetValue("BingValidateWP")
            End If
            Return _BingValidateWP
        End Get
        Set(value As Integer)
            ' The cache is updated first. A get that runs right after this returns the new value
            ' even before the registry write below has finished.
            _BingValidateWP = value
            RegistryHelper.SetValue("BingValidateWP", value)
        End Set
    End Property
    ''' <summary>
    ''' Each provider's validation flag has its own field and registry value. Changing the HERE flag
    ''' leaves the Bing and Google flags as they were.
    ''' </summary>
    Public Shared Property HereValidateWP As Integer
        Get
            If _HereValidateWP = -1 Then
                ' HERE and Google default to 1 here, while Bing defaults to 0.
                If RegistryHelper.GetValue("HereValidateWP") = "" Then RegistryHelper.SetValue("HereValidateWP", 1)
                ' A stored 0 is kept as 0. Only an empty registry value is replaced by the default
                ' of 1, so a user who turned HERE validation off stays off in the next session.
                _HereValidateWP = RegistryHelper.GetValue("HereValidateWP")
            End If
            Return _HereValidateWP
        End Get
        Set(value As Integer)
            _HereValidateWP = value
            RegistryHelper.SetValue("HereValidateWP", value)
        End Set
    End Property
    ''' <summary>
    ''' The Google flag follows the HERE flag exactly. Its starting value is 1 when the registry
    ''' holds nothing, and any stored number, 0 included, is loaded unchanged.
    ''' </summary>
    Public Shared Property GoogleValidateWP As Integer
        Get
            If _GoogleValidateWP = -1 Then
                If RegistryHelper.GetValue("GoogleValidateWP") = "" Then RegistryHelper.SetValue("GoogleValidateWP", 1)
                _GoogleValidateWP = RegistryHelper.GetValue("GoogleValidateWP")
            End If
            Return _GoogleValidateWP
        End Get
        Set(value As Integer)
            _GoogleValidateWP = value
            RegistryHelper.SetValue("GoogleValidateWP", value)
        End Set
    End Property
    ''' <summary>
    ''' Returns the published date from the Settings table for the Premium, Basic or Demo database,
    ''' as text. Returns "N/A" when the value in the first row is empty or null, and "Field Not
    ''' Found" when no row matches. A query runs on every get; nothing is cached.
    ''' </summary>
    Public Shared ReadOnly Property DataLastUpdate As String
        Get
            ' The builder holds one fixed literal. No values are joined into the query, so the SQL
            ' text is the same on every call.
            Dim sb As New StringBuilder
            sb.Append("SELECT PublishedDate FROM Settings WHERE DatabaseName = 'Premium' Or DatabaseName = 'Basic' or DatabaseName = 'Demo'")

            ' The query runs through the current session's feed manager each time the property is
            ' read. Column 0 of the result is PublishedDate, because it is the only column
            ' selected.
            Dim settingsTable = UserSession.FeedManager.ExecuteSql(sb.ToString)

            ' The variable is typed Object and converted to String when returned. Each branch
            ' below either returns directly or assigns retVal before the final Return.
            Dim retVal As Object = "Unknown Request Error"
            ' Only the first row is used. The query has no ORDER BY, so when several of the three
            ' databases match, the database engine decides which row comes first.
            If settingsTable.Rows.Count > 0 Then
                ' DBNull.ToString gives an empty string, so a null date also takes this branch.
                If settingsTable.Rows(0)(0).ToString.IsNullOrEmpty Then
                    ' This returns straight out of the getter. The other branches fall through to
                    ' the shared Return at the end.
                    Return "N/A"
                Else
                    ' The text comes from ToString on the stored value. Its format therefore
                    ' follows the column's type, and for a date type it follows the culture of the
                    ' running thread.
                    retVal = settingsTable.Rows(0)(0).ToString
                End If
            Else
                ' An empty result lands here rather than in the "N/A" branch, for example when
                ' none of the three database names appears in Settings.
                retVal = "Field Not Found"
            End If
            ' The caller receives one of three kinds of text: the date as text, "N/A", or "Field
            ' Not Found".
            Return retVal
        End Get
    End Property
    ''' <summary>
    ''' Setting an empty string writes "" to the registry. The next get then finds an empty field
    ''' and an empty registry value, so it writes "NearestOverwrite" again. Assigning "" therefore
    ''' restores the default.
    ''' </summary>
    Public Shared Property FieldLocations As String
        Get
            ' A String field still holding Nothing also equals "" in VB, so it triggers the first
            ' read too. If the registry value stays empty after the default is written, the
            ' registry is read again on every get.
            If _FieldLocations = "" Then
                ' The default is the text "NearestOverwrite". Any non-empty text already stored is
                ' kept as it is, with no check that it is one of a known set of values.
                If RegistryHelper.GetValue("FieldLocations") = "" Then RegistryHelper.SetValue("FieldLocations", "NearestOverwrite")
                _FieldLocations = RegistryHelper.GetValue("FieldLocations")
            End If
            Return _FieldLocations
        End Get
        Set(value As String)
            ' No case or spelling check is made. Whatever text the setter receives is cached,
            ' stored and returned unchanged by later gets.
            _FieldLocations = value
            RegistryHelper.SetValue("FieldLocations", value)
        End Set
    End Property
    ''' <summary>
    ''' This is the same integer pattern with a default of 0. Setting -1 makes each later get read
    ''' the registry again, as described for BingAvoidmTolls.
    ''' </summary>
    Public Shared Property UseFormatting As Integer
        Get
            If _UseFormatting = -1 Then
                If RegistryHelper.GetValue("UseFormatting") = "" Then RegistryHelper.SetValue("UseFormatting", 0)
                ' If the registry already holds a number, that number is used and the default on
                ' the line above is skipped.
                _UseFormatting = RegistryHelper.GetValue("UseFormatting")
            End If
            Return _UseFormatting
        End Get
        Set(value As Integer)
            _UseFormatting = value
            RegistryHelper.SetValue("UseFormatting", value)
        End Set
    End Property
    ''' <summary>
    ''' This is the same integer pattern with a default of 0, stored under the name ShowRowHeadings.
    ''' </summary>
    Public Shared Property ShowRowHeadings As Integer
        Get
            If _ShowRowHeadings = -1 Then
                If RegistryHelper.GetValue("ShowRowHeadings") = "" Then RegistryHelper.SetValue("ShowRowHeadings", 0)
                _ShowRowHeadings = RegistryHelper.GetValue("ShowRowHeadings")
            End If
            Return _ShowRowHeadings
        End Get
        Set(value As Integer)
            _ShowRowHeadings = value
            RegistryHelper.SetValue("ShowRowHeadings", value)
        End Set
    End Property
    ''' <summary>
    ''' This is a string setting whose default is "Columns". It follows FieldLocations: an empty
    ''' field triggers the load, and setting "" brings back "Columns" on the next get.
    ''' </summary>
    Public Shared Property IndexListOrientation As String
        Get
            If _IndexListOrientation = "" Then
                If RegistryHelper.GetValue("IndexListOrientation") = "" Then RegistryHelper.SetValue("IndexListOrientation", "Columns")
                ' Text other than "Columns" is returned exactly as stored. Nothing here limits the
                ' setting to a fixed list of orientations.
                _IndexListOrientation = RegistryHelper.GetValue("IndexListOrientation")
            End If
            Return _IndexListOrientation
        End Get
        Set(value As String)
            _IndexListOrientation = value
            RegistryHelper.SetValue("IndexListOrientation", value)
        End Set
    End Property
    ''' <summary>
    ''' This is the same integer pattern with a default of 0, stored under the name InsertType.
    ''' </summary>
    Public Shared Property InsertType As Integer
        Get
            If _InsertType = -1 Then
                If RegistryHelper.GetValue("InsertType") = "" Then RegistryHelper.SetValue("InsertType", 0)
                _InsertType = RegistryHelper.GetValue("InsertType")
            End If
            Return _InsertType
        End Get
        Set(value As Integer)
            _InsertType = value
            RegistryHelper.SetValue("InsertType", value)
        End Set
    End Property
    ''' <summary>
    ''' MapSize carries no provider prefix, while HERE and Google have their own size settings. Each
    ''' of the three is cached and stored separately, so changing one leaves the others unchanged.
    ''' </summary>
    Public Shared Property MapSize As Integer
        Get
            If _MapSize = -1 Then
                ' All three map size settings default to 2.
                If RegistryHelper.GetValue("MapSize") = "" Then RegistryHelper.SetValue("MapSize", 2)
                _MapSize = RegistryHelper.GetValue("MapSize")
            End If
            Return _MapSize
        End Get
        Set(value As Integer)
            _MapSize = value
            RegistryHelper.SetValue("MapSize", value)
        End Set
    End Property
    ''' <summary>
    ''' HERE's map size has its own field and registry value. Setting it does not touch MapSize or
    ''' GoogleMapSize.
    ''' </summary>
    Public Shared Property HereMapSize As Integer
        Get
            If _HereMapSize = -1 Then
                If RegistryHelper.GetValue("HereMapSize") = "" Then RegistryHelper.SetValue("HereMapSize", 2)
                _HereMapSize = RegistryHelper.GetValue("HereMapSize")
            End If
            Return _HereMapSize
        End Get
        Set(value As Integer)
            _HereMapSize = value
            RegistryHelper.SetValue("HereMapSize", value)
        End Set
    End Property
    ''' <summary>
    ''' Google's map size follows the same rules as the other two size settings and also starts at 2
    ''' when the registry is empty.
    ''' </summary>
    Public Shared Property GoogleMapSize As Integer
        Get
            If _GoogleMapSize = -1 Then
                If RegistryHelper.GetValue("GoogleMapSize") = "" Then RegistryHelper.SetValue("GoogleMapSize", 2)
                _GoogleMapSize = RegistryHelper.GetValue("GoogleMapSize")
            End If
            Return _GoogleMapSize
        End Get
        Set(value As Integer)
            _GoogleMapSize = value
            RegistryHelper.SetValue("GoogleMapSize", value)
        End Set
    End Property
    ''' <summary>
    ''' The marker for "not yet loaded" here is the text "Not Set", not an empty string. An empty
    ''' key is therefore a valid cached result and does not cause a reload.
    ''' </summary>
    Public Shared Property JALRARENGeoDataKey As String
        Get
            ' Service keys get no default. Whatever the registry returns, an empty string
            ' included, is cached and returned. The registry is not read again until the field
            ' holds "Not Set" once more.
            If _JALRARENGeoDataKey = "Not Set" Then
                ' The result is assigned without any check. Whatever GetValue returns for a
                ' missing value becomes the cached key for the rest of the process.
                _JALRARENGeoDataKey = RegistryHelper.GetValue("JALRARENGeoDataKey")
            End If
            Return _JALRARENGeoDataKey
        End Get
        Set(value As String)
            ' Setting a new key leaves the three status flags below unchanged. A flag set against
            ' an earlier key still reads True after the key is replaced.
            _JALRARENGeoDataKey = value
            RegistryHelper.SetValue("JALRARENGeoDataKey", value)
        End Set
    End Property
    ''' <summary>
    ''' The three key-status flags are never written to the registry. They start as False and last
    ''' only for the running process.
    ''' </summary>
    Public Shared Property JALRARENGeoDataKeyDenied As Boolean
        Get
            ' The value is held in memory only. A fresh process starts from whatever initial value
            ' the backing field has, with no registry read.
            Return _JALRARENGeoDataKeyDenied
        End Get
        Set(value As Boolean)
            _JALRARENGeoDataKeyDenied = value
        End Set
    End Property
    ''' <summary>
    ''' This flag has the same in-memory lifetime as the Denied flag and is independent of it. Both
    ''' may be True at once.
    ''' </summary>
    Public Shared Property JALRARENGeoDataKeyInactive As Boolean
        Get
            Return _JALRARENGeoDataKeyInactive
        End Get
        Set(value As Boolean)
            _JALRARENGeoDataKeyInactive = value
        End Set
    End Property
    ''' <summary>
    ''' This flag also has no registry backing. Setting it to True leaves the key itself and the
    ''' other two flags as they are.
    ''' </summary>
    Public Shared Property JALRARENGeoDataKeyLimitReached As Boolean
        Get
            Return _JALRARENGeoDataKeyLimitReached
        End Get
        Set(value As Boolean)
            _JALRARENGeoDataKeyLimitReached = value
        End Set
    End Property

    ''' <summary>
    ''' HereApiKey works like the geodata key: there is no default, and it loads once while the
    ''' field holds "Not Set". If the setter is given the text "Not Set", that text is stored, and
    ''' every later get reads the registry again and gets the same text back.
    ''' </summary>
    Public Shared Property HereApiKey As String
        Get
            If _HereApiKey = "Not Set" Then
                _HereApiKey = RegistryHelper.GetValue("HereApiKey")
            End If
            Return _HereApiKey
        End Get
        Set(value As String)
            _HereApiKey = value
            RegistryHelper.SetValue("HereApiKey", value)
        End Set
    End Property
    ''' <summary>
    ''' Exposed as String but stored as Short. A value given to the setter must be numeric text
    ''' within Short range (-32768 to 32767), or the conversion throws before the registry is
    ''' written. Setting "-1" stores -1, which makes every later get go back to the registry.
    ''' </summary>
    Public Shared Property HereTimeAwareRouting As String
        Get
            ' As a worked case, a stored "abc" fails IsNumeric, so 0 is written to the registry,
            ' the field loads 0, and the get returns "0".
            If _HereTimeAwareRouting = -1 Then
                ' Text that is not numeric is also replaced with 0, so the conversion on the next
                ' line cannot fail on it. The same applies to the Google setting below.
                If RegistryHelper.GetValue("HereTimeAwareRouting") = "" Or Not IsNumeric(RegistryHelper.GetValue("HereTimeAwareRouting")) Then RegistryHelper.SetValue("HereTimeAwareRouting", 0)
                _HereTimeAwareRouting = RegistryHelper.GetValue("HereTimeAwareRouting")
            End If
            ' The cached number is converted back to String on return. A stored 5 comes out as
            ' "5".
            Return _HereTimeAwareRouting
        End Get
        Set(value As String)
            ' The String value is converted on assignment. "5" caches 5 and also writes "5" to the
            ' registry, so the next session loads the same number.
            _HereTimeAwareRouting = value
            RegistryHelper.SetValue("HereTimeAwareRouting", value)
        End Set
    End Property
    Public Shared Property GoogleTimeAwareRouting As String
        Get
            ' Google's time-aware routing follows the HERE setting line for line, including the
            ' numeric guard and the default of 0.
            If _GoogleTimeAwareRouting = -1 Then
                If RegistryHelper.GetValue("GoogleTimeAwareRouting") = "" Or Not IsNumeric(RegistryHelper.GetValue("GoogleTimeAwareRouting")) Then RegistryHelper.SetValue("GoogleTimeAwareRouting", 0)
                _GoogleTimeAwareRouting = RegistryHelper.GetValue("GoogleTimeAwareRouting")
            End If
            ' Like the HERE version, this returns the cached number as text rather than the raw
            ' registry string.
            Return _GoogleTimeAwareRouting
        End Get
        Set(value As String)
            _GoogleTimeAwareRouting = value
            RegistryHelper.SetValue("GoogleTimeAwareRouting", value)
        End Set
    End Property
    ''' <summary>
    ''' The Google key has no default and loads once while the field holds "Not Set". Its status is
    ''' not tracked by any of the three geodata flags.
    ''' </summary>
    Public Shared Property GoogleApiKey As String
        Get
            If _GoogleApiKey = "Not Set" Then
                _GoogleApiKey = RegistryHelper.GetValue("GoogleApiKey")
            End If
            Return _GoogleApiKey
        End Get
        Set(value As String)
            _GoogleApiKey = value
            RegistryHelper.SetValue("GoogleApiKey", value)
        End Set
    End Property

    ''' <summary>
    ''' The numeric guard is checked before loading, so a value such as "yes" left in the registry
    ''' is replaced with 1 rather than causing the load to fail.
    ''' </summary>
    Public Shared Property RouteOptimizeMaptitude As Integer
        Get
            If _RouteOptimizeMaptitude = -1 Then
                ' Same numeric guard as the time-aware settings. Route optimisation and the fixed
                ' end point both default to 1.
                If RegistryHelper.GetValue("RouteOptimizeMaptitude") = "" Or Not IsNumeric(RegistryHelper.GetValue("RouteOptimizeMaptitude")) Then RegistryHelper.SetValue("RouteOptimizeMaptitude", 1)
                ' IsNumeric accepts fractional text. A stored "2.5" passes the guard and is
                ' rounded, half to even, when converted to Integer, so it loads as 2.
                _RouteOptimizeMaptitude = RegistryHelper.GetValue("RouteOptimizeMaptitude")
            End If
            Return _RouteOptimizeMaptitude
        End Get
        Set(value As Integer)
            _RouteOptimizeMaptitude = value
            ' The setter writes the Integer without the numeric check. The guard above applies
            ' only to values found in the registry at load time.
            RegistryHelper.SetValue("RouteOptimizeMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The fixed end point setting uses the same guard and default of 1 as route optimisation. Each
    ''' has its own registry value.
    ''' </summary>
    Public Shared Property FixedEndPointMaptitude As Integer
        Get
            If _FixedEndPointMaptitude = -1 Then
                If RegistryHelper.GetValue("FixedEndPointMaptitude") = "" Or Not IsNumeric(RegistryHelper.GetValue("FixedEndPointMaptitude")) Then RegistryHelper.SetValue("FixedEndPointMaptitude", 1)
                _FixedEndPointMaptitude = RegistryHelper.GetValue("FixedEndPointMaptitude")
            End If
            Return _FixedEndPointMaptitude
        End Get
        Set(value As Integer)
            _FixedEndPointMaptitude = value
            RegistryHelper.SetValue("FixedEndPointMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' This is an integer setting with a default of 3. Unlike the guarded settings above, only an
    ''' empty value triggers the default.
    ''' </summary>
    Public Shared Property CityUnitsMaptitude As Integer
        Get
            If _CityUnitsMaptitude = -1 Then
                ' Defaults are 3 for city units and 2 for cost units. Only an empty value is
                ' replaced here, not text that fails to convert.
                If RegistryHelper.GetValue("CityUnitsMaptitude") = "" Then RegistryHelper.SetValue("CityUnitsMaptitude", 3)
                _CityUnitsMaptitude = RegistryHelper.GetValue("CityUnitsMaptitude")
            End If
            Return _CityUnitsMaptitude
        End Get
        Set(value As Integer)
            _CityUnitsMaptitude = value
            RegistryHelper.SetValue("CityUnitsMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Cost units follow the city units pattern with a default of 2, and only an empty registry
    ''' value is replaced.
    ''' </summary>
    Public Shared Property CostUnitsMaptitude As Integer
        Get
            If _CostUnitsMaptitude = -1 Then
                If RegistryHelper.GetValue("CostUnitsMaptitude") = "" Then RegistryHelper.SetValue("CostUnitsMaptitude", 2)
                _CostUnitsMaptitude = RegistryHelper.GetValue("CostUnitsMaptitude")
            End If
            Return _CostUnitsMaptitude
        End Get
        Set(value As Integer)
            _CostUnitsMaptitude = value
            RegistryHelper.SetValue("CostUnitsMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The -1 marker is compared as a Double. Setting exactly -1 sends every later get back to the
    ''' registry, while any other value, -0.5 included, is cached.
    ''' </summary>
    Public Shared Property CityMPGMaptitude As Double
        Get
            If _CityMPGMaptitude = -1 Then
                ' Defaults are 17 for city and 23 for highway.
                If RegistryHelper.GetValue("CityMPGMaptitude") = "" Then RegistryHelper.SetValue("CityMPGMaptitude", 17)
                ' The default is written with SetValue but read back through GetValueIntl. Any
                ' change to how numbers are stored has to keep the two compatible.
                _CityMPGMaptitude = RegistryHelper.GetValueIntl("CityMPGMaptitude")
            End If
            ' The returned Double is whatever GetValueIntl produced. It is not rounded or
            ' range-checked here.
            Return _CityMPGMaptitude
        End Get
        Set(value As Double)
            ' The Double is passed to SetValue as it is. The next session reads it back through
            ' GetValueIntl, not GetValue.
            _CityMPGMaptitude = value
            RegistryHelper.SetValue("CityMPGMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Highway MPG pairs with city MPG. It uses the same write-then-read sequence through SetValue
    ''' and GetValueIntl, with its own default.
    ''' </summary>
    Public Shared Property HighwayMPGMaptitude As Double
        Get
            If _HighwayMPGMaptitude = -1 Then
                If RegistryHelper.GetValue("HighwayMPGMaptitude") = "" Then RegistryHelper.SetValue("HighwayMPGMaptitude", 23)
                _HighwayMPGMaptitude = RegistryHelper.GetValueIntl("HighwayMPGMaptitude")
            End If
            Return _HighwayMPGMaptitude
        End Get
        Set(value As Double)
            _HighwayMPGMaptitude = value
            RegistryHelper.SetValue("HighwayMPGMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The fixed rate default is the fraction 0.2. That makes it a case where the way a fraction is
    ''' written by SetValue and read by GetValueIntl actually matters.
    ''' </summary>
    Public Shared Property CostFixedRateMaptitude As Double
        Get
            If _CostFixedRateMaptitude = -1 Then
                ' Defaults are 0.2 for the fixed rate and 3 for fuel.
                If RegistryHelper.GetValue("CostFixedRateMaptitude") = "" Then RegistryHelper.SetValue("CostFixedRateMaptitude", 0.2)
                _CostFixedRateMaptitude = RegistryHelper.GetValueIntl("CostFixedRateMaptitude")
            End If
            Return _CostFixedRateMaptitude
        End Get
        Set(value As Double)
            _CostFixedRateMaptitude = value
            RegistryHelper.SetValue("CostFixedRateMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Fuel cost defaults to the whole number 3. Like every other Double setting here, it is stored
    ''' and loaded in the same way.
    ''' </summary>
    Public Shared Property CostFuelMaptitude As Double
        Get
            If _CostFuelMaptitude = -1 Then
                If RegistryHelper.GetValue("CostFuelMaptitude") = "" Then RegistryHelper.SetValue("CostFuelMaptitude", 3)
                _CostFuelMaptitude = RegistryHelper.GetValueIntl("CostFuelMaptitude")
            End If
            Return _CostFuelMaptitude
        End Get
        Set(value As Double)
            _CostFuelMaptitude = value
            RegistryHelper.SetValue("CostFuelMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Each road-type value has its own field and registry name. Changing major highways leaves the
    ''' other four road types unchanged.
    ''' </summary>
    Public Shared Property MajorHighwayMaptitude As Double
        Get
            If _MajorHighwayMaptitude = -1 Then
                ' The five road-type settings (major, secondary and local highway, arterial and
                ' local roads) all default to 4.
                If RegistryHelper.GetValue("MajorHighwayMaptitude") = "" Then RegistryHelper.SetValue("MajorHighwayMaptitude", 4)
                _MajorHighwayMaptitude = RegistryHelper.GetValueIntl("MajorHighwayMaptitude")
            End If
            Return _MajorHighwayMaptitude
        End Get
        Set(value As Double)
            _MajorHighwayMaptitude = value
            RegistryHelper.SetValue("MajorHighwayMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The secondary highway setting uses the same pattern and the same default of 4 as the major
    ''' highway setting.
    ''' </summary>
    Public Shared Property SecondaryHighwayMaptitude As Double
        Get
            If _SecondaryHighwayMaptitude = -1 Then
                If RegistryHelper.GetValue("SecondaryHighwayMaptitude") = "" Then RegistryHelper.SetValue("SecondaryHighwayMaptitude", 4)
                _SecondaryHighwayMaptitude = RegistryHelper.GetValueIntl("SecondaryHighwayMaptitude")
            End If
            Return _SecondaryHighwayMaptitude
        End Get
        Set(value As Double)
            _SecondaryHighwayMaptitude = value
            RegistryHelper.SetValue("SecondaryHighwayMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The local highway setting is loaded through GetValueIntl once, then served from the cache.
    ''' </summary>
    Public Shared Property LocalHighwayMaptitude As Double
        Get
            If _LocalHighwayMaptitude = -1 Then
                If RegistryHelper.GetValue("LocalHighwayMaptitude") = "" Then RegistryHelper.SetValue("LocalHighwayMaptitude", 4)
                _LocalHighwayMaptitude = RegistryHelper.GetValueIntl("LocalHighwayMaptitude")
            End If
            Return _LocalHighwayMaptitude
        End Get
        Set(value As Double)
            _LocalHighwayMaptitude = value
            RegistryHelper.SetValue("LocalHighwayMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The arterial roads setting uses the same default of 4 and the same load-once behaviour as
    ''' the highway settings above.
    ''' </summary>
    Public Shared Property ArterialRoadsMaptitude As Double
        Get
            If _ArterialRoadsMaptitude = -1 Then
                If RegistryHelper.GetValue("ArterialRoadsMaptitude") = "" Then RegistryHelper.SetValue("ArterialRoadsMaptitude", 4)
                _ArterialRoadsMaptitude = RegistryHelper.GetValueIntl("ArterialRoadsMaptitude")
            End If
            Return _ArterialRoadsMaptitude
        End Get
        Set(value As Double)
            _ArterialRoadsMaptitude = value
            RegistryHelper.SetValue("ArterialRoadsMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The local roads setting is the last of the five road-type settings. Setting it to -1 makes
    ''' each later get read the registry again.
    ''' </summary>
    Public Shared Property LocalRoadsMaptitude As Double
        Get
            If _LocalRoadsMaptitude = -1 Then
                If RegistryHelper.GetValue("LocalRoadsMaptitude") = "" Then RegistryHelper.SetValue("LocalRoadsMaptitude", 4)
                _LocalRoadsMaptitude = RegistryHelper.GetValueIntl("LocalRoadsMaptitude")
            End If
            Return _LocalRoadsMaptitude
        End Get
        Set(value As Double)
            _LocalRoadsMaptitude = value
            RegistryHelper.SetValue("LocalRoadsMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' These four fractional road settings start at 0.5. Their loads go through GetValueIntl like
    ''' the other Double settings.
    ''' </summary>
    Public Shared Property RoadILAMaptitude As Double
        Get
            If _RoadILAMaptitude = -1 Then
                ' RoadILA, RoadOH, RoadAR and RoadTR all default to 0.5.
                If RegistryHelper.GetValue("RoadILAMaptitude") = "" Then RegistryHelper.SetValue("RoadILAMaptitude", 0.5)
                _RoadILAMaptitude = RegistryHelper.GetValueIntl("RoadILAMaptitude")
            End If
            Return _RoadILAMaptitude
        End Get
        Set(value As Double)
            _RoadILAMaptitude = value
            RegistryHelper.SetValue("RoadILAMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' RoadOH is stored and cached independently of RoadILA, even though they share a default.
    ''' </summary>
    Public Shared Property RoadOHMaptitude As Double
        Get
            If _RoadOHMaptitude = -1 Then
                If RegistryHelper.GetValue("RoadOHMaptitude") = "" Then RegistryHelper.SetValue("RoadOHMaptitude", 0.5)
                _RoadOHMaptitude = RegistryHelper.GetValueIntl("RoadOHMaptitude")
            End If
            Return _RoadOHMaptitude
        End Get
        Set(value As Double)
            _RoadOHMaptitude = value
            RegistryHelper.SetValue("RoadOHMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' RoadAR follows the same rule: an empty registry value gets 0.5, and anything else is loaded
    ''' as stored.
    ''' </summary>
    Public Shared Property RoadARMaptitude As Double
        Get
            If _RoadARMaptitude = -1 Then
                If RegistryHelper.GetValue("RoadARMaptitude") = "" Then RegistryHelper.SetValue("RoadARMaptitude", 0.5)
                _RoadARMaptitude = RegistryHelper.GetValueIntl("RoadARMaptitude")
            End If
            Return _RoadARMaptitude
        End Get
        Set(value As Double)
            _RoadARMaptitude = value
            RegistryHelper.SetValue("RoadARMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' RoadTR is the last setting in the 0.5 group, with its own field and registry value.
    ''' </summary>
    Public Shared Property RoadTRMaptitude As Double
        Get
            If _RoadTRMaptitude = -1 Then
                If RegistryHelper.GetValue("RoadTRMaptitude") = "" Then RegistryHelper.SetValue("RoadTRMaptitude", 0.5)
                _RoadTRMaptitude = RegistryHelper.GetValueIntl("RoadTRMaptitude")
            End If
            Return _RoadTRMaptitude
        End Get
        Set(value As Double)
            _RoadTRMaptitude = value
            RegistryHelper.SetValue("RoadTRMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Fuel start defaults to 1.0, written as a Double literal. It is read back through
    ''' GetValueIntl like the other fractional settings.
    ''' </summary>
    Public Shared Property FuelStartMaptitude As Double
        Get
            If _FuelStartMaptitude = -1 Then
                If RegistryHelper.GetValue("FuelStartMaptitude") = "" Then RegistryHelper.SetValue("FuelStartMaptitude", 1.0)
                _FuelStartMaptitude = RegistryHelper.GetValueIntl("FuelStartMaptitude")
            End If
            Return _FuelStartMaptitude
        End Get
        Set(value As Double)
            _FuelStartMaptitude = value
            RegistryHelper.SetValue("FuelStartMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' The tank warning setting defaults to the fraction 0.3. It is loaded and cached only when the
    ''' field holds -1.
    ''' </summary>
    Public Shared Property TankWarnMaptitude As Double
        Get
            If _TankWarnMaptitude = -1 Then
                ' Defaults are 0.3 for the tank warning and 15 for tank capacity.
                If RegistryHelper.GetValue("TankWarnMaptitude") = "" Then RegistryHelper.SetValue("TankWarnMaptitude", 0.3)
                _TankWarnMaptitude = RegistryHelper.GetValueIntl("TankWarnMaptitude")
            End If
            Return _TankWarnMaptitude
        End Get
        Set(value As Double)
            _TankWarnMaptitude = value
            RegistryHelper.SetValue("TankWarnMaptitude", value)
        End Set
    End Property
    ''' <summary>
    ''' Tank capacity defaults to 15. As with every Double setting in this file, the empty check
    ''' uses GetValue while the load uses GetValueIntl.
    ''' </summary>
    Public Shared Property TankCapacityMaptitude As Double
        Get
            If _TankCapacityMaptitude = -1 Then
                If RegistryHelper.GetValue("TankCapacityMaptitude") = "" Then RegistryHelper.SetValue("TankCapacityMaptitude", 15)
                _TankCapacityMaptitude = RegistryHelper.GetValueIntl("TankCapacityMaptitude")
            End If
            Return _TankCapacityMaptitude
        End Get
        Set(value As Double)
            _TankCapacityMaptitude = value
            RegistryHelper.SetValue("TankCapacityMaptitude", value)
        End Set
    End Property

#End Region

End Class
