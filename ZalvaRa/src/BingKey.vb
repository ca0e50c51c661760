''' <summary>
''' The Bing Maps key dialog of the Bing settings page. OK stores a changed key only after the
''' Bing Maps service accepts it; Clear Key removes the stored key at once. A stored key goes to the
''' registry (UDF.BingMapsKey) and to the session's client.
''' </summary>
Public Class BingKey

    Public Sub New()

        InitializeComponent()

        txtKey.Text = UDF.BingMapsKey

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Dim key As String = Trim(txtKey.Text)

        If key = "" Then
            MsgBox("You must enter a valid Bing Maps Key.", vbExclamation, "Missing Required Data")
            txtKey.Focus()
            Exit Sub
        End If

        ' An unchanged key is not sent to the service again.
        If key <> UDF.BingMapsKey Then

            Dim err As String = ""

            If Not UserSession.BingMaps.ValidateBingMapsKey(key, err) Then
                MsgBox(err, vbExclamation, "Bing Maps API Key")
                txtKey.Focus()
                Exit Sub
            End If

            UDF.BingMapsKey = key
            UserSession.BingMaps.SetUserKey(key)

            MsgBox("Bing Maps key has been saved!", vbInformation, "Bing Maps API Key")

        End If

        Me.DialogResult = DialogResult.OK
        Me.Hide()

    End Sub

    Private Sub btnClearKey_Click(sender As Object, e As EventArgs) Handles btnClearKey.Click

        txtKey.Text = ""

        UDF.BingMapsKey = ""
        UserSession.BingMaps.SetUserKey("")

        MsgBox("Bing Maps key has been removed!", vbInformation, "Bing Maps API Key")

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

End Class
