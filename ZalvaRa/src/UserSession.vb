Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.ZipStream.DataClient.Services
Imports JALRAREN.Data.Entities.ZipStream

''' <summary>
''' The add-in's session: the service objects Startup creates and the choices of the last data
''' request, shared by the ribbon commands, the dialogs and the worksheet functions.
''' </summary>
Public NotInheritable Class UserSession

    Public Enum IndexType
        Columns
        Rows
    End Enum

    Public Enum FieldsLocationType
        Nearest
        Override
    End Enum

    Public Enum InsertType
        Formulas
        Values
    End Enum

    Public Shared Licensing As Licensing
    Public Shared FeedManager As FeedManager
    Public Shared Maptitude As Maptitude
    Public Shared BingMaps As BingMaps
    Public Shared HereApi As HereApi
    Public Shared GoogleMapsApi As GoogleMapsApi
    Public Shared JALRARENGeoData As JALRARENGeoData

    Public Shared DataFeeds As IList(Of DataFeed)
    Public Shared DatabaseSettings As IList(Of DatabaseSetting)
    Public Shared ActiveDataFeed As DataFeed
    Public Shared FeedDataTableName As String

    Public Shared HasMaptitude As Boolean
    Public Shared MaptitudeDemoExpired As Boolean
    Public Shared IsMaptitudeDemo As Boolean
    Public Shared IsHereInDemo As Boolean
    Public Shared IsGoogleInDemo As Boolean
    Public Shared HasAccessToHERE As Boolean
    Public Shared HasAccessToGoogle As Boolean
    Public Shared Headings As Boolean
    Public Shared Formatting As Boolean

    Public Shared IndexList As IndexType
    Public Shared DataFieldLocation As FieldsLocationType
    Public Shared InsertOpt As InsertType
    Public Shared NumberOfFields As Integer
    Public Shared FieldList As String
    Public Shared FieldIDs As String
    Public Shared FirstIndexLocation As String

    ''' <summary>
    ''' The ZIP code requests read the premium table when the database holds it, else the basic one.
    ''' </summary>
    Public Shared Sub SetFeedDataTableName()
        If DataFeeds IsNot Nothing AndAlso DataFeeds.Any(Function(m) m.FeedName = "JALRARENZipCodePremium") Then
            FeedDataTableName = "JALRARENZipCodePremium"
        Else
            FeedDataTableName = "JALRARENZipCode"
        End If
    End Sub

End Class
