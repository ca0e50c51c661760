' Sets the add-in's Maptitude, HERE, Google and Census 2020 button visibility from licensing data
' and the loaded feed list, and keeps access flags, feeds and database settings in the shared
' UserSession. The Maptitude, HERE and Google methods each read one availability value and apply
' it to six buttons. SetCensus2020Features reads UserSession.DataFeeds, so LoadFeeds must run
' first for it to see current feeds. Most methods swallow every exception, but the two loaders let
' errors reach their callers.
Imports Microsoft.VisualBasic.CallType
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Data.Entities.ZipStream

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "License Setting and DB Update Setting (Used in Other Parts)"
	''' <summary>
	''' The Maptitude flag is also kept in UserSession, which the HERE and Google setters below do
	''' not do. If an assignment throws, the empty Catch leaves the earlier buttons updated and the
	''' later ones unchanged.
	''' </summary>
	Private Sub SetMaptitudeFeatures(ByRef Licensing As JALRAREN.ZipStream.Utilities.Licensing)
        Try
            UserSession.HasMaptitude = Licensing.IsMaptitudeAvailable
            rbtnJALRARENLocateMaptitude.Visible = UserSession.HasMaptitude
            rbtnJALRARENRouteMaptitude.Visible = UserSession.HasMaptitude

            cmbtnJALRARENRouteMaptitude.Visible = UserSession.HasMaptitude
            cmbtnJALRARENLocateMaptitude.Visible = UserSession.HasMaptitude
            cmbtnLocateMaptitude.Visible = UserSession.HasMaptitude
            cmbtnRouteMaptitude.Visible = UserSession.HasMaptitude

        Catch ex As Exception
        End Try
    End Sub 'SetMaptitudeFeatures

    ''' <summary>
    ''' This only records the flag and touches no buttons, so HERE access and HERE button visibility
    ''' are set independently.
    ''' </summary>
    Public Sub SetHasAccessToHERE(ByVal isActive As Boolean)
        Try
            UserSession.HasAccessToHERE = isActive
        Catch ex As Exception
        End Try
    End Sub 'SetHasAccessToHERE

    ''' <summary>
    ''' Availability is read once into a local, so all six HERE buttons get the same value.
    ''' </summary>
    Public Sub SetHereApiFeatures(ByRef Licensing As JALRAREN.ZipStream.Utilities.Licensing)
        Try
            Dim isActive As Boolean = Licensing.IsHereApiAvailable

            rbtnJALRARENRouteHere.Visible = isActive
            rbtnJALRARENLocateHere.Visible = isActive

            cmbtnJALRARENRouteHere.Visible = isActive
            cmbtnJALRARENLocateHere.Visible = isActive

            cmbtnRouteHere.Visible = isActive
            cmbtnLocateHere.Visible = isActive

        Catch ex As Exception
        End Try
    End Sub 'SetHereApiFeatures

    Public Sub SetHasAccessToGoogle(ByVal isActive As Boolean)
        Try
            UserSession.HasAccessToGoogle = isActive
        Catch ex As Exception
        End Try
    End Sub 'SetHasAccessToGoogle

    ''' <summary>
    ''' This follows the same pattern as SetHereApiFeatures, reading the Google value once for six
    ''' buttons.
    ''' </summary>
    Public Sub SetGoogleApiFeatures(ByRef Licensing As JALRAREN.ZipStream.Utilities.Licensing)
        Try
            Dim isActive As Boolean = Licensing.IsGoogleApiAvailable

            rbtnJALRARENRouteGoogle.Visible = isActive
            rbtnJALRARENLocateGoogle.Visible = isActive

            cmbtnJALRARENRouteGoogle.Visible = isActive
            cmbtnJALRARENLocateGoogle.Visible = isActive

            cmbtnRouteGoogle.Visible = isActive
            cmbtnLocateGoogle.Visible = isActive
        Catch ex As Exception

        End Try
    End Sub 'SetGoogleApiFeatures


    Public Sub SetCensus2020Features()
        Try
            Dim census2020Available = False

            ' The buttons show only when some feed is named exactly "JALRARENCensus2020".
            ' Duplicate entries change nothing, and with no match all three stay hidden. If
            ' DataFeeds is Nothing, this throws, the Catch swallows it, and the buttons keep their
            ' earlier visibility.
            Dim dataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCensus2020").FirstOrDefault
            If Not dataFeed Is Nothing Then
                census2020Available = True

            End If

            rbtnJALRARENCensus2020.Visible = census2020Available
            cmbtnJALRARENCensus2020.Visible = census2020Available
            cmbtnCensus2020.Visible = census2020Available

        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' With no Try here, a FeedManager failure propagates and DataFeeds keeps its previous list.
    ''' </summary>
    Public Sub LoadFeeds(Optional refreshCache As Boolean = False)
		UserSession.DataFeeds = UserSession.FeedManager.GetDataFeeds(refreshCache)
	End Sub

    ''' <summary>
    ''' This is also unguarded, so a failure reaches the caller.
    ''' </summary>
    Private Sub LoadDatabaseSettings()
        UserSession.DatabaseSettings = UserSession.FeedManager.GetDatabaseSettings
    End Sub

    ''' <summary>
    ''' A failure while clearing the UDF cache is ignored.
    ''' </summary>
    Public Sub ClearSessionCache()
        Try
            UDF.ClearSessionCache()
        Catch ex As Exception
        End Try
    End Sub 'ClearSessionCache

End Class
