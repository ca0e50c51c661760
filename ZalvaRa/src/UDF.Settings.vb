' Exposes the add-in's user settings as shared properties of the UDF class, each caching one value
' in a backing field and persisting it through RegistryHelper. Every getter loads lazily: while
' the field still holds its sentinel (-1 for numbers, an empty string or "Not Set" for text), it
' reads the registry, first writing a default when the stored entry is empty, and then caches the
' result. Every setter writes through, updating the field and then the registry entry of the same
' name. Integer and Long settings are read with GetValue and converted implicitly, while Double
' settings are parsed with GetValueIntl. The backing fields must hold their sentinels before the
' first read, or the registry is never consulted.
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop

Partial Public Class UDF
    Inherits ADXExcelAddinModule

#Region "Settings"

    ''' <summary>
    ''' A getter that finds its field at -1 treats the setting as not yet loaded, so a -1 actually
    ''' stored in the registry never sticks in the cache and every read of it goes back to the
    ''' registry.
    ''' </summary>
    Public Shared Property CityUnits() As Integer
        Get
            ' Example: on first use with no stored entry, 3 is written, read back and converted,
            ' and later reads return the cached 3 without touching the registry.
            If _CityUnits = -1 Then
                If RegistryHelper.GetValue("CityUnits") = "" Then RegistryHelper.SetValue("CityUnits", 3)
                ' GetValue returns text, so this assignment to an Integer field relies on implicit
                ' conversion; stored text that is not a number would raise an InvalidCastException
                ' here, and only the waypoint-list getters guard against that.
                _CityUnits = RegistryHelper.GetValue("CityUnits")
            End If
            Return _CityUnits
        End Get
        Set(ByVal value As Integer)
            ' The cache is updated before the registry write, so if the write fails, the in-memory
            ' value has already changed for the rest of the session.
            _CityUnits = value
            ' The write happens on every assignment, even when the value is unchanged; no separate
            ' save step exists in these properties.
            RegistryHelper.SetValue("CityUnits", value)
        End Set
    End Property
    Public Shared Property CityMPG() As Double
        Get
            ' CityMPG, HighwayMPG and the other Double settings share this shape, with -1 as the
            ' not-loaded marker.
            If _CityMPG = -1 Then
                If RegistryHelper.GetValue("CityMPG") = "" Then RegistryHelper.SetValue("CityMPG", 17)
                ' The default is written by SetValue and read straight back through GetValueIntl
                ' rather than GetValue, so the two must agree on the number format for the first
                ' read to succeed.
                _CityMPG = RegistryHelper.GetValueIntl("CityMPG")
            End If
            Return _CityMPG
        End Get
        Set(ByVal value As Double)
            ' The Double is passed to SetValue unchanged, so a fractional value such as 17.5 is
            ' stored and will be parsed back by GetValueIntl on a later load.
            _CityMPG = value
            RegistryHelper.SetValue("CityMPG", value)
        End Set
    End Property
    ''' <summary>
    ''' HighwayMPG defaults to 27 and is a separate entry from CityMPG, so changing one never resets
    ''' the other.
    ''' </summary>
    Public Shared Property HighwayMPG() As Double
        Get
            If _HighwayMPG = -1 Then
                If RegistryHelper.GetValue("HighwayMPG") = "" Then RegistryHelper.SetValue("HighwayMPG", 27)
                _HighwayMPG = RegistryHelper.GetValueIntl("HighwayMPG")
            End If
            Return _HighwayMPG
        End Get
        Set(ByVal value As Double)
            _HighwayMPG = value
            RegistryHelper.SetValue("HighwayMPG", value)
        End Set
    End Property
    ''' <summary>
    ''' DirArray and its Bing, Here and Google variants below are four independent registry entries,
    ''' each defaulting to 0; the plain one is not a fallback for the others.
    ''' </summary>
    Public Shared Property DirArray() As Integer
        Get
            If _DirArray = -1 Then
                ' The empty check and the default write both happen before the cache is filled, so
                ' the registry always holds a value once this getter has run.
                If RegistryHelper.GetValue("DirArray") = "" Then RegistryHelper.SetValue("DirArray", 0)
                _DirArray = RegistryHelper.GetValue("DirArray")
            End If
            Return _DirArray
        End Get
        Set(ByVal value As Integer)
            _DirArray = value
            RegistryHelper.SetValue("DirArray", value)
        End Set
    End Property
    Public Shared Property BingDirArray() As Integer
        Get
            If _BingDirArray = -1 Then
                If RegistryHelper.GetValue("BingDirArray") = "" Then RegistryHelper.SetValue("BingDirArray", 0)
                _BingDirArray = RegistryHelper.GetValue("BingDirArray")
            End If
            Return _BingDirArray
        End Get
        Set(ByVal value As Integer)
            _BingDirArray = value
            RegistryHelper.SetValue("BingDirArray", value)
        End Set
    End Property
    Public Shared Property HereDirArray() As Integer
        Get
            If _HereDirArray = -1 Then
                If RegistryHelper.GetValue("HereDirArray") = "" Then RegistryHelper.SetValue("HereDirArray", 0)
                _HereDirArray = RegistryHelper.GetValue("HereDirArray")
            End If
            Return _HereDirArray
        End Get
        Set(ByVal value As Integer)
            _HereDirArray = value
            RegistryHelper.SetValue("HereDirArray", value)
        End Set
    End Property
    Public Shared Property GoogleDirArray() As Integer
        Get
            If _GoogleDirArray = -1 Then
                If RegistryHelper.GetValue("GoogleDirArray") = "" Then RegistryHelper.SetValue("GoogleDirArray", 0)
                _GoogleDirArray = RegistryHelper.GetValue("GoogleDirArray")
            End If
            Return _GoogleDirArray
        End Get
        Set(ByVal value As Integer)
            _GoogleDirArray = value
            RegistryHelper.SetValue("GoogleDirArray", value)
        End Set
    End Property
    ''' <summary>
    ''' MapStyle defaults to 4, while HereMapStyle and GoogleMapStyle default to 0, so the
    ''' per-service settings do not inherit the plain setting's default.
    ''' </summary>
    Public Shared Property MapStyle() As Integer
        Get
            If _MapStyle = -1 Then
                If RegistryHelper.GetValue("MapStyle") = "" Then RegistryHelper.SetValue("MapStyle", 4)
                _MapStyle = RegistryHelper.GetValue("MapStyle")
            End If
            Return _MapStyle
        End Get
        Set(ByVal value As Integer)
            _MapStyle = value
            RegistryHelper.SetValue("MapStyle", value)
        End Set
    End Property
    Public Shared Property HereMapStyle() As Integer
        Get
            If _HereMapStyle = -1 Then
                If RegistryHelper.GetValue("HereMapStyle") = "" Then RegistryHelper.SetValue("HereMapStyle", 0)
                _HereMapStyle = RegistryHelper.GetValue("HereMapStyle")
            End If
            Return _HereMapStyle
        End Get
        Set(ByVal value As Integer)
            _HereMapStyle = value
            RegistryHelper.SetValue("HereMapStyle", value)
        End Set
    End Property
    Public Shared Property GoogleMapStyle() As Integer
        Get
            If _GoogleMapStyle = -1 Then
                If RegistryHelper.GetValue("GoogleMapStyle") = "" Then RegistryHelper.SetValue("GoogleMapStyle", 0)
                _GoogleMapStyle = RegistryHelper.GetValue("GoogleMapStyle")
            End If
            Return _GoogleMapStyle
        End Get
        Set(ByVal value As Integer)
            _GoogleMapStyle = value
            RegistryHelper.SetValue("GoogleMapStyle", value)
        End Set
    End Property
    ''' <summary>
    ''' The four waypoint-list settings are the only getters here that also check that the stored
    ''' text is numeric.
    ''' </summary>
    Public Shared Property WayPointList() As Integer
        Get
            If _WayPointList = -1 Then
                ' A non-numeric entry is overwritten with 1, so the implicit conversion on the
                ' next line cannot fail on bad text. Or does not short-circuit, so GetValue runs
                ' for both tests even when the first is already true; an empty entry also fails
                ' IsNumeric, so either test alone would catch it.
                If RegistryHelper.GetValue("WayPointList") = "" Or Not IsNumeric(RegistryHelper.GetValue("WayPointList")) Then RegistryHelper.SetValue("WayPointList", 1)
                _WayPointList = RegistryHelper.GetValue("WayPointList")
            End If
            Return _WayPointList
        End Get
        Set(ByVal value As Integer)
            _WayPointList = value
            RegistryHelper.SetValue("WayPointList", value)
        End Set
    End Property
    Public Shared Property BingWayPointList() As Integer
        Get
            If _BingWayPointList = -1 Then
                ' The registry name is spelled "BingWaypointList" with a lowercase p, unlike the
                ' property; the getter and setter must keep the same spelling or they would read
                ' and write different entries.
                If RegistryHelper.GetValue("BingWaypointList") = "" Or Not IsNumeric(RegistryHelper.GetValue("BingWaypointList")) Then RegistryHelper.SetValue("BingWaypointList", 1)
                _BingWayPointList = RegistryHelper.GetValue("BingWaypointList")
            End If
            Return _BingWayPointList
        End Get
        Set(ByVal value As Integer)
            _BingWayPointList = value
            ' Writing the same spelling as the getter keeps the round trip consistent: after
            ' setting 3, a fresh load reads 3 back.
            RegistryHelper.SetValue("BingWaypointList", value)
        End Set
    End Property
    ''' <summary>
    ''' SummaryMap and its Bing, Here and Google variants are four independent entries, each
    ''' defaulting to 0 when empty.
    ''' </summary>
    Public Shared Property SummaryMap() As Integer
        Get
            If _SummaryMap = -1 Then
                If RegistryHelper.GetValue("SummaryMap") = "" Then RegistryHelper.SetValue("SummaryMap", 0)
                _SummaryMap = RegistryHelper.GetValue("SummaryMap")
            End If
            Return _SummaryMap
        End Get
        Set(ByVal value As Integer)
            _SummaryMap = value
            RegistryHelper.SetValue("SummaryMap", value)
        End Set
    End Property
    Public Shared Property BingSummaryMap() As Integer
        Get
            If _BingSummaryMap = -1 Then
                If RegistryHelper.GetValue("BingSummaryMap") = "" Then RegistryHelper.SetValue("BingSummaryMap", 0)
                _BingSummaryMap = RegistryHelper.GetValue("BingSummaryMap")
            End If
            Return _BingSummaryMap
        End Get
        Set(ByVal value As Integer)
            _BingSummaryMap = value
            RegistryHelper.SetValue("BingSummaryMap", value)
        End Set
    End Property
    Public Shared Property HereSummaryMap() As Integer
        Get
            If _HereSummaryMap = -1 Then
                If RegistryHelper.GetValue("HereSummaryMap") = "" Then RegistryHelper.SetValue("HereSummaryMap", 0)
                _HereSummaryMap = RegistryHelper.GetValue("HereSummaryMap")
            End If
            Return _HereSummaryMap
        End Get
        Set(ByVal value As Integer)
            _HereSummaryMap = value
            RegistryHelper.SetValue("HereSummaryMap", value)
        End Set
    End Property
    Public Shared Property GoogleSummaryMap() As Integer
        Get
            If _GoogleSummaryMap = -1 Then
                If RegistryHelper.GetValue("GoogleSummaryMap") = "" Then RegistryHelper.SetValue("GoogleSummaryMap", 0)
                _GoogleSummaryMap = RegistryHelper.GetValue("GoogleSummaryMap")
            End If
            Return _GoogleSummaryMap
        End Get
        Set(ByVal value As Integer)
            _GoogleSummaryMap = value
            RegistryHelper.SetValue("GoogleSummaryMap", value)
        End Set
    End Property
    Public Shared Property HereWayPointList() As Integer
        Get
            If _HereWayPointList = -1 Then
                ' Same numeric guard as the other waypoint settings: empty or non-numeric stored
                ' text is replaced by 1 before conversion.
                If RegistryHelper.GetValue("HereWaypointList") = "" Or Not IsNumeric(RegistryHelper.GetValue("HereWaypointList")) Then RegistryHelper.SetValue("HereWaypointList", 1)
                _HereWayPointList = RegistryHelper.GetValue("HereWaypointList")
            End If
            Return _HereWayPointList
        End Get
        Set(ByVal value As Integer)
            _HereWayPointList = value
            RegistryHelper.SetValue("HereWaypointList", value)
        End Set
    End Property
    Public Shared Property GoogleWayPointList() As Integer
        Get
            If _GoogleWayPointList = -1 Then
                ' The Google variant likewise uses the lowercase "Waypoint" spelling in every
                ' registry call.
                If RegistryHelper.GetValue("GoogleWaypointList") = "" Or Not IsNumeric(RegistryHelper.GetValue("GoogleWaypointList")) Then RegistryHelper.SetValue("GoogleWaypointList", 1)
                _GoogleWayPointList = RegistryHelper.GetValue("GoogleWaypointList")
            End If
            Return _GoogleWayPointList
        End Get
        Set(ByVal value As Integer)
            _GoogleWayPointList = value
            RegistryHelper.SetValue("GoogleWaypointList", value)
        End Set
    End Property
    ''' <summary>
    ''' MapPoint defaults to 0 and MPSet to 1; both are plain Integer settings without a numeric
    ''' guard.
    ''' </summary>
    Public Shared Property MapPoint() As Integer
        Get
            If _MapPoint = -1 Then
                If RegistryHelper.GetValue("MapPoint") = "" Then RegistryHelper.SetValue("MapPoint", 0)
                _MapPoint = RegistryHelper.GetValue("MapPoint")
            End If
            Return _MapPoint
        End Get
        Set(ByVal value As Integer)
            _MapPoint = value
            RegistryHelper.SetValue("MapPoint", value)
        End Set
    End Property
    Public Shared Property MPSet() As Integer
        Get
            If _MPSet = -1 Then
                If RegistryHelper.GetValue("MPSet") = "" Then RegistryHelper.SetValue("MPSet", 1)
                _MPSet = RegistryHelper.GetValue("MPSet")
            End If
            Return _MPSet
        End Get
        Set(ByVal value As Integer)
            _MPSet = value
            RegistryHelper.SetValue("MPSet", value)
        End Set
    End Property
    ''' <summary>
    ''' MPRestart is the only Long setting; the -1 sentinel and the implicit conversion from
    ''' GetValue text work as they do for Integer, over the wider range.
    ''' </summary>
    Public Shared Property MPRestart() As Long
        Get
            If _MPRestart = -1 Then
                If RegistryHelper.GetValue("MPRestart") = "" Then RegistryHelper.SetValue("MPRestart", 1)
                _MPRestart = RegistryHelper.GetValue("MPRestart")
            End If
            Return _MPRestart
        End Get
        Set(ByVal value As Long)
            _MPRestart = value
            RegistryHelper.SetValue("MPRestart", value)
        End Set
    End Property
    ''' <summary>
    ''' RestartNum is held as a Double and parsed with GetValueIntl even though its default of 5000
    ''' is a whole number.
    ''' </summary>
    Public Shared Property RestartNum() As Double
        Get
            If _RestartNum = -1 Then
                If RegistryHelper.GetValue("RestartNum") = "" Then RegistryHelper.SetValue("RestartNum", 5000)
                _RestartNum = RegistryHelper.GetValueIntl("RestartNum")
            End If
            Return _RestartNum
        End Get
        Set(ByVal value As Double)
            _RestartNum = value
            RegistryHelper.SetValue("RestartNum", value)
        End Set
    End Property
    ''' <summary>
    ''' The five settings from here through Streets default to 65, 60, 50, 35 and 20, and each is
    ''' parsed with GetValueIntl, so fractional values written by their setters survive a reload.
    ''' </summary>
    Public Shared Property InterstateHighway() As Double
        Get
            If _InterstateHighway = -1 Then
                If RegistryHelper.GetValue("InterstateHighway") = "" Then RegistryHelper.SetValue("InterstateHighway", 65)
                _InterstateHighway = RegistryHelper.GetValueIntl("InterstateHighway")
            End If
            Return _InterstateHighway
        End Get
        Set(ByVal value As Double)
            _InterstateHighway = value
            RegistryHelper.SetValue("InterstateHighway", value)
        End Set
    End Property
    ''' <summary>
    ''' Example: with no stored entry, reading LimitedAccess writes 60 and returns 60; after
    ''' assigning 55.5, later reads return the cached 55.5.
    ''' </summary>
    Public Shared Property LimitedAccess() As Double
        Get
            If _LimitedAccess = -1 Then
                If RegistryHelper.GetValue("LimitedAccess") = "" Then RegistryHelper.SetValue("LimitedAccess", 60)
                _LimitedAccess = RegistryHelper.GetValueIntl("LimitedAccess")
            End If
            Return _LimitedAccess
        End Get
        Set(ByVal value As Double)
            _LimitedAccess = value
            RegistryHelper.SetValue("LimitedAccess", value)
        End Set
    End Property
    Public Shared Property OtherHighway() As Double
        Get
            If _OtherHighway = -1 Then
                If RegistryHelper.GetValue("OtherHighway") = "" Then RegistryHelper.SetValue("OtherHighway", 50)
                _OtherHighway = RegistryHelper.GetValueIntl("OtherHighway")
            End If
            Return _OtherHighway
        End Get
        Set(ByVal value As Double)
            _OtherHighway = value
            RegistryHelper.SetValue("OtherHighway", value)
        End Set
    End Property
    Public Shared Property ArterialRoads() As Double
        Get
            If _ArterialRoads = -1 Then
                If RegistryHelper.GetValue("ArterialRoads") = "" Then RegistryHelper.SetValue("ArterialRoads", 35)
                _ArterialRoads = RegistryHelper.GetValueIntl("ArterialRoads")
            End If
            Return _ArterialRoads
        End Get
        Set(ByVal value As Double)
            _ArterialRoads = value
            RegistryHelper.SetValue("ArterialRoads", value)
        End Set
    End Property
    Public Shared Property Streets() As Double
        Get
            If _Streets = -1 Then
                If RegistryHelper.GetValue("Streets") = "" Then RegistryHelper.SetValue("Streets", 20)
                _Streets = RegistryHelper.GetValueIntl("Streets")
            End If
            Return _Streets
        End Get
        Set(ByVal value As Double)
            _Streets = value
            RegistryHelper.SetValue("Streets", value)
        End Set
    End Property
    ''' <summary>
    ''' RoadILA, RoadOH, RoadAR and RoadTR all default to 0.5; that fractional default is kept
    ''' intact only because the fields are Double and are read with GetValueIntl.
    ''' </summary>
    Public Shared Property RoadILA() As Double
        Get
            If _RoadILA = -1 Then
                ' Example: first read writes 0.5, GetValueIntl parses it back, and 0.5 is cached;
                ' a stored -1 would instead be re-read on every access.
                If RegistryHelper.GetValue("RoadILA") = "" Then RegistryHelper.SetValue("RoadILA", 0.5)
                _RoadILA = RegistryHelper.GetValueIntl("RoadILA")
            End If
            Return _RoadILA
        End Get
        Set(ByVal value As Double)
            _RoadILA = value
            RegistryHelper.SetValue("RoadILA", value)
        End Set
    End Property
    Public Shared Property RoadOH() As Double
        Get
            If _RoadOH = -1 Then
                If RegistryHelper.GetValue("RoadOH") = "" Then RegistryHelper.SetValue("RoadOH", 0.5)
                _RoadOH = RegistryHelper.GetValueIntl("RoadOH")
            End If
            Return _RoadOH
        End Get
        Set(ByVal value As Double)
            _RoadOH = value
            RegistryHelper.SetValue("RoadOH", value)
        End Set
    End Property
    Public Shared Property RoadAR() As Double
        Get
            If _RoadAR = -1 Then
                If RegistryHelper.GetValue("RoadAR") = "" Then RegistryHelper.SetValue("RoadAR", 0.5)
                _RoadAR = RegistryHelper.GetValueIntl("RoadAR")
            End If
            Return _RoadAR
        End Get
        Set(ByVal value As Double)
            _RoadAR = value
            RegistryHelper.SetValue("RoadAR", value)
        End Set
    End Property
    Public Shared Property RoadTR() As Double
        Get
            If _RoadTR = -1 Then
                If RegistryHelper.GetValue("RoadTR") = "" Then RegistryHelper.SetValue("RoadTR", 0.5)
                _RoadTR = RegistryHelper.GetValueIntl("RoadTR")
            End If
            Return _RoadTR
        End Get
        Set(ByVal value As Double)
            _RoadTR = value
            RegistryHelper.SetValue("RoadTR", value)
        End Set
    End Property
    ''' <summary>
    ''' DataWarn defaults to 1 and uses the same -1 not-loaded marker as the other Integer settings.
    ''' </summary>
    Public Shared Property DataWarn() As Integer
        Get
            If _DataWarn = -1 Then
                If RegistryHelper.GetValue("DataWarn") = "" Then RegistryHelper.SetValue("DataWarn", 1)
                _DataWarn = RegistryHelper.GetValue("DataWarn")
            End If
            Return _DataWarn
        End Get
        Set(ByVal value As Integer)
            _DataWarn = value
            RegistryHelper.SetValue("DataWarn", value)
        End Set
    End Property
    ''' <summary>
    ''' DataWarnDate uses an empty string, not -1, as its marker; setting it to an empty string
    ''' empties both cache and registry, so the next read writes the default text again and returns
    ''' that.
    ''' </summary>
    Public Shared Property DataWarnDate() As String
        Get
            If _DataWarnDate = "" Then
                ' The default is stored as plain text and returned unparsed as a String, so any
                ' date conversion happens outside this property.
                If RegistryHelper.GetValue("DataWarnDate") = "" Then RegistryHelper.SetValue("DataWarnDate", "1/1/14")
                _DataWarnDate = RegistryHelper.GetValue("DataWarnDate")
            End If
            Return _DataWarnDate
        End Get
        Set(ByVal value As String)
            _DataWarnDate = value
            RegistryHelper.SetValue("DataWarnDate", value)
        End Set
    End Property

    ''' <summary>
    ''' BingMapsKey uses "Not Set" as its marker and is the only getter here that writes no default;
    ''' once anything other than "Not Set" is cached, the registry is not read again, so a later
    ''' change is seen only through the setter.
    ''' </summary>
    Public Shared Property BingMapsKey() As String
        Get
            If _BingMapsKey = "Not Set" Then
                ' Whatever GetValue returns on the first read is cached as is, with no emptiness
                ' or format check.
                _BingMapsKey = RegistryHelper.GetValue("BingMapsKey")
            End If
            Return _BingMapsKey
        End Get
        Set(ByVal value As String)
            _BingMapsKey = value
            RegistryHelper.SetValue("BingMapsKey", value)
        End Set
    End Property
    ''' <summary>
    ''' The avoid-highways flags for Bing, Here and Google are independent entries, each defaulting
    ''' to 0 when the stored entry is empty.
    ''' </summary>
    Public Shared Property BingAvoidHighways() As Integer
        Get
            If _BingAvoidHighways = -1 Then
                If RegistryHelper.GetValue("BingAvoidHighways") = "" Then RegistryHelper.SetValue("BingAvoidHighways", 0)
                _BingAvoidHighways = RegistryHelper.GetValue("BingAvoidHighways")
            End If
            Return _BingAvoidHighways
        End Get
        Set(ByVal value As Integer)
            _BingAvoidHighways = value
            RegistryHelper.SetValue("BingAvoidHighways", value)
        End Set
    End Property
    Public Shared Property HereAvoidHighways() As Integer
        Get
            If _HereAvoidHighways = -1 Then
                If RegistryHelper.GetValue("HereAvoidHighways") = "" Then RegistryHelper.SetValue("HereAvoidHighways", 0)
                _HereAvoidHighways = RegistryHelper.GetValue("HereAvoidHighways")
            End If
            Return _HereAvoidHighways
        End Get
        Set(ByVal value As Integer)
            _HereAvoidHighways = value
            RegistryHelper.SetValue("HereAvoidHighways", value)
        End Set
    End Property
    Public Shared Property GoogleAvoidHighways() As Integer
        Get
            If _GoogleAvoidHighways = -1 Then
                If RegistryHelper.GetValue("GoogleAvoidHighways") = "" Then RegistryHelper.SetValue("GoogleAvoidHighways", 0)
                _GoogleAvoidHighways = RegistryHelper.GetValue("GoogleAvoidHighways")
            End If
            Return _GoogleAvoidHighways
        End Get
        Set(ByVal value As Integer)
            _GoogleAvoidHighways = value
            RegistryHelper.SetValue("GoogleAvoidHighways", value)
        End Set
    End Property
    ''' <summary>
    ''' BingAvoidmHighways is an entry separate from BingAvoidHighways, also defaulting to 0, and
    ''' has no Here or Google counterpart among these properties.
    ''' </summary>
    Public Shared Property BingAvoidmHighways() As Integer
        Get
            If _BingAvoidmHighways = -1 Then
                If RegistryHelper.GetValue("BingAvoidmHighways") = "" Then RegistryHelper.SetValue("BingAvoidmHighways", 0)
                _BingAvoidmHighways = RegistryHelper.GetValue("BingAvoidmHighways")
            End If
            Return _BingAvoidmHighways
        End Get
        Set(ByVal value As Integer)
            _BingAvoidmHighways = value
            RegistryHelper.SetValue("BingAvoidmHighways", value)
        End Set
    End Property
    ''' <summary>
    ''' The avoid-tolls flags follow the same pattern: one entry per service, each defaulting to 0
    ''' and cached after the first read.
    ''' </summary>
    Public Shared Property BingAvoidTolls() As Integer
        Get
            If _BingAvoidTolls = -1 Then
                If RegistryHelper.GetValue("BingAvoidTolls") = "" Then RegistryHelper.SetValue("BingAvoidTolls", 0)
                _BingAvoidTolls = RegistryHelper.GetValue("BingAvoidTolls")
            End If
            Return _BingAvoidTolls
        End Get
        Set(ByVal value As Integer)
            _BingAvoidTolls = value
            RegistryHelper.SetValue("BingAvoidTolls", value)
        End Set
    End Property
    Public Shared Property HereAvoidTolls() As Integer
        Get
            If _HereAvoidTolls = -1 Then
                If RegistryHelper.GetValue("HereAvoidTolls") = "" Then RegistryHelper.SetValue("HereAvoidTolls", 0)
                _HereAvoidTolls = RegistryHelper.GetValue("HereAvoidTolls")
            End If
            Return _HereAvoidTolls
        End Get
        Set(ByVal value As Integer)
            _HereAvoidTolls = value
            RegistryHelper.SetValue("HereAvoidTolls", value)
        End Set
    End Property
    Public Shared Property GoogleAvoidTolls() As Integer
        Get
            If _GoogleAvoidTolls = -1 Then
                If RegistryHelper.GetValue("GoogleAvoidTolls") = "" Then RegistryHelper.SetValue("GoogleAvoidTolls", 0)
                _GoogleAvoidTolls = RegistryHelper.GetValue("GoogleAvoidTolls")
            End If
            Return _GoogleAvoidTolls
        End Get
        Set(ByVal value As Integer)
            _GoogleAvoidTolls = value
            ' As with every setter here, the registry entry is rewritten immediately after the
            ' cache changes, so both hold the same value once the call returns.
            RegistryHelper.SetValue("GoogleAvoidTolls", value)
        End Set
    End Property

#End Region

End Class
