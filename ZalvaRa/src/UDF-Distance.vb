' Excel worksheet functions for route distances, plus the session setup and cache reset that they
' rely on. SetLicense fills the shared UserSession with licence flags and map-service clients, and
' stores IsRegistered. SetMaptitude then uses IsRegistered to decide whether to load Maptitude.
' The wrappers repackage waypoints before handing them to the route functions. ClearSessionCache
' resets the shared zip and distance caches.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Net
Imports Microsoft.Office.Core
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.DataClient.Services
Imports System.Security.Cryptography
Imports JALRAREN.ZipStream
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports JALRAREN.ZipStream.DataClient

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

#Region "HERE Route Distance"
    Function JALRARENRouteHereWrapper(oType As Integer, Output As Integer, tType As Integer, WPoints As Object) As Object
        Try
            ' WPoints is wrapped in a one-element array before conversion. Only an
            ' InvalidCastException becomes a message string for the cell, and any other exception
            ' propagates to the caller.
            Return JALRARENRouteHere(oType, Output, tType, Common.ConvertStringArrayToObjectArray(New Object() {WPoints}))
        Catch ex As InvalidCastException
            Return "Unexpected Erro Connecting to ZalvaRa"
        End Try
    End Function
#End Region

#Region "Google Distance & Route"
    Function JALRARENRouteGoogleWrapper(Output As Integer, tType As Integer, WPoints As Object) As Object
        Try
            Return JALRARENRouteGoogle(Output, tType, Common.ConvertStringArrayToObjectArray(New Object() {WPoints}))
        Catch ex As InvalidCastException
            Return "Unexpected Error Connecting to ZalvaRa"
        End Try
    End Function

#End Region

    Private Sub SetLicense()
        Try
            Dim l As New Utilities.Licensing

            UserSession.HasMaptitude = l.HasMaptitude
            UserSession.MaptitudeDemoExpired = l.MaptitudeDemoExpired
            UserSession.IsMaptitudeDemo = l.IsMaptitudeDemo

            UserSession.FeedManager = New FeedManager

            ' The flags are read while the dialog object is alive. The Using block disposes it
            ' afterward, whether or not it was shown.
            Using Warning As New TrialWarning(Me, ExcelApp)
                IsRegistered = Warning.IsRegistered
                UserDataFeeds = Warning.UserDataFeeds
                DataProvided = Warning.DataProvided
                ComputerID = Warning.ComputerID

                If IsRegistered = False Then Warning.ShowDialog()
            End Using

            ' Each client gets its key from the registry and the IP address reported by Licensing.
            UserSession.BingMaps = New BingMaps(RegistryHelper.GetValue("BingMapsKey"), l.IpAddress)
            UserSession.JALRARENGeoData = New JALRARENGeoData(RegistryHelper.GetValue("JALRARENGeoDataKey"), l.IpAddress)
            UserSession.HereApi = New HereApi(RegistryHelper.GetValue("HereApiKey"), l.IpAddress)
            UserSession.GoogleMapsApi = New GoogleMapsApi(RegistryHelper.GetValue("GoogleApiKey"), l.IpAddress)

            UserSession.DataFeeds = UserSession.FeedManager.GetDataFeeds(True)
            UserSession.DatabaseSettings = UserSession.FeedManager.GetDatabaseSettings
            UserSession.SetFeedDataTableName()

            ' Each probe overwrites this array, so its contents are not used afterward. If a feed
            ' name is absent, FirstOrDefault returns Nothing. Reading AvailableDataFields then
            ' throws, and the catch sets that feed's flag to False.
            Dim datafields(300) As DataField
            Try
                Dim df = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENTract").FirstOrDefault
                datafields = df.AvailableDataFields.ToArray
                HasTractData = True
            Catch ex As Exception
                HasTractData = False
            Finally

            End Try

            Try
                Dim df = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCanada").FirstOrDefault
                datafields = df.AvailableDataFields.ToArray
                Canada_flg = True
            Catch ex As Exception
                Canada_flg = False
            Finally

            End Try
            Try
                Dim df = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENZipCodePremium").FirstOrDefault
                datafields = df.AvailableDataFields.ToArray
                HasPremiumDataTables = True
            Catch ex As Exception
                HasPremiumDataTables = False
            Finally

            End Try
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub SetMaptitude()
        Dim l As New Utilities.Licensing
        Try
            UserSession.HasMaptitude = l.IsMaptitudeAvailable
            UserSession.MaptitudeDemoExpired = l.MaptitudeDemoExpired
            ' This is set before the load attempt, so it stays True even when Maptitude fails to
            ' load below.
            MaptitudeChecked = True

            If UserSession.HasMaptitude Or IsRegistered Then
                UserSession.Maptitude = New Maptitude("")

                If UserSession.Maptitude.SuccessfullyLoaded Then
                    UserSession.HasMaptitude = True
                Else
                    UserSession.Maptitude = Nothing
                End If

            End If
        Catch ex As Exception
            Dim errorText As String = ""
        End Try

    End Sub

    Public Shared Sub ClearSessionCache()

        ' Array.Clear resets the elements but keeps the array's size. If ZipArray is Nothing, the
        ' call throws and the collections below are not replaced.
        Try
            'Clear the entire ZipArray 
            Array.Clear(ZipArray, ZipArray.GetLowerBound(0), ZipArray.Length)
            'Then remove the entire collection
            ZipCodeDataCache = New Collection
            'Tel the Distance cache to reset.
            DistanceCache = New Collection
            DistanceCacheDemo = New Collection

        Catch ex As Exception

        End Try

    End Sub

End Class
