' Runs the Excel add-in's lifecycle: COM registration hooks, typed access to the host Excel
' application and to shared session objects, and the startup sequence run each time the add-in
' initializes. Startup first runs the data-folder and version upgrade steps. It then creates the
' licensing and feed objects in the shared UserSession and copies registration state from a
' TrialWarning into UDF. Next it builds the mapping service clients from registry keys, sets
' service availability for trial users, loads feeds and settings, and probes for specific feeds to
' set UDF flags. Finally it sets session defaults and enables features from licensing; any
' exception after the upgrade calls ends Startup and is shown in a message box.
Imports Office = Microsoft.Office.Core
Imports AddinExpress.MSO

Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports AddinExpress.XL
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Excel
Imports AddinExpress.MSO.ADXRibbonXMLVersion

Imports JALRAREN.ZipStream.DataClient.Banner
Imports JALRAREN.ZipStream.DataClient

Imports JALRAREN.ZipStream.DataClient.Export
Imports JALRAREN.ZipStream.DataClient.Matching
Imports JALRAREN.ZipStream.DataClient.Services
Imports JALRAREN.ZipStream.Maptitude

Imports JALRAREN.Data

Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.ESRI_MapPoint
Imports System.Data.OleDb
Imports JALRAREN.Business.ZipStream
Imports JALRAREN.Business
Imports JALRAREN.ZipStream.DataClient.Maps

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Creates the container on the first call only, so later calls return the same instance.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        Return components
    End Function

    ''' <summary>
    ''' Called during COM registration of the assembly; the add-in library does the actual
    ''' registration.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()>
    Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()>
    Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
    End Sub

    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

    ''' <summary>
    ''' Hides the base property and casts the base instance to this class, so callers get the
    ''' add-in's own members without casting.
    ''' </summary>
    Public Shared Shadows ReadOnly Property CurrentInstance() As AddinModule
        Get
            Return CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property

    ''' <summary>
    ''' Exposes HostApplication as the Excel application interface used throughout Startup.
    ''' </summary>
    Public ReadOnly Property ExcelApp As Excel._Application
        Get
            Return HostApplication
        End Get
    End Property

    ' AddinModule is initializated for every new instance of Excel
    ' Use this event to add you own initialization code.
    ' Remember, this is a new instance of the AddinModule.
    Private Sub AddinModule_AddinInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AddinInitialize
        ' Runs once per initialization, so each new module instance rebuilds the shared
        ' UserSession state.
        Startup()
    End Sub

    ' AddinModule is finalized 
    Private Sub AddinModule_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub

    Private Sub adxExcelEvents_NewWorkbook(ByVal sender As Object, ByVal hostObj As Object)
        ExcelApp.Cursor = XlMousePointer.xlWait

        Try

        Catch ex As Exception

        Finally

            ' Restores the normal cursor whether or not the Try block throws.
            ExcelApp.Cursor = XlMousePointer.xlDefault

        End Try
    End Sub

    ''' <summary>
    ''' Returns UserSession's shared object, which is Nothing until Startup assigns it.
    ''' </summary>
    Public Function FeedManager() As FeedManager
        Return UserSession.FeedManager
    End Function

    Public Function Licensing() As Licensing
        Return UserSession.Licensing
    End Function

    ''' <summary>
    ''' The upgrade calls sit outside the Try, so an exception from them reaches the caller instead
    ''' of the message box.
    ''' </summary>
    Public Sub Startup()
        JALRAREN.ZipStream.Utilities.VersionUpgrades.UpdateDataFolderFromApplicationData()
        JALRAREN.ZipStream.Utilities.VersionUpgrades.UpdateDataFolderFromCommonDocuments()
        JALRAREN.ZipStream.Utilities.VersionUpgrades.Version21Update()
        JALRAREN.ZipStream.Utilities.VersionUpgrades.Version22Update()
        JALRAREN.ZipStream.Utilities.VersionUpgrades.Version552Update()

        Try
            ' Must be assigned first, because Me.Licensing reads UserSession.Licensing on the
            ' following lines.
            UserSession.Licensing = New Licensing
            UserSession.HasMaptitude = Me.Licensing.HasMaptitude
            UserSession.MaptitudeDemoExpired = Me.Licensing.MaptitudeDemoExpired
            UserSession.IsMaptitudeDemo = Me.Licensing.IsMaptitudeDemo

            UserSession.FeedManager = New FeedManager

            Me.ExcelApp.Evaluate("JALRARENZipCode")

            ' The Using block disposes the TrialWarning once its registration values have been
            ' copied into UDF.
            Using warn As New TrialWarning(Me, Me.ExcelApp)
                UDF.IsRegistered = warn.IsRegistered
                UDF.UserDataFeeds = warn.UserDataFeeds
                UDF.DataProvided = warn.DataProvided
                UDF.ComputerID = warn.ComputerID
                If UDF.IsRegistered = False Then
                End If
            End Using

            ' Each client gets its key from the registry and the IP address held by Licensing.
            UserSession.BingMaps = New BingMaps(RegistryHelper.GetValue("BingMapsKey"), Me.Licensing.IpAddress)
            UserSession.JALRARENGeoData = New JALRARENGeoData(RegistryHelper.GetValue("JALRARENGeoDataKey"), Me.Licensing.IpAddress)
            UserSession.HereApi = New HereApi(RegistryHelper.GetValue("HereApiKey"), Me.Licensing.IpAddress)
            UserSession.GoogleMapsApi = New GoogleMapsApi(RegistryHelper.GetValue("GoogleApiKey"), Me.Licensing.IpAddress)

            Dim sDaysRemaining As Short
            ' Only unregistered users are checked. For example, GetTrialDays of -3 is clamped to 0
            ' and turns all three services off, while 5 turns them on. Registered users keep
            ' whatever availability Licensing already has.
            If Not UDF.IsRegistered Then

                ' CShort throws OverflowException for values outside the Short range; the outer
                ' Catch then reports it and skips the rest of Startup.
                sDaysRemaining = CShort(Me.Licensing.GetTrialDays)
                If sDaysRemaining < 0 Then sDaysRemaining = 0

                If sDaysRemaining = 0 Then
                    Me.Licensing.SetHereApiAvailability(False)
                    Me.Licensing.SetMaptitudeAvailability(False)
                    Me.Licensing.SetGoogleApiAvailability(False)
                Else
                    Me.Licensing.SetHereApiAvailability(True)
                    Me.Licensing.SetMaptitudeAvailability(True)
                    Me.Licensing.SetGoogleApiAvailability(True)

                End If

            End If

            ' Feeds must be loaded before the probes below, which search UserSession.DataFeeds.
            LoadFeeds(True)
            LoadDatabaseSettings()


            UserSession.SetFeedDataTableName()

            Dim dfArray(300) As DataField
            Dim feed As DataFeed

            ' If no feed has this name, FirstOrDefault returns Nothing and reading
            ' AvailableDataFields throws. The Catch then sets the flag to False, so the flag ends
            ' up True only when the feed exists.
            Try
                feed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENTract").FirstOrDefault()

                dfArray = feed.AvailableDataFields.ToArray()
                UDF.HasTractData = True
            Catch ex As Exception
                UDF.HasTractData = False
            Finally

            End Try
            Try
                feed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCanada").FirstOrDefault()

                dfArray = feed.AvailableDataFields.ToArray()
                UDF.Canada_flg = True
            Catch ex As Exception
                UDF.Canada_flg = False
            Finally

            End Try
            Try
                feed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENZipCodePremium").FirstOrDefault()

                dfArray = feed.AvailableDataFields.ToArray()
                UDF.HasPremiumDataTables = True
            Catch ex As Exception
                UDF.HasPremiumDataTables = False
            Finally

            End Try

            ' Sets the default column indexing, nearest field location, headings and formatting
            ' for new sessions.
            UserSession.IndexList = UserSession.IndexType.Columns
            UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest
            UserSession.Headings = True
            UserSession.Formatting = True
            SetRCVersion()

            CheckForTrial = True
            CheckData = True

            ' These run after the trial availability was set above, so IsHereApiAvailable and
            ' IsGoogleApiAvailable reflect an expired trial.
            SetMaptitudeFeatures(Licensing)
            SetMapPointFeatures()
            SetHereApiFeatures(Licensing)
            SetHasAccessToHERE(Licensing.IsHereApiAvailable)
            UserSession.IsHereInDemo = Licensing.IsHereInDemo()
            SetGoogleApiFeatures(Licensing)
            SetHasAccessToGoogle(Licensing.IsGoogleApiAvailable)
            UserSession.IsGoogleInDemo = Licensing.IsGoogleInDemo()
            SetCensus2020Features()
        Catch ex As Exception
            ' Only the exception message is shown, and any steps after the failing one are
            ' skipped.
            MessageBox.Show(ex.Message, "Add-in startup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
