Imports Microsoft.VisualBasic
Imports JALRAREN.ZipStream.Utilities
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Trial notice. LoadData runs from the constructor, so the public fields are filled before the
''' caller shows the form.
''' </summary>
Public Class TrialWarning

    Private _addin As Object
    Private _objApp As Excel._Application

    Public IsRegistered As Boolean
    Public UserDataFeeds As String
    Public ComputerID As String
    Public CustomerID As Integer
    Public IsSiteLicense As Boolean
    Public EndApp As Boolean
    Public DataProvided As String

    Private Sub TrialWarning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
     
    End Sub


    ''' <summary>
    ''' Shuffles the three buttons among their original Left positions, and each position is used
    ''' exactly once.
    ''' </summary>
    Private Function RandomButtons()
        'Move buttons into random sequence 
        Dim pos(6) As Long, Count As Integer
        ' Get original positions.
        pos(1) = Me.btnSupport.Left
        pos(2) = Me.btnEvaluate.Left
        pos(3) = Me.btnRegCode.Left


        ' Seed the random-number generator.
        Randomize()
        ' Generate a random number to insert this button in.
        Count = Int(Rnd() * 3 + 1)

        ' Insert button 1 by moving it to the new random location.
        Me.btnSupport.Left = pos(Count)

        ' pos(4) and pos(5) get the two positions not given to btnSupport. For example, Count = 2
        ' gives pos(4) = pos(1) and pos(5) = pos(3).
        Dim i As Integer = 4
        ' Fill in the other Buttons, making sure not to duplicate one.
        For j As Integer = 1 To 3
            If j <> Count Then
                pos(i) = pos(j)
                i += 1
            End If
        Next j

        ' Fill in the remaining Button locations.
        Do While Count < 4
            ' Loops until Rnd gives 4 or 5, so btnEvaluate takes one of the two free slots.
            ' DoEvents keeps the form responsive while it waits.
            Application.DoEvents()
            Randomize()
            ' Get a new random number to pick one of the remaining locations.
            Count = Int(Rnd() * 5 + 1)
        Loop

        ' Place the other buttons in the remaining locations.

        Me.btnEvaluate.Left = pos(Count)
        ' btnRegCode takes whichever of pos(4) and pos(5) btnEvaluate did not.
        If Count = 5 Then
            Me.btnRegCode.Left = pos(4)
        Else
            Me.btnRegCode.Left = pos(5)
        End If


    End Function


    ''' <summary>
    ''' A registered license returns early, so the bar, label and button order stay as designed and
    ''' EndApp stays False.
    ''' </summary>
    Public Sub LoadData()
        'Check to see if Maptitude is present

        'Get Stored License Bools from Registry
        Dim license As New Licensing

        ' In the trial, Maptitude stays as Startup made it available (off once the trial has ended).
        UserSession.HasMaptitude = license.HasMaptitude Or (Not license.IsRegistered And license.IsMaptitudeAvailable)
        UserSession.MaptitudeDemoExpired = license.MaptitudeDemoExpired
        UserSession.IsMaptitudeDemo = license.IsMaptitudeDemo

        'Check to see if AD is registered
        If license.IsRegistered = True Then
            Me.IsRegistered = True
            Me.UserDataFeeds = license.UserDataFeeds
            Me.ComputerID = license.ComputerId
            Me.CustomerID = license.CustomerId
            Me.IsSiteLicense = license.IsSiteLicense

            ' An empty feed string and the basic feed name both map to "Basic ZipCode Data".
            If Me.UserDataFeeds = "" Or Me.UserDataFeeds = "Basic ZipCode Data" Then
                Me.DataProvided = "Basic ZipCode Data"
            Else
                Me.DataProvided = Me.UserDataFeeds
            End If
            Return
        Else
            Me.IsRegistered = False
            Me.UserDataFeeds = license.UserDataFeeds
            Me.ComputerID = license.ComputerId
            Me.CustomerID = license.CustomerId
            Me.IsSiteLicense = license.IsSiteLicense
            'If Not registered check date left in trial
            Dim trialDaysLeft As Long = license.GetTrialDays()

            'Determine Data warning to display
            If Me.IsRegistered = True Then
                If Me.UserDataFeeds = "" Or Me.UserDataFeeds = "Basic ZipCode Data" Then
                    Me.DataProvided = "Basic ZipCode Data"
                Else
                    Me.DataProvided = Me.UserDataFeeds
                End If
                'Check if trial period has expired but user has data feeds.
            ElseIf Me.IsRegistered = False And (Strings.Left(Me.UserDataFeeds, 20) = "Premium ZipCode Data") Then
                ' Only the first 20 characters are compared, so any feed name that starts with
                ' "Premium ZipCode Data" matches.
                If trialDaysLeft > 0 Then
                    Me.DataProvided = Me.UserDataFeeds
                Else
                    Me.DataProvided = "Trial Period Has Ended"
                End If
            Else
                If trialDaysLeft > 0 Then
                    Me.DataProvided = "Premium ZipCode Demo"
                Else
                    Me.DataProvided = "Trial Period Has Ended"
                End If
            End If


            'get trial days remaining
            If trialDaysLeft < 0 Then trialDaysLeft = 0


            ' The clamp above is needed because ProgressBar.Value throws
            ' ArgumentOutOfRangeException outside Minimum..Maximum.
            ProgressBar1.Maximum = 30
            ProgressBar1.Value = trialDaysLeft
            Label1.Text = "You have " & trialDaysLeft & " Days left to evaluate this software." & vbCrLf & "After this time, you will be required to purchase the software."

            'Disable Evaluate button when days left = 0
            If trialDaysLeft = 0 Then
                btnEvaluate.Enabled = False
                Label1.Text = "Your free trial has expired." & vbCrLf + "You must purchase this software to continue!"
                Label1.ForeColor = Color.Red
            End If
            RandomButtons()

            ' Stays True unless btnEvaluate is clicked, and that button is disabled once no trial
            ' days remain.
            EndApp = True
            license = Nothing

        End If

    End Sub

    Public Sub New(ByRef addin As Object, ByRef objApp As Excel._Application)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _addin = addin
        _objApp = objApp

        LoadData()

    End Sub

    Private Sub btnSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSupport.Click
        ' Disposing the Process object only releases its handle, and the started browser keeps
        ' running.
        Using P As New System.Diagnostics.Process()
            P.StartInfo = New ProcessStartInfo("iexplore", "https://www.vendor.example/support/tutorials/")
            P.Start()
        End Using
    End Sub

    Private Sub btnEvaluate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvaluate.Click

        ' The form is hidden, not closed, so it is not disposed and EndApp and the other public
        ' fields stay readable.
        EndApp = False

        'Hide Trial warning Form
        Me.Hide()
        AddinModule.CheckForTrial = False

    End Sub

    Private Sub btnRegCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegCode.Click
        Using P As New System.Diagnostics.Process()
            P.StartInfo = New ProcessStartInfo("iexplore", "https://www.vendor.example/buy-now/")
            P.Start()
        End Using
    End Sub


End Class
