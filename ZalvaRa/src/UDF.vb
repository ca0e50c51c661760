' Declares the Excel add-in module class, which COM registers under a fixed GUID and ProgID, and
' holds Shared state used across the class: per-feature limits, usage counters, caches and user
' settings. Most settings use one lazy-load pattern. The backing field starts at a sentinel (-1
' for numbers, an empty string for text), and the first Get reads the registry through
' RegistryHelper, writing a default there first if the entry is empty, then caches the value. Set
' updates the field and the registry together. Because the fields are Shared, a loaded value is
' seen by every caller in the process, and a registry change made outside these properties is not
' picked up until the field is back at its sentinel.
Imports Microsoft.Office.Interop
Imports JALRAREN.ZipStream.Utilities

<System.Runtime.InteropServices.Guid("2DDE3FA7-CB18-4362-9666-332349693432"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), _
System.Runtime.InteropServices.ProgId("ZalvaRaCF.Connect")> _
Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Container that InitializeComponent creates and Dispose releases; it stays Nothing only if
    ''' construction fails before InitializeComponent runs.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Public Shared DB_Last As Integer
    ''' <summary>
    ''' These six limits are private Shared Integers that all start at 500, so only members of this
    ''' class can read or change them.
    ''' </summary>
    Private Shared ZipCodeDemoLimit As Integer = 500
    Private Shared ClosestZipDemoLimit As Integer = 500
    Private Shared DistanceCountDemoLimit As Integer = 500
    Private Shared UniversalDemoLimit As Integer = 500
    Private Shared HereDemoLimit As Integer = 500
    Private Shared GoogleDemoLimit As Integer = 500

    ''' <summary>
    ''' Shared Long counters start at 0 when the type loads and keep running for the whole process,
    ''' not per workbook or per instance.
    ''' </summary>
    Private Shared ZipCode_cnt As Long
    Private Shared DistanceCount As Long
    Private Shared ClosestZip_cnt As Long

    ''' <summary>
    ''' Microsoft.VisualBasic.Collection instances are created once at type initialisation and
    ''' shared by every instance. They are 1-based and, when items are added with a key, they refuse
    ''' a duplicate key by throwing.
    ''' </summary>
    Public Shared ZipCodeDataCache As New Collection
    Public Shared DistanceCache As New Collection
    Public Shared DistanceCacheDemo As New Collection
    Public Shared ClosestZipCacheDemo As New Collection

    ''' <summary>
    ''' Typed Object, so any calls made through these fields are late-bound and resolved only at run
    ''' time.
    ''' </summary>
    Public Shared objappMP As Object
    Public Shared objDrvProf As Object
    Private Shared MapPoint_Global As Integer


    Public Shared MPCalc_num As Long
    Public Shared BingCalc_num As Long
    Public Shared MPVersion_Val As Integer
    Public Shared MTVersion_Val As Integer


    ''' <summary>
    ''' Multiply miles by KM to get kilometres and divide kilometres by KM to get miles. For
    ''' example, 10 mi * 1.609344 = 16.09344 km, and 16.09344 / 1.609344 = 10 mi.
    ''' </summary>
    Public Const KM As Double = 1.609344 'kilometers per mi

    Public Shared _Canada_flg As Boolean
    Public Shared Radius_set As Integer
    Public Shared Radius_Len As Long
    Public Shared _IsRegistered As Boolean
    Public Shared _HasPremiumDataTables As Boolean
    Public Shared _HasTractData As Boolean
    Public Shared _DataProvided As String 'The data provided
    Public Shared MaptitudeChecked As Boolean


    Private Shared FindZip_cnt As Long
    Private Shared Drive_cnt As Long
    Private Shared DriveB_cnt As Long
    Private Shared DriveMT_cnt As Long
    Private Shared Find_cnt As Long
    Private Shared Bing_cnt As Long
    Private Shared D2WP_cnt As Long
    Private Shared Closest_cnt As Long
    Private Shared Radius_cnt As Long
    Private Shared ZipList_cnt As Long
    ''' <summary>
    ''' The -1 start value means the setting has not been loaded yet. Numeric fields below test for
    ''' exactly -1 and string fields test for "" to decide whether to go to the registry.
    ''' </summary>
    Public Shared _BingDirArray As Integer = -1 '1 if list selected, 0 if not
    Public Shared _HereDirArray As Integer = -1
    Public Shared _GoogleDirArray As Integer = -1
    Public Shared _DirArray As Integer = -1
    Public Shared _MapStyle As Integer = -1
    Public Shared _HereMapStyle As Integer = -1
    Public Shared _GoogleMapStyle As Integer = -1
    Public Shared _HereMapSize As Integer = -1
    Public Shared _GoogleMapSize As Integer = -1
    Public Shared _MapSize As Integer = -1
    Public Shared _WayPointList As Integer = -1
    Public Shared _SummaryMap As Integer = -1
    Public Shared _BingWayPointList As Integer = -1
    Public Shared _HereWayPointList As Integer = -1
    Public Shared _GoogleWayPointList As Integer = -1
    Public Shared _BingSummaryMap As Integer = -1
    Public Shared _HereSummaryMap As Integer = -1
    Public Shared _GoogleSummaryMap As Integer = -1
    Public Shared _MapPoint As Integer = -1
    Public Shared _MPSet As Integer = -1
    Public Shared _MPRestart As Integer = -1
    ''' <summary>
    ''' Double sentinels are compared with = -1; this works because -1 is stored exactly as a
    ''' Double, so an unloaded field always matches.
    ''' </summary>
    Public Shared _RestartNum As Double = -1
    Public Shared _InterstateHighway As Double = -1
    Public Shared _LimitedAccess As Double = -1
    Public Shared _OtherHighway As Double = -1
    Public Shared _ArterialRoads As Double = -1
    Public Shared _Streets As Double = -1
    Public Shared _RoadILA As Double = -1
    Public Shared _RoadOH As Double = -1
    Public Shared _RoadAR As Double = -1
    Public Shared _RoadTR As Double = -1
    Public Shared _CityMPG As Double = -1
    Public Shared _HighwayMPG As Double = -1
    Public Shared _CityUnits As Integer = -1
    Public Shared _CostType As Integer = -1
    Public Shared _CostUnits As Integer = -1
    Public Shared _CostFuel As Double = -1
    Public Shared _CostFixedRate As Double = -1
    Public Shared _StopFor As Integer = -1
    Public Shared _StopTime As Integer = -1
    Public Shared _StartTime As String = ""
    Public Shared _BingStartTime As String = ""
    Public Shared _EndTime As String = ""
    Public Shared _StopAfter As String = ""
    Public Shared _Flexibility As String = ""
    Public Shared _FuelWarn As Integer = -1
    Public Shared _Fueltype As Integer = -1
    Public Shared _TankCapacity As Double = -1
    Public Shared _FuelStart As Double = -1
    Public Shared _TankWarn As Double = -1
    Public Shared _RouteOptimize As Integer = -1
    Public Shared _UseBing As Integer = -1
    Public Shared _RouteOptimizeBing As Integer = -1
    Public Shared _RouteOptimizeHere As Integer = -1
    Public Shared _RouteOptimizeGoogle As Integer = -1
    Public Shared _FixedEndBing As Integer = -1
    Public Shared _FixedEndHere As Integer = -1
    Public Shared _FixedEndGoogle As Integer = -1
    Public Shared _LoopMaptitude As Integer = -1
    Public Shared _WaitFor As Integer = -1
    Public Shared _StopWait As String = ""
    Public Shared _Bitness As String = ""
    Public Shared _UserDataFeeds As String = ""
    Public Shared _ComputerID As String = ""
    Public Shared _DataWarn As Integer = -1
    Public Shared _DataWarnDate As String = ""
    Public Shared _DataLastUpdate As String = ""
    Public Shared _FieldLocations As String = ""
    Public Shared _UseFormatting As Integer = -1
    Public Shared _ShowRowHeadings As Integer = -1
    Public Shared _IndexListOrientation As String = ""
    Public Shared _InsertType As Integer = -1
    ''' <summary>
    ''' Key fields start as "Not Set" rather than "", so the empty-string sentinel checks used by
    ''' the string properties do not apply to them.
    ''' </summary>
    Public Shared _BingMapsKey As String = "Not Set"
    ''' <summary>
    ''' These fields have no As clause. Option Infer covers only local variables, so these fields
    ''' are typed Object and hold a boxed Integer -1.
    ''' </summary>
    Public Shared _BingAvoidHighways = -1
    Public Shared _HereAvoidHighways = -1
    Public Shared _GoogleAvoidHighways = -1
    Public Shared _BingAvoidmHighways = -1

    Public Shared _BingAvoidTolls = -1
    Public Shared _HereAvoidTolls = -1
    Public Shared _GoogleAvoidTolls = -1
    Public Shared _BingAvoidmTolls = -1
    Public Shared _BingValidateWP = -1
    Public Shared _HereValidateWP = -1
    Public Shared _GoogleValidateWP = -1

    Public Shared _JALRARENGeoDataKey As String = "Not Set"
    Public Shared _HereApiKey As String = "Not Set"
    ''' <summary>
    ''' Short rather than Integer, so any value assigned here must fit in -32768 to 32767.
    ''' </summary>
    Private Shared _HereTimeAwareRouting As Short = -1
    Private Shared _GoogleTimeAwareRouting As Short = -1
    Public Shared _GoogleApiKey As String = "Not Set"

    ''' <summary>
    ''' License and key-status flags default to False until code assigns them; nothing in this file
    ''' reads them from the registry.
    ''' </summary>
    Public Shared _IsSiteLicense As Boolean
    Public Shared _CustomerID As Integer
    Public Shared _JALRARENGeoDataKeyDenied As Boolean
    Public Shared _JALRARENGeoDataKeyInactive As Boolean
    Public Shared _JALRARENGeoDataKeyLimitReached As Boolean


    'Radius_set identifies if the radius function has been used for distance calcs
    'Radius_Len is the calculated radius in miles

    Private Shared HereApi_cnt As Long
    Private Shared HereRoute_cnt As Long

    Private Shared GoogleApi_cnt As Long
    Private Shared GoogleRoute_cnt As Long

    ''' <summary>
    ''' A second, separately named set of settings with the same sentinels. Changing one of these
    ''' never changes the similarly named field in the earlier set, and some names here (the highway
    ''' and road fields) have no direct counterpart above.
    ''' </summary>
    Public Shared _RoadILAMaptitude As Double = -1
    Public Shared _RoadOHMaptitude As Double = -1
    Public Shared _RoadARMaptitude As Double = -1
    Public Shared _RoadTRMaptitude As Double = -1
    Public Shared _FuelStartMaptitude As Double = -1
    Public Shared _TankWarnMaptitude As Double = -1
    Public Shared _TankCapacityMaptitude As Double = -1
    Public Shared _StartTimeMaptitude As String = ""
    Public Shared _EndTimeMaptitude As String = ""
    Public Shared _FlexibilityMaptitude As String = ""
    Public Shared _StopAfterMaptitude As String = ""
    Public Shared _StopWaitMaptitude As String = ""
    Private Shared _RouteOptimizeMaptitude As Integer = -1
    Private Shared _FixedEndPointMaptitude As Integer = -1
    Public Shared _CityUnitsMaptitude As Integer = -1
    Public Shared _CostUnitsMaptitude As Integer = -1
    Public Shared _CityMPGMaptitude As Double = -1
    Public Shared _HighwayMPGMaptitude As Double = -1
    Public Shared _CostFixedRateMaptitude As Double = -1
    Public Shared _CostFuelMaptitude As Double = -1
    Public Shared _MajorHighwayMaptitude As Double = -1
    Public Shared _SecondaryHighwayMaptitude As Double = -1
    Public Shared _LocalHighwayMaptitude As Double = -1
    Public Shared _ArterialRoadsMaptitude As Double = -1
    Public Shared _LocalRoadsMaptitude As Double = -1
    Public Shared _FueltypeMaptitude As Integer = -1
    Public Shared _CostTypeMaptitude As Integer = -1
    Public Shared _SummaryMapMaptitude As Integer = -1
    Public Shared _WayPointListMaptitude As Integer = -1
    Public Shared _DirArrayMaptitude As Integer = -1
    Public Shared _MaptitudeSet As Integer = -1
    Public Shared _StopForMaptitude As Integer = -1
    Public Shared _StopTimeMaptitude As Integer = -1
    Public Shared _WaitForMaptitude As Integer = -1
    Public Shared _FuelWarnMaptitude As Integer = -1
    ''' <summary>
    ''' Explicitly False, unlike the sentinel fields, so it has no 'not loaded' state.
    ''' </summary>
    Public Shared _HasMaptitude As Boolean = False
    Public Shared Maptitude_cnt As Long


    ''' <summary>
    ''' The handler body is empty, so add-in initialisation does no work here. All settings load
    ''' lazily on their first property read instead.
    ''' </summary>
    Private Sub UDF_AddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.AddinInitialize

    End Sub

#Region " VSTO autogenerated code "

    ''' <summary>
    ''' The base constructor must run before InitializeComponent, because the component container is
    ''' created only after the add-in module base is set up.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()

        'This call is required by the Component
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The Finally block makes sure the base class Dispose runs even if disposing the container
    ''' throws. The container is disposed only when disposing is True, that is, when called from
    ''' code and not from a finaliser.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Runs during COM registration of the assembly and passes the type to the add-in library,
    ''' which does the host-side registration. AddinUnregister below is its counterpart on
    ''' unregistration.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()> Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXExcelAddinModule.ADXExcelAddinRegister(t)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXExcelAddinModule.ADXExcelAddinUnregister(t)
    End Sub
#End Region


    ''' <summary>
    ''' Casts the host object to Excel's application interface. CType throws InvalidCastException if
    ''' the host is not Excel, and returns Nothing if HostApplication is Nothing.
    ''' </summary>
    Public ReadOnly Property ExcelApp() As Excel._Application
        Get
            Return CType(HostApplication, Excel._Application)
        End Get
    End Property

    ''' <summary>
    ''' DataProvided, ComputerID and CustomerID are plain wrappers over their Shared fields, with no
    ''' registry access and no default.
    ''' </summary>
    Public Shared Property DataProvided() As String
        Get
            Return _DataProvided
        End Get
        Set(ByVal Value As String)
            _DataProvided = Value
        End Set
    End Property

    Public Shared Property ComputerID() As String
        Get
            Return _ComputerID
        End Get
        Set(ByVal Value As String)
            _ComputerID = Value
        End Set
    End Property

    Public Shared Property CustomerID() As Integer
        Get
            Return _CustomerID
        End Get
        Set(ByVal Value As Integer)
            _CustomerID = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the plain wrappers above, the first Get can write to the registry: if the
    ''' UserDataFeeds entry is empty it stores "Basic" and then returns it.
    ''' </summary>
    Public Shared Property UserDataFeeds() As String
        Get
            If UDF._UserDataFeeds = "" Then
                If RegistryHelper.GetValue("UserDataFeeds") = "" Then RegistryHelper.SetValue("UserDataFeeds", "Basic")
                UDF._UserDataFeeds = RegistryHelper.GetValue("UserDataFeeds")
            End If
            Return UDF._UserDataFeeds
        End Get
        Set(ByVal Value As String)
            ' Setting "" clears the cache as well as the registry entry. For example, after
            ' Set(""), the next Get finds both empty, writes "Basic" and returns "Basic".
            UDF._UserDataFeeds = Value
            RegistryHelper.SetValue("UserDataFeeds", Value)
        End Set
    End Property

    ''' <summary>
    ''' IsRegistered, IsSiteLicense, HasPremiumDataTables and HasTractData keep their state only in
    ''' memory. They return False until something assigns them in this process.
    ''' </summary>
    Public Shared Property IsRegistered() As Boolean
        Get
            Return _IsRegistered
        End Get
        Set(ByVal Value As Boolean)
            _IsRegistered = Value
        End Set
    End Property
    Public Shared Property IsSiteLicense() As Boolean
        Get
            Return _IsSiteLicense
        End Get
        Set(ByVal Value As Boolean)
            _IsSiteLicense = Value
        End Set
    End Property


    Public Shared Property HasPremiumDataTables() As Boolean
        Get
            Return _HasPremiumDataTables
        End Get
        Set(ByVal Value As Boolean)
            _HasPremiumDataTables = Value
        End Set
    End Property

    Public Shared Property HasTractData() As Boolean
        Get
            Return _HasTractData
        End Get
        Set(ByVal Value As Boolean)
            _HasTractData = Value
        End Set
    End Property

    ''' <summary>
    ''' An instance property over a Shared field, so every instance shares one value. When the field
    ''' is empty the getter fills in "32" (CStr(32)), and nothing else in this file assigns it.
    ''' </summary>
    Public ReadOnly Property Bitness() As String
        Get
            If _Bitness = "" Then _Bitness = CStr(32)
            Return _Bitness
        End Get
    End Property

    Public Shared Property Canada_flg() As Boolean
        'returns TRUE if country is Canada
        Get
            Return _Canada_flg
        End Get
        Set(ByVal Value As Boolean)
            _Canada_flg = Value
        End Set
    End Property

    ''' <summary>
    ''' StopWait is kept as a string and is not parsed here. Its default, "12:15:00 AM", is written
    ''' to the registry on the first Get if the entry is empty.
    ''' </summary>
    Public Shared Property StopWait() As String
        'gets StopWait setting
        Get
            If _StopWait = "" Then
                If RegistryHelper.GetValue("StopWait") = "" Then RegistryHelper.SetValue("StopWait", "12:15:00 AM")
                _StopWait = RegistryHelper.GetValue("StopWait")
            End If
            Return _StopWait
        End Get
        Set(ByVal Value As String)
            _StopWait = Value
            RegistryHelper.SetValue("StopWait", Value)
        End Set
    End Property

    Public Shared Property WaitFor() As Integer
        'Gets WaitFor setting
        Get
            ' Only an empty registry entry gets the default 0. Any other non-numeric text reaches
            ' CInt, which throws InvalidCastException, and the field stays -1, so the next Get
            ' tries again.
            If _WaitFor = -1 Then
                If RegistryHelper.GetValue("WaitFor") = "" Then RegistryHelper.SetValue("WaitFor", CStr(0))
                _WaitFor = CInt(RegistryHelper.GetValue("WaitFor"))
            End If
            Return _WaitFor
        End Get
        Set(ByVal Value As Integer)
            _WaitFor = Value
            RegistryHelper.SetValue("WaitFor", CStr(Value))
        End Set
    End Property

    Public Shared Property RouteOptimize() As Integer
        'gets Route Optimization setting
        Get
            ' If the field was set to -1, it cannot be told apart from 'not loaded'. Each Get then
            ' rereads the registry, finds "-1", which is numeric, and returns -1 again after a
            ' registry round trip.
            If _RouteOptimize = -1 Then
                ' The default 1 is written when the entry is empty or not numeric. For example,
                ' "abc" fails IsNumeric, so "1" is stored and the Get returns 1. Or evaluates both
                ' sides, so GetValue runs twice even when the first test is already True. A
                ' numeric decimal such as "2.6" passes, and CInt rounds it to 3.
                If RegistryHelper.GetValue("RouteOptimize") = "" Or IsNumeric(RegistryHelper.GetValue("RouteOptimize")) = False Then RegistryHelper.SetValue("RouteOptimize", CStr(1))
                _RouteOptimize = CInt(RegistryHelper.GetValue("RouteOptimize"))
            End If
            Return _RouteOptimize
        End Get
        Set(ByVal Value As Integer)
            _RouteOptimize = Value
            RegistryHelper.SetValue("RouteOptimize", CStr(Value))
        End Set
    End Property

    Public Shared Property UseBing() As Integer
        'gets UseBing setting
        Get
            If _UseBing = -1 Then
                ' Same guarded pattern as RouteOptimize, under the UseBing key, with a default of
                ' 1 for empty or non-numeric entries.
                If RegistryHelper.GetValue("UseBing") = "" Or IsNumeric(RegistryHelper.GetValue("UseBing")) = False Then RegistryHelper.SetValue("UseBing", CStr(1))
                _UseBing = CInt(RegistryHelper.GetValue("UseBing"))
            End If
            Return _UseBing
        End Get
        Set(ByVal Value As Integer)
            _UseBing = Value
            RegistryHelper.SetValue("UseBing", CStr(Value))
        End Set
    End Property

    Public Shared Property RouteOptimizeBing() As Integer
        'gets Bing Route Optimization setting
        Get
            If _RouteOptimizeBing = -1 Then
                ' Same guarded pattern as RouteOptimize under its own key. RouteOptimizeHere and
                ' RouteOptimizeGoogle below repeat it, each also defaulting to 1, and each reads
                ' and writes only its own key, so they change independently.
                If RegistryHelper.GetValue("RouteOptimizeBing") = "" Or IsNumeric(RegistryHelper.GetValue("RouteOptimizeBing")) = False Then RegistryHelper.SetValue("RouteOptimizeBing", CStr(1))
                _RouteOptimizeBing = CInt(RegistryHelper.GetValue("RouteOptimizeBing"))
            End If
            Return _RouteOptimizeBing
        End Get
        Set(ByVal Value As Integer)
            _RouteOptimizeBing = Value
            RegistryHelper.SetValue("RouteOptimizeBing", CStr(Value))
        End Set
    End Property

    Public Shared Property RouteOptimizeHere() As Integer
        'gets Here Route Optimization setting
        Get
            If _RouteOptimizeHere = -1 Then
                If RegistryHelper.GetValue("RouteOptimizeHere") = "" Or IsNumeric(RegistryHelper.GetValue("RouteOptimizeHere")) = False Then RegistryHelper.SetValue("RouteOptimizeHere", CStr(1))
                _RouteOptimizeHere = CInt(RegistryHelper.GetValue("RouteOptimizeHere"))
            End If
            Return _RouteOptimizeHere
        End Get
        Set(ByVal Value As Integer)
            _RouteOptimizeHere = Value
            RegistryHelper.SetValue("RouteOptimizeHere", CStr(Value))
        End Set
    End Property

    Public Shared Property RouteOptimizeGoogle() As Integer
        'gets Google Route Optimization setting
        Get
            If _RouteOptimizeGoogle = -1 Then
                If RegistryHelper.GetValue("RouteOptimizeGoogle") = "" Or IsNumeric(RegistryHelper.GetValue("RouteOptimizeGoogle")) = False Then RegistryHelper.SetValue("RouteOptimizeGoogle", CStr(1))
                _RouteOptimizeGoogle = CInt(RegistryHelper.GetValue("RouteOptimizeGoogle"))
            End If
            Return _RouteOptimizeGoogle
        End Get
        Set(ByVal Value As Integer)
            _RouteOptimizeGoogle = Value
            RegistryHelper.SetValue("RouteOptimizeGoogle", CStr(Value))
        End Set
    End Property


    Public Shared Property FixedEndBing() As Integer
        'gets Fixed End Point setting
        Get
            If _FixedEndBing = -1 Then
                ' FixedEndBing, FixedEndHere and FixedEndGoogle each default to 1 under their own
                ' key, and non-numeric text is replaced with 1 before CInt runs.
                If RegistryHelper.GetValue("FixedEndBing") = "" Or IsNumeric(RegistryHelper.GetValue("FixedEndBing")) = False Then RegistryHelper.SetValue("FixedEndBing", CStr(1))
                _FixedEndBing = CInt(RegistryHelper.GetValue("FixedEndBing"))
            End If
            Return _FixedEndBing
        End Get
        Set(ByVal Value As Integer)
            _FixedEndBing = Value
            RegistryHelper.SetValue("FixedEndBing", CStr(Value))
        End Set
    End Property

    Public Shared Property FixedEndHere() As Integer
        'gets Fixed End Point setting
        Get
            If _FixedEndHere = -1 Then
                If RegistryHelper.GetValue("FixedEndHere") = "" Or IsNumeric(RegistryHelper.GetValue("FixedEndHere")) = False Then RegistryHelper.SetValue("FixedEndHere", CStr(1))
                _FixedEndHere = CInt(RegistryHelper.GetValue("FixedEndHere"))
            End If
            Return _FixedEndHere
        End Get
        Set(ByVal Value As Integer)
            _FixedEndHere = Value
            RegistryHelper.SetValue("FixedEndHere", CStr(Value))
        End Set
    End Property
    Public Shared Property FixedEndGoogle() As Integer
        'gets Fixed End Point setting
        Get
            If _FixedEndGoogle = -1 Then
                If RegistryHelper.GetValue("FixedEndGoogle") = "" Or IsNumeric(RegistryHelper.GetValue("FixedEndGoogle")) = False Then RegistryHelper.SetValue("FixedEndGoogle", CStr(1))
                _FixedEndGoogle = CInt(RegistryHelper.GetValue("FixedEndGoogle"))
            End If
            Return _FixedEndGoogle
        End Get
        Set(ByVal Value As Integer)
            _FixedEndGoogle = Value
            RegistryHelper.SetValue("FixedEndGoogle", CStr(Value))
        End Set
    End Property

    Public Shared Property LoopMaptitude() As Integer
        'gets Maptitude Loop setting
        Get
            If _LoopMaptitude = -1 Then
                ' Unlike the route and fixed-end settings, LoopMaptitude defaults to 0, written
                ' when the entry is empty or not numeric.
                If RegistryHelper.GetValue("LoopMaptitude") = "" Or IsNumeric(RegistryHelper.GetValue("LoopMaptitude")) = False Then RegistryHelper.SetValue("LoopMaptitude", CStr(0))
                _LoopMaptitude = CInt(RegistryHelper.GetValue("LoopMaptitude"))
            End If
            Return _LoopMaptitude
        End Get
        Set(ByVal Value As Integer)
            _LoopMaptitude = Value
            RegistryHelper.SetValue("LoopMaptitude", CStr(Value))
        End Set
    End Property

    Public Shared Property TankWarn() As Double
        'gets Tank Warn setting
        Get
            If _TankWarn = -1 Then
                ' The default is written with CStr, which formats the number using the current
                ' culture. The value is then read back through GetValueIntl instead of GetValue,
                ' as the other Double settings in this file do, before CDbl converts it.
                If RegistryHelper.GetValue("TankWarn") = "" Then RegistryHelper.SetValue("TankWarn", CStr(0.3))
                _TankWarn = CDbl(RegistryHelper.GetValueIntl("TankWarn"))
            End If
            Return _TankWarn
        End Get
        Set(ByVal Value As Double)
            _TankWarn = Value
            ' The Set path writes CStr(Value) with plain SetValue, so what is stored follows the
            ' current culture's number format.
            RegistryHelper.SetValue("TankWarn", CStr(Value))
        End Set
    End Property
    Public Shared Property FuelStart() As Double
        'gets Fuel Start setting
        Get
            If _FuelStart = -1 Then
                ' CStr(1.0) produces "1", so the stored default has no decimal part.
                If RegistryHelper.GetValue("FuelStart") = "" Then RegistryHelper.SetValue("FuelStart", CStr(1.0))
                _FuelStart = CDbl(RegistryHelper.GetValueIntl("FuelStart"))
            End If
            Return _FuelStart
        End Get
        Set(ByVal Value As Double)
            _FuelStart = Value
            RegistryHelper.SetValue("FuelStart", CStr(Value))
        End Set
    End Property
    Public Shared Property TankCapacity() As Double
        'gets Tank Capacity setting
        Get
            If _TankCapacity = -1 Then
                ' The default tank capacity, 15, is written as "15" and read back as a Double
                ' through GetValueIntl.
                If RegistryHelper.GetValue("TankCapacity") = "" Then RegistryHelper.SetValue("TankCapacity", CStr(15))
                _TankCapacity = CDbl(RegistryHelper.GetValueIntl("TankCapacity"))
            End If
            Return _TankCapacity
        End Get
        Set(ByVal Value As Double)
            _TankCapacity = Value
            RegistryHelper.SetValue("TankCapacity", CStr(Value))
        End Set
    End Property

    Public Shared Property FuelType() As Integer
        'gets FuelType setting
        Get
            If _Fueltype = -1 Then
                ' Only an empty entry gets the default 2. There is no IsNumeric guard here, so
                ' non-numeric text makes CInt throw and leaves the field at -1.
                If RegistryHelper.GetValue("FuelType") = "" Then RegistryHelper.SetValue("FuelType", CStr(2))
                _Fueltype = CInt(RegistryHelper.GetValue("FuelType"))
            End If
            Return _Fueltype
        End Get
        Set(ByVal Value As Integer)
            _Fueltype = Value
            RegistryHelper.SetValue("FuelType", CStr(Value))
        End Set
    End Property

    Public Shared Property FuelWarn() As Integer
        'gets FuelWarn setting
        Get
            If _FuelWarn = -1 Then
                ' An empty entry gets the default 0. As with FuelType, non-numeric text makes CInt
                ' throw rather than being replaced.
                If RegistryHelper.GetValue("FuelWarn") = "" Then RegistryHelper.SetValue("FuelWarn", CStr(0))
                _FuelWarn = CInt(RegistryHelper.GetValue("FuelWarn"))
            End If
            Return _FuelWarn
        End Get
        Set(ByVal Value As Integer)
            _FuelWarn = Value
            RegistryHelper.SetValue("FuelWarn", CStr(Value))
        End Set
    End Property
    Public Shared Property Flexibility() As String
        'gets Flexibility setting
        Get
            If _Flexibility = "" Then
                ' The text "1/4 hour" is stored and returned as is. Any meaning it has comes from
                ' whatever reads this string.
                If RegistryHelper.GetValue("Flexibility") = "" Then RegistryHelper.SetValue("Flexibility", "1/4 hour")
                _Flexibility = RegistryHelper.GetValue("Flexibility")
            End If
            Return _Flexibility
        End Get
        Set(ByVal Value As String)
            _Flexibility = Value
            RegistryHelper.SetValue("Flexibility", Value)
        End Set
    End Property

    Public Shared Property StopAfter() As String
        'gets Stop After setting
        Get
            If _StopAfter = "" Then
                ' StopAfter stays a string. "4:00 AM" is written only when the registry entry is
                ' empty, and no time parsing or validation happens here.
                If RegistryHelper.GetValue("StopAfter") = "" Then RegistryHelper.SetValue("StopAfter", "4:00 AM")
                _StopAfter = RegistryHelper.GetValue("StopAfter")
            End If
            Return _StopAfter
        End Get
        Set(ByVal Value As String)
            _StopAfter = Value
            RegistryHelper.SetValue("StopAfter", Value)
        End Set
    End Property

    Public Shared Property EndTime() As String
        'gets EndTime setting
        Get
            If _EndTime = "" Then
                ' The time settings (EndTime, StartTime, BingStartTime) are stored as text. A
                ' value set to "" empties the cache, so the next Get writes the default back.
                If RegistryHelper.GetValue("EndTime") = "" Then RegistryHelper.SetValue("EndTime", "5:00:00 PM")
                _EndTime = RegistryHelper.GetValue("EndTime")
            End If
            Return _EndTime
        End Get
        Set(ByVal Value As String)
            _EndTime = Value
            RegistryHelper.SetValue("EndTime", Value)
        End Set
    End Property

    Public Shared Property StartTime() As String
        'gets StartTime setting
        Get
            If _StartTime = "" Then
                ' StartTime and BingStartTime use different registry keys with the same default
                ' "9:00:00 AM", so they can be set independently.
                If RegistryHelper.GetValue("StartTime") = "" Then RegistryHelper.SetValue("StartTime", "9:00:00 AM")
                _StartTime = RegistryHelper.GetValue("StartTime")
            End If
            Return _StartTime
        End Get
        Set(ByVal Value As String)
            _StartTime = Value
            RegistryHelper.SetValue("StartTime", Value)
        End Set
    End Property

    Public Shared Property BingStartTime() As String
        'gets BingStartTime setting
        Get
            If _BingStartTime = "" Then
                If RegistryHelper.GetValue("BingStartTime") = "" Then RegistryHelper.SetValue("BingStartTime", "9:00:00 AM")
                _BingStartTime = RegistryHelper.GetValue("BingStartTime")
            End If
            Return _BingStartTime
        End Get
        Set(ByVal Value As String)
            _BingStartTime = Value
            RegistryHelper.SetValue("BingStartTime", Value)
        End Set
    End Property

    Public Shared Property StopTime() As Integer
        'Gets StopTime setting
        Get
            If _StopTime = -1 Then
                ' An empty entry gets the default 15. Non-numeric text makes CInt throw
                ' InvalidCastException, because this property has no IsNumeric guard.
                If RegistryHelper.GetValue("StopTime") = "" Then RegistryHelper.SetValue("StopTime", CStr(15))
                _StopTime = CInt(RegistryHelper.GetValue("StopTime"))
            End If
            Return _StopTime
        End Get
        Set(ByVal Value As Integer)
            _StopTime = Value
            RegistryHelper.SetValue("StopTime", CStr(Value))
        End Set
    End Property

    Public Shared Property StopFor() As Integer
        'gets Stop For setting
        Get
            If _StopFor = -1 Then
                ' StopFor defaults to 0, and an empty entry is the only case that triggers the
                ' default.
                If RegistryHelper.GetValue("StopFor") = "" Then RegistryHelper.SetValue("StopFor", CStr(0))
                _StopFor = CInt(RegistryHelper.GetValue("StopFor"))
            End If
            Return _StopFor
        End Get
        Set(ByVal Value As Integer)
            _StopFor = Value
            RegistryHelper.SetValue("StopFor", CStr(Value))
        End Set
    End Property

    Public Shared Property CostFixedRate() As Double
        'gets Cost Fixed Rate setting
        Get
            If _CostFixedRate = -1 Then
                ' The default 0.55 is formatted by CStr for the current culture and read back
                ' through GetValueIntl, like the other Double settings.
                If RegistryHelper.GetValue("CostFixedRate") = "" Then RegistryHelper.SetValue("CostFixedRate", CStr(0.55))
                _CostFixedRate = CDbl(RegistryHelper.GetValueIntl("CostFixedRate"))
            End If
            Return _CostFixedRate
        End Get
        Set(ByVal Value As Double)
            _CostFixedRate = Value
            RegistryHelper.SetValue("CostFixedRate", CStr(Value))
        End Set
    End Property

    Public Shared Property CostFuel() As Double
        'gets Cost Fuel setting
        Get
            If _CostFuel = -1 Then
                ' CostFuel defaults to 2.75. As with every sentinel-based Double here, a stored -1
                ' would force a registry read on each Get.
                If RegistryHelper.GetValue("CostFuel") = "" Then RegistryHelper.SetValue("CostFuel", CStr(2.75))
                _CostFuel = CDbl(RegistryHelper.GetValueIntl("CostFuel"))
            End If
            Return _CostFuel
        End Get
        Set(ByVal Value As Double)
            _CostFuel = Value
            RegistryHelper.SetValue("CostFuel", CStr(Value))
        End Set
    End Property

    Public Shared Property CostUnits() As Integer
        'gets Cost Units setting
        Get
            If _CostUnits = -1 Then
                ' CostUnits defaults to 2 when the entry is empty, and any other text goes
                ' straight to CInt.
                If RegistryHelper.GetValue("CostUnits") = "" Then RegistryHelper.SetValue("CostUnits", CStr(2))
                _CostUnits = CInt(RegistryHelper.GetValue("CostUnits"))
            End If
            Return _CostUnits
        End Get
        Set(ByVal Value As Integer)
            _CostUnits = Value
            RegistryHelper.SetValue("CostUnits", CStr(Value))
        End Set
    End Property

    Public Shared Property CostType() As Integer
        'gets Cost Type Setting
        Get
            If _CostType = -1 Then
                ' CostType defaults to 0. Setting it writes the registry at once, so the value is
                ' still there after the process ends.
                If RegistryHelper.GetValue("CostType") = "" Then RegistryHelper.SetValue("CostType", CStr(0))
                _CostType = CInt(RegistryHelper.GetValue("CostType"))
            End If
            Return _CostType
        End Get
        Set(ByVal Value As Integer)
            _CostType = Value
            RegistryHelper.SetValue("CostType", CStr(Value))
        End Set
    End Property
End Class
