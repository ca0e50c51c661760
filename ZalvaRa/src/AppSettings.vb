' A settings hub form whose constructor keeps the add-in and Excel application references, builds
' its controls, and then enables or disables four provider buttons by the current
' UDF.UserDataFeeds plan name. Each button handler opens one settings dialog modally inside Using,
' so the dialog is disposed once it closes. The provider handlers catch exceptions and report them
' in a stop-icon box titled "Unable To Complete Request".
Imports JALRAREN.Data.Entities.ZipStream
Public Class AppSettings

    ''' <summary>
    ''' Set once by the constructor and read only when the MapPoint dialog is opened.
    ''' </summary>
    Private _addin As Object
    Private _objApp As Excel._Application
    'member variables
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' An exception from building the controls or reading the plan name is shown and not rethrown,
    ''' so the form is still created.
    ''' </summary>
    Sub New(ByRef addin As Object, ByRef objApp As Excel._Application)

        _addin = addin
        _objApp = objApp

        Dim inCall As Boolean = True
        Try
            InitializeComponent()
            ' Only these exact plan names disable the MapPoint, Bing, HERE and Maptitude buttons;
            ' Google, JALRARENGeoData and Diagnostics stay enabled. Any other value, including an
            ' empty one, enables every button.
            If UDF.UserDataFeeds = "Basic ZipCode Data Lite" Or UDF.UserDataFeeds = "Basic ZipCode Data FindZip" Or UDF.UserDataFeeds = "Basic ZipCode Data Free" Or UDF.UserDataFeeds = "Premium Data Express" Or UDF.UserDataFeeds = "Premium Data Population" Then
                cmdSettings.Enabled = False
                Button3.Enabled = False

                btnHereApiSettings.Enabled = False
                cmdMaptitude.Enabled = False
            Else
                cmdSettings.Enabled = True
                Button3.Enabled = True


                btnHereApiSettings.Enabled = True
                cmdMaptitude.Enabled = True
            End If

        Catch ex As Exception
            ' Only the exception text is shown here, without the form-name prefix the click
            ' handlers add.
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    Private Sub AppSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        'ZalvaRa settings form
        Using frm As New Settings
            frm.ShowDialog()
        End Using

    End Sub

    ''' <summary>
    ''' cmdSettings is the MapPoint button. This is the only handler that passes the add-in and
    ''' Excel application on.
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        ' The stored references are passed as they were received in the constructor.
        Using frm As New RouteSettings(_addin, _objApp)
            frm.ShowDialog()
        End Using

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs)


    End Sub


    Private Sub cmbMapPoint_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub


    ''' <summary>
    ''' A plain flag over _cancelled that starts False; no code in this form writes it.
    ''' </summary>
    Public Property Cancelled() As Boolean
        Get
            Return _cancelled

        End Get
        Set(ByVal Value As Boolean)
            _cancelled = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens the Bing settings; this is one of the four buttons the constructor disables for the
    ''' listed plans.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            Using frm As New BingRouteSettings()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            ' The "ZalvaRa.AppSettings: " prefix tells the user which form raised the error; the
            ' empty Finally does nothing.
            MessageBox.Show("ZalvaRa.AppSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This button is never disabled by the plan check, and its handler has no Try.
    ''' </summary>
    Private Sub btnDiagnostics_Click(sender As Object, e As EventArgs) Handles btnDiagnostics.Click
        Using frm As New Diagnostics()
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' This button is left enabled under every plan.
    ''' </summary>
    Private Sub btnJALRARENGeoDataSettings_Click(sender As Object, e As EventArgs) Handles btnJALRARENGeoDataSettings.Click
        Try
            Using frm As New JALRARENGeoDataSettings()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.AppSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Disabled under the listed plans, together with the MapPoint, Bing and HERE buttons.
    ''' </summary>
    Private Sub cmdMaptitude_Click(sender As Object, e As EventArgs) Handles cmdMaptitude.Click
        Try
            Using frm As New RouteSettingsMaptitude()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.AppSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    Private Sub btnHereApiSettings_Click(sender As Object, e As EventArgs) Handles btnHereApiSettings.Click
        Try
            Using frm As New HereRouteSettings()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.AppSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Google settings stay available under every plan, unlike the HERE and Maptitude dialogs
    ''' above.
    ''' </summary>
    Private Sub btnGoogleApiSettings_Click(sender As Object, e As EventArgs) Handles btnGoogleApiSettings.Click
        Try
            Using frm As New GoogleRouteSettings()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.AppSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub
End Class
