' Shows a warning that the U.S. zip code data is out of date, with its last update date and advice
' that depends on the registration state. The constructor stores the add-in and Excel references,
' fills the message, and presets the checkbox from UDF.DataWarn. The OK handler then saves the
' checkbox back to that same setting and closes the form.
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports JALRAREN.ZipStream.Utilities
Imports Excel = Microsoft.Office.Interop.Excel


Public Class DataWarn

    Private _objApp As Excel._Application
    'Added 7.23.14 to expose addin object to the form
    Private _addin As Object

    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed

    'Added 10-22-2015 to set a flag to check if user has canceled latest data update during trial period.
    Private _cancelled As Boolean

    ''' <summary>
    ''' Callers that show this form read and write this flag; no handler in this form changes it.
    ''' </summary>
    Public Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        'Set registry value to disable data warning
        If Me.Check1.Checked = True Then
            ' Checked means the user turned the warning off, so 0 is stored; the constructor reads
            ' this same encoding back.
            UDF.DataWarn = 0
        Else : UDF.DataWarn = 1
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()
    End Sub

    Public Sub New(ByRef addin As Object, ByRef objApp As Excel._Application)

        InitializeComponent()

        _addin = addin
        _objApp = objApp
        If UDF.IsRegistered = False Then
            ' CDate throws InvalidCastException if DataLastUpdate cannot be read as a date, so the
            ' form would fail to construct.
            Label1.Text = "Your U.S. zip code database is at least 60 days out of date and was last updated on " & CDate(UDF.DataLastUpdate) & ".   Approximately 10% of all zip codes change each year.  You will receive a subscription to our latest monthly update with your purchase of ZalvaRa."
        Else
            Label1.Text = "Your U.S. zip code database is at least 60 days out of date and was last updated on " & CDate(UDF.DataLastUpdate) & ".   Approximately 10% of all zip codes change each year.  Please use the ZalvaRa Account feature in the toolbar to obtain updates or contact support@vendor.example."
        End If

        'Load checkbox to state of disabling data warning
        If UDF.DataWarn = 1 Then
            Check1.Checked = False
        Else
            Check1.Checked = True
        End If


    End Sub

    Private Sub DataWarn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

End Class
