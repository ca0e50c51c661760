Imports JALRAREN.ZipStream.Utilities

Namespace Global.JALRAREN.ZipStream.AccountManager

    ''' <summary>
    ''' The account dialog of an unregistered machine: shows the trial state and takes either a
    ''' registration (user name and key code) or a code from the vendor (demo reset, Maptitude
    ''' demo). Every code is checked by Licensing; one that does not validate is refused.
    ''' </summary>
    Public Class AccountDemo

        Private _addin As ZalvaRa.AddinModule
        Private _registrationSuccess As Boolean

        ''' <summary>
        ''' True once a key code entered here has registered the machine.
        ''' </summary>
        Public ReadOnly Property RegistrationSuccess As Boolean
            Get
                Return _registrationSuccess
            End Get
        End Property

        Public Sub New(addin As ZalvaRa.AddinModule, version As Version)

            InitializeComponent()

            _addin = addin
            Me.Text = "ZalvaRa " & version.ToString() & " - Account"

            ShowTrial()

        End Sub

        Private Sub ShowTrial()

            Dim lic As New Licensing
            Dim days As Integer = lic.GetTrialDays()
            If days < 0 Then days = 0

            If days = 0 Then
                lblTrial.Text = "Your free trial has expired."
            Else
                lblTrial.Text = "You have " & days & " days left to evaluate this software."
            End If
            lblData.Text = "Data provided: " & ZalvaRa.UDF.DataProvided
            lblComputerId.Text = "Computer ID: " & lic.GetComputerId().TrimEnd("*"c)

        End Sub

        Private Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click

            Dim userName As String = Trim(txtUserName.Text)
            Dim keyCode As String = Trim(txtKeyCode.Text)

            If userName = "" Or keyCode = "" Then
                MsgBox("You must enter your user name and key code.", vbExclamation, "Missing Required Data")
                Exit Sub
            End If

            Dim lic As New Licensing
            lic.RegisterSoftware(keyCode, userName)

            ' A new Licensing reads the licence file just written: the key code must decrypt for
            ' this computer and name a product, or the machine stays unregistered.
            If New Licensing().IsRegistered Then
                _registrationSuccess = True
                Account.ReloadLicense(_addin)
                MsgBox("Thank you for registering ZalvaRa.", vbInformation, "Registration")
                Me.Close()
            Else
                ' The rejected key code is not left behind as a licence file.
                lic.DeactivateComputer()
                MsgBox("The key code entered is not valid for this computer.", vbExclamation, "Registration")
                txtKeyCode.Focus()
            End If

        End Sub

        Private Sub btnResetDemo_Click(sender As Object, e As EventArgs) Handles btnResetDemo.Click

            Dim lic As New Licensing
            Dim result As Tuple(Of Boolean, String) = lic.ResetDemo(Trim(txtCode.Text), lic.GetComputerId())

            If result.Item1 Then
                Account.ReloadLicense(_addin)
                ShowTrial()
                MsgBox(result.Item2, vbInformation, "Reset Demo")
            Else
                MsgBox(result.Item2, vbExclamation, "Reset Demo")
            End If

        End Sub

        Private Sub btnMaptitudeDemo_Click(sender As Object, e As EventArgs) Handles btnMaptitudeDemo.Click

            Dim lic As New Licensing
            Dim result As Tuple(Of Boolean, String) = lic.EnableMaptitudeDemo(Trim(txtCode.Text), lic.GetComputerId())

            If result.Item1 Then
                Account.ApplyAccess(_addin)
                MsgBox(result.Item2, vbInformation, "Maptitude Demo")
            Else
                MsgBox(result.Item2, vbExclamation, "Maptitude Demo")
            End If

        End Sub

        Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
            Me.Close()
        End Sub

    End Class

End Namespace
