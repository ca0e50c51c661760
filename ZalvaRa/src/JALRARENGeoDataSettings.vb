' Lets the user view, set or clear the JALRARENGeoData key and shows its usage counts. The key is
' kept in two places, ZalvaRa.UDF and the UserSession.JALRARENGeoData client, and each change
' writes both so they agree. After a successful usage read, the denied, inactive and limit-reached
' flags in ZalvaRa.UDF are cleared. No code here sets any of them to True. Both close buttons only
' hide the form, so the instance and its labels remain.
Imports System.Windows.Forms

Public Class JALRARENGeoDataSettings

    Private _cancelled As Boolean

#Region "Parameters"

    Public Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(value As Boolean)
            _cancelled = value
        End Set
    End Property

#End Region

    Public Sub New()

        InitializeComponent()

        ' Loads the stored key first, so usage is only queried when a key already exists.
        txtKey.Text = ZalvaRa.UDF.JALRARENGeoDataKey

        ' A nonzero Length converts to True, so an empty key skips the usage query entirely.
        If txtKey.Text.Length Then

            Try

                Dim resp As JALRAREN.Data.Entities.ZipStream.JALRARENGeoData.Response

                resp = UserSession.JALRARENGeoData.ReadUsage(txtKey.Text)

                ' ToUpper makes the status check case-insensitive, e.g. "Success" and "SUCCESS"
                ' both pass.
                If resp.Status.ToUpper = "SUCCESS" Then

                    lblUsed.Text = resp.Usage.Used
                    lblRemaining.Text = resp.Usage.Remaining

                    ZalvaRa.UDF.JALRARENGeoDataKeyDenied = False
                    ZalvaRa.UDF.JALRARENGeoDataKeyInactive = False

                    ' The limit flag is cleared only when Remaining converts to True. For a count,
                    ' that means any nonzero value, so a reading of 0 leaves the flag as it was.
                    If resp.Usage.Remaining Then

                        ZalvaRa.UDF.JALRARENGeoDataKeyLimitReached = False

                    End If

                End If


            Catch ex As Exception

            End Try


        End If

    End Sub


    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Hide()

    End Sub

    Private Sub btnClearKey_Click(sender As Object, e As EventArgs) Handles btnClearKey.Click

        ' The empty string is written to both the stored setting and the session client so neither
        ' keeps the old key.
        txtKey.Text = ""

        ZalvaRa.UDF.JALRARENGeoDataKey = txtKey.Text
        UserSession.JALRARENGeoData.SetUserKey(txtKey.Text)

        MsgBox("JALRARENGeoData key has been removed!", vbInformation, "Bing Maps API Key")

    End Sub

    Private Sub btnSetKey_Click(sender As Object, e As EventArgs) Handles btnSetKey.Click

        ' An empty key is rejected before the terms prompt, so the user is never asked to accept
        ' terms for nothing.
        If txtKey.Text = "" Then

            MsgBox("You must enter a valid JALRARENGeoData Key.", vbExclamation, "Missing Required Data")
            txtKey.Focus()

        Else

            If MsgBox("By clicking " & Chr(34) & "Yes" & Chr(34) & " for Accept you agree to all JALRARENGeoData Terms of Use",
                      vbYesNo, "Acceptance of JALRARENGeoData Terms of Use") = vbYes Then

                ' Only a changed key goes through server validation. Re-entering the stored key
                ' skips straight to the usage refresh below.
                If txtKey.Text <> ZalvaRa.UDF.JALRARENGeoDataKey Then

                    Try

                        Dim err As String

                        ' ValidateGeoDataKey fills err with the reason when it returns False, and
                        ' that text is shown to the user below.
                        If UserSession.JALRARENGeoData.ValidateGeoDataKey(txtKey.Text, err) Then

                            ' The key is stored before usage is read. If the usage call then
                            ' throws, the key stays saved but the connection message is shown
                            ' instead of the saved one.
                            ZalvaRa.UDF.JALRARENGeoDataKey = txtKey.Text
                            UserSession.JALRARENGeoData.SetUserKey(txtKey.Text)

                            ZalvaRa.UDF.JALRARENGeoDataKeyDenied = False
                            ZalvaRa.UDF.JALRARENGeoDataKeyInactive = False

                            Try

                                Dim resp As JALRAREN.Data.Entities.ZipStream.JALRARENGeoData.Response

                                resp = UserSession.JALRARENGeoData.ReadUsage(txtKey.Text)

                                If resp.Status.ToUpper = "SUCCESS" Then

                                    lblUsed.Text = resp.Usage.Used
                                    lblRemaining.Text = resp.Usage.Remaining

                                    If resp.Usage.Remaining Then

                                        ZalvaRa.UDF.JALRARENGeoDataKeyLimitReached = False

                                    End If

                                End If

                                MsgBox("JALRARENGeoData key has been saved!", vbInformation, "JALRARENGeoData API Key")

                            Catch ex As Exception

                                MsgBox("We were unable to contact the JALRARENGeodata servers at geodata.geodataservice.example. Check your internet connection and that you are not using a proxy network.", vbExclamation, "JALRARENGeoData API Key")

                            End Try

                        Else

                            MsgBox(err, vbExclamation, "JALRARENGeoData API Key")
                            txtKey.Focus()
                            ' Exit Sub keeps the invalid key in the box with focus so the user can
                            ' correct it.
                            Exit Sub

                        End If

                    Catch ex As Exception

                        MsgBox("We were unable to contact the JALRARENGeodata servers at geodata.geodataservice.example. Check your internet connection and that you are not using a proxy network.", vbExclamation, "JALRARENGeoData API Key")

                    End Try

                Else

                    Try

                        Dim resp As JALRAREN.Data.Entities.ZipStream.JALRARENGeoData.Response

                        resp = UserSession.JALRARENGeoData.ReadUsage(txtKey.Text)

                        If resp.Status.ToUpper = "SUCCESS" Then

                            lblUsed.Text = resp.Usage.Used
                            lblRemaining.Text = resp.Usage.Remaining

                            ZalvaRa.UDF.JALRARENGeoDataKeyDenied = False
                            ZalvaRa.UDF.JALRARENGeoDataKeyInactive = False

                            If resp.Usage.Remaining Then

                                ZalvaRa.UDF.JALRARENGeoDataKeyLimitReached = False

                            End If

                        End If


                    Catch ex As Exception

                    End Try

                    ' This message appears even when the usage refresh above failed, because that
                    ' failure is caught without notice.
                    MsgBox("JALRARENGeoData key has been saved!", vbInformation, "JALRARENGeodata API Key")

                End If

            Else

                ' Declining the terms leaves both stored copies of the key unchanged.
                MsgBox("JALRARENGeoData key not set!", vbExclamation, "JALRARENGeoData API Key")

            End If

        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Hide rather than Close keeps this instance alive, so its key and usage labels are still
        ' there if it is shown again.
        Me.Hide()

    End Sub

    Private Sub JALRARENGeoDataSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

End Class
