''' <summary>
''' The Google API key dialog of the Google settings page. OK stores a changed key only after the
''' Google Geocoding API accepts it (Check Google Services on the page shows the other services);
''' Clear Key removes the stored key at once. A stored key goes to the registry (UDF.GoogleApiKey)
''' and to the session's client.
''' </summary>
Public Class GoogleApiKey

    Public Sub New()

        InitializeComponent()

        txtKey.Text = UDF.GoogleApiKey

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Dim key As String = Trim(txtKey.Text)

        If key = "" Then
            MsgBox("You must enter a valid Google API Key.", vbExclamation, "Missing Required Data")
            txtKey.Focus()
            Exit Sub
        End If

        ' An unchanged key is not sent to the service again.
        If key <> UDF.GoogleApiKey Then

            Dim err As String = ""

            If Not UserSession.GoogleMapsApi.ValidateGeocodingService(key, err) Then
                MsgBox(err, vbExclamation, "Google API Key")
                txtKey.Focus()
                Exit Sub
            End If

            UDF.GoogleApiKey = key
            UserSession.GoogleMapsApi.SetUserKey(key)

            MsgBox("Google API key has been saved!", vbInformation, "Google API Key")

        End If

        Me.DialogResult = DialogResult.OK
        Me.Hide()

    End Sub

    Private Sub btnClearKey_Click(sender As Object, e As EventArgs) Handles btnClearKey.Click

        txtKey.Text = ""

        UDF.GoogleApiKey = ""
        UserSession.GoogleMapsApi.SetUserKey("")

        MsgBox("Google API key has been removed!", vbInformation, "Google API Key")

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

End Class
