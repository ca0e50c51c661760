Imports JALRAREN.ZipStream.Utilities

Namespace Global.JALRAREN.ZipStream.AccountManager

    ''' <summary>
    ''' The account dialog of a registered machine: shows the registration and the Maptitude, HERE
    ''' and Google access, takes a code from the vendor (licence, site licence, Maptitude demo)
    ''' and deactivates the computer. Every code is checked by Licensing; one that does not validate
    ''' is refused and changes no access.
    ''' </summary>
    Public Class Account

        ''' <summary>
        ''' The add-in that ApplyAccess and ReloadLicense update after a code or a deactivation
        ''' changes the licence; it is set once, in the constructor.
        ''' </summary>
        Private _addin As ZalvaRa.AddinModule

        Public Sub New(addin As ZalvaRa.AddinModule, version As Version)

            InitializeComponent()

            _addin = addin
            Me.Text = "ZalvaRa " & version.ToString() & " - Account"

            ' The labels are filled before the form is shown, and each successful code handler
            ' calls ShowAccount again so they are redrawn.
            ShowAccount()

        End Sub

        Private Sub ShowAccount()

            ' A new Licensing is made on each call rather than kept in a field, so each refresh
            ' reads it anew.
            Dim lic As New Licensing

            lblCustomer.Text = "Customer ID: " & lic.CustomerId
            lblComputerId.Text = "Computer ID: " & lic.ComputerId
            lblProduct.Text = "Product: " & lic.UserDataFeeds & If(lic.IsSiteLicense, " (site licence)", "")
            lblData.Text = "Data provided: " & ZalvaRa.UDF.DataProvided

            ' Maptitude counts as available when either test is true; ApplyAccess uses the same
            ' Or, so this label and the add-in's Maptitude access agree.
            Dim maptitude As String = If(lic.HasMaptitude Or lic.IsMaptitudeAvailable(), "Yes", "No")
            ' The suffix is added only when a demo is on record; for example, no licence, not
            ' available, a demo and expired give "No (demo expired)".
            If lic.IsMaptitudeDemo Then maptitude &= If(lic.MaptitudeDemoExpired, " (demo expired)", " (demo)")
            lblAccess.Text = "Maptitude: " & maptitude &
                "    HERE: " & If(lic.IsHereApiAvailable(), "Yes", "No") & If(lic.IsHereInDemo(), " (demo)", "") &
                "    Google: " & If(lic.IsGoogleApiAvailable(), "Yes", "No") & If(lic.IsGoogleInDemo(), " (demo)", "")

        End Sub

        ''' <summary>
        ''' Copies the registration and trial state into the add-in as start-up does, after a
        ''' registration, demo reset or deactivation has changed it.
        ''' </summary>
        Friend Shared Sub ReloadLicense(addin As ZalvaRa.AddinModule)

            ' The UDF fields are copied while the TrialWarning is alive, and it is disposed at End
            ' Using.
            Dim host As Object = addin
            Using warn As New ZalvaRa.TrialWarning(host, addin.ExcelApp)
                ZalvaRa.UDF.IsRegistered = warn.IsRegistered
                ZalvaRa.UDF.UserDataFeeds = warn.UserDataFeeds
                ZalvaRa.UDF.DataProvided = warn.DataProvided
                ZalvaRa.UDF.ComputerID = warn.ComputerID
            End Using
            ' The session's Licensing is replaced and its cache cleared only after the UDF fields
            ' have been set.
            ZalvaRa.UserSession.Licensing = New Licensing
            addin.ClearSessionCache()

        End Sub

        ''' <summary>
        ''' Hands what Licensing now grants (availability and demo state it stored) to the add-in.
        ''' </summary>
        Friend Shared Sub ApplyAccess(addin As ZalvaRa.AddinModule)

            ' Unlike ReloadLicense, this leaves UDF.IsRegistered and the trial fields alone and
            ' passes on only Maptitude, HERE and Google access.
            Dim lic As New Licensing

            ZalvaRa.UserSession.Licensing = lic
            ZalvaRa.UserSession.IsMaptitudeDemo = lic.IsMaptitudeDemo
            ZalvaRa.UserSession.MaptitudeDemoExpired = lic.MaptitudeDemoExpired
            addin.SetHasAccessToMaptitude(lic.HasMaptitude Or lic.IsMaptitudeAvailable())
            ' Maptitude is looked for again by the next Maptitude function.
            ZalvaRa.UDF.MaptitudeChecked = False

            ' HERE and Google follow the same three steps: the access flag, the demo flag in
            ' UserSession, then the feature setup from this same Licensing.
            addin.SetHasAccessToHERE(lic.IsHereApiAvailable())
            ZalvaRa.UserSession.IsHereInDemo = lic.IsHereInDemo()
            addin.SetHereApiFeatures(lic)

            addin.SetHasAccessToGoogle(lic.IsGoogleApiAvailable())
            ZalvaRa.UserSession.IsGoogleInDemo = lic.IsGoogleInDemo()
            addin.SetGoogleApiFeatures(lic)

            ' The cache is cleared last, after all three access flags have changed.
            addin.ClearSessionCache()

        End Sub

        Private Sub btnLicenceCode_Click(sender As Object, e As EventArgs) Handles btnLicenceCode.Click

            ' The code is trimmed before it is checked; Item1 tells whether it validated, and
            ' Item2 holds the refusal message shown below.
            Dim result As Tuple(Of Boolean, String) = New Licensing().ValidateManualRegistrationLicense(Trim(txtCode.Text))

            ' Access is pushed to the add-in before the labels are redrawn, so the dialog and the
            ' add-in show the same state.
            If result.Item1 Then
                ApplyAccess(_addin)
                ShowAccount()
                MsgBox("The licence code has been applied.", vbInformation, "Licence Code")
            Else
                MsgBox(result.Item2, vbExclamation, "Licence Code")
            End If

        End Sub

        Private Sub btnSiteLicence_Click(sender As Object, e As EventArgs) Handles btnSiteLicence.Click

            Dim lic As New Licensing

            ' This check returns only a Boolean, so a refusal shows a fixed message instead of one
            ' from Licensing.
            If lic.ValidateSiteLicense(Trim(txtCode.Text), lic.GetComputerId()) Then
                ApplyAccess(_addin)
                ShowAccount()
                MsgBox("The site licence code has been applied.", vbInformation, "Site Licence")
            Else
                MsgBox("Invalid License Code", vbExclamation, "Site Licence")
            End If

        End Sub

        Private Sub btnMaptitudeDemo_Click(sender As Object, e As EventArgs) Handles btnMaptitudeDemo.Click

            Dim lic As New Licensing
            ' Item2 is shown in both branches, as the confirmation or as the reason for refusal.
            Dim result As Tuple(Of Boolean, String) = lic.EnableMaptitudeDemo(Trim(txtCode.Text), lic.GetComputerId())

            If result.Item1 Then
                ApplyAccess(_addin)
                ShowAccount()
                MsgBox(result.Item2, vbInformation, "Maptitude Demo")
            Else
                MsgBox(result.Item2, vbExclamation, "Maptitude Demo")
            End If

        End Sub

        Private Sub btnDeactivate_Click(sender As Object, e As EventArgs) Handles btnDeactivate.Click

            ' Any answer other than Yes returns at once and changes nothing.
            If MsgBox("Deactivate ZalvaRa on this computer? You will need your key code to register it again.",
                      vbYesNo Or vbQuestion, "Deactivate Computer") <> vbYes Then Exit Sub

            Dim lic As New Licensing
            lic.DeactivateComputer()
            ' ReloadLicense is used rather than ApplyAccess because deactivation changes the
            ' registration and trial state, which ApplyAccess does not copy.
            ReloadLicense(_addin)

            MsgBox("ZalvaRa has been deactivated on this computer.", vbInformation, "Deactivate Computer")
            ' The dialog closes here instead of refreshing through ShowAccount.
            Me.Close()

        End Sub

        Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
            Me.Close()
        End Sub

    End Class

End Namespace
