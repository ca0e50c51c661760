''' <summary>
''' Holds one set of zip-code related values as plain strings, each exposed through a read-write
''' property backed by its own private field, with no logic linking or checking them.
''' </summary>
Public Class clsZipCode
    ''' <summary>
    ''' Every backing field starts as an empty string, so a fresh instance returns "" rather than
    ''' Nothing from each getter until a caller sets it; a setter given Nothing will still store
    ''' Nothing.
    ''' </summary>
    Private _UniqueZip As String = ""
    Private _ZipCode1 As String = ""
    Private _ZipCode2 As String = ""
    Private _Latitude As String = ""
    Private _Longitude As String = ""
    Private _City As String = ""
    Private _CityAliasName As String = ""
    Private _State As String = ""
    Private _StateFullName As String = ""
    Private _CountyName As String = ""
    Private _Region As String = ""
    Private _Distance As String = ""
    Private _ClosestZipOutput As String = ""

    Public Property UniqueZip() As String
        Get
            Return _UniqueZip
        End Get
        Set(ByVal value As String)
            _UniqueZip = value
        End Set
    End Property

    ''' <summary>
    ''' UniqueZip, ZipCode1 and ZipCode2 are independent fields, so setting one never updates or
    ''' validates another.
    ''' </summary>
    Public Property ZipCode1() As String
        Get
            Return _ZipCode1
        End Get
        Set(ByVal value As String)
            _ZipCode1 = value
        End Set
    End Property

    Public Property ZipCode2() As String
        Get
            Return _ZipCode2
        End Get
        Set(ByVal value As String)
            _ZipCode2 = value
        End Set
    End Property
    ''' <summary>
    ''' Coordinates are kept as text and nothing here parses or range-checks them, so callers must
    ''' convert them to numbers and handle text that does not parse.
    ''' </summary>
    Public Property Latitude() As String
        Get
            Return _Latitude
        End Get
        Set(ByVal value As String)
            _Latitude = value
        End Set
    End Property

    Public Property Longitude() As String
        Get
            Return _Longitude
        End Get
        Set(ByVal value As String)
            _Longitude = value
        End Set
    End Property
    Public Property State() As String
        Get
            Return _State
        End Get
        Set(ByVal value As String)
            _State = value
        End Set
    End Property

    Public Property StateFullName() As String
        Get
            Return _StateFullName
        End Get
        Set(ByVal value As String)
            _StateFullName = value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            _City = value
        End Set
    End Property

    Public Property CityAliasName() As String
        Get
            Return _CityAliasName
        End Get
        Set(ByVal value As String)
            _CityAliasName = value
        End Set
    End Property

    Public Property CountyName() As String
        Get
            Return _CountyName
        End Get
        Set(ByVal value As String)
            _CountyName = value
        End Set
    End Property

    Public Property Region() As String
        Get
            Return _Region
        End Get
        Set(ByVal value As String)
            _Region = value
        End Set
    End Property

    ''' <summary>
    ''' Distance is also stored as text with no unit or format enforced here, so a computed value
    ''' must be turned into a string before assignment.
    ''' </summary>
    Public Property Distance() As String
        Get
            Return _Distance
        End Get
        Set(ByVal value As String)
            _Distance = value
        End Set
    End Property

    ''' <summary>
    ''' Like every other setter in the class, this one stores the value exactly as given, without
    ''' trimming or formatting.
    ''' </summary>
    Public Property ClosestZipOutput() As String
        Get
            Return _ClosestZipOutput
        End Get
        Set(ByVal value As String)
            _ClosestZipOutput = value
        End Set
    End Property
End Class
