''' <summary>
''' The HERE API key dialog of the HERE settings page. OK stores a changed key only after the
''' HERE service accepts it; Clear Key removes the stored key at once. A stored key goes to the
''' registry (UDF.HereApiKey) and to the session's client.
''' </summary>
Public Class HereApiKey

    Public Sub New()

        InitializeComponent()

        txtKey.Text = UDF.HereApiKey

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Dim key As String = Trim(txtKey.Text)

        If key = "" Then
            MsgBox("You must enter a valid HERE API Key.", vbExclamation, "Missing Required Data")
            txtKey.Focus()
            Exit Sub
        End If

        ' An unchanged key is not sent to the service again.
        If key <> UDF.HereApiKey Then

            Dim err As String = ""

            If Not UserSession.HereApi.ValidateHereApiKey(key, err) Then
                MsgBox(err, vbExclamation, "HERE API Key")
                txtKey.Focus()
                Exit Sub
            End If

            UDF.HereApiKey = key
            UserSession.HereApi.SetUserKey(key)

            MsgBox("HERE API key has been saved!", vbInformation, "HERE API Key")

        End If

        Me.DialogResult = DialogResult.OK
        Me.Hide()

    End Sub

    Private Sub btnClearKey_Click(sender As Object, e As EventArgs) Handles btnClearKey.Click

        txtKey.Text = ""

        UDF.HereApiKey = ""
        UserSession.HereApi.SetUserKey("")

        MsgBox("HERE API key has been removed!", vbInformation, "HERE API Key")

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

End Class
