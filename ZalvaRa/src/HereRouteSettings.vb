' A settings dialog for HERE routing that copies option flags between the shared UDF fields and
' its checkboxes and drop-down lists. The constructor reads each UDF value into a control.
' btnOK_Click writes each control back, as 1/0 flags or list indices. _isLoading is set for the
' whole constructor so that chkRouteOptimize_CheckedChanged, which fires as the constructor sets
' checkboxes, skips its charge warning. Route optimizing and waypoint validation are linked: while
' optimizing is on, validation is forced on and locked.
Imports Excel = Microsoft.Office.Interop.Excel
Imports JALRAREN.ZipStream
Imports JALRAREN.ZipStream.Client
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Data.Entities.ZipStream


Public Class HereRouteSettings
    Private _objApp As Excel._Application
    Private _addin As Object
    Private _dataFeed As DataFeed
    ''' <summary>
    ''' True only while the constructor runs. It lets the CheckedChanged handler tell programmatic
    ''' changes from user clicks.
    ''' </summary>
    Private _isLoading As Boolean

    Private _cancelled As Boolean
    Public Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Converts each checkbox to 1 (checked) or 0 and stores each list's SelectedIndex. The
    ''' constructor reads them back with the same encoding.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If Me.chkRouteOptimize.Checked Then
            UDF.RouteOptimizeHere = 1
        Else
            UDF.RouteOptimizeHere = 0
        End If

        If Me.chkFixedEnd.Checked Then
            UDF.FixedEndHere = 1
        Else
            UDF.FixedEndHere = 0
        End If

        If Me.chkValidateWayPoints.Checked Then
            UDF.HereValidateWP = 1
        Else
            UDF.HereValidateWP = 0
        End If

        If Me.AvoidHighways.Checked Then
            UDF.HereAvoidHighways = 1
        Else
            UDF.HereAvoidHighways = 0
        End If

        If Me.AvoidTolls.Checked Then
            UDF.HereAvoidTolls = 1
        Else
            UDF.HereAvoidTolls = 0
        End If

        If Me.chkSummaryMap.Checked Then
            UDF.HereSummaryMap = 1
        Else
            UDF.HereSummaryMap = 0
        End If

        If Me.chkWayPointList.Checked Then
            UDF.HereWayPointList = 1
        Else
            UDF.HereWayPointList = 0
        End If
        If Me.chkUseTimeAwareRouting.Checked Then
            UDF.HereTimeAwareRouting = 1
        Else
            UDF.HereTimeAwareRouting = 0
        End If


        ' Raw indices are stored, so their meaning depends on the order of Items added in the
        ' constructor. For example, "400 X 400" is index 2; reordering the list would change what
        ' a stored 2 selects.
        UDF.HereDirArray = Me.cmbResultOut.SelectedIndex
        UDF.HereMapStyle = Me.cmbMapStyle.SelectedIndex
        UDF.HereMapSize = Me.cmbMapSize.SelectedIndex


        ' Any error while closing is ignored. Whatever form is currently active is the one that
        ' gets closed.
        On Error Resume Next
        System.Windows.Forms.Form.ActiveForm.Close()

    End Sub

    Public Sub New()

        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        ' Must be set before the first Checked assignment below, because that assignment can raise
        ' chkRouteOptimize_CheckedChanged.
        Me._isLoading = True

        'Add any initialization after the InitializeComponent() call.
        If UDF.HereValidateWP = 1 Then
            Me.chkValidateWayPoints.Checked = True
        Else
            Me.chkValidateWayPoints.Checked = False
        End If
        ' Mirrors the CheckedChanged handler: optimizing forces validation on and disables its
        ' checkbox.
        If UDF.RouteOptimizeHere = 1 Then
            Me.chkRouteOptimize.Checked = True
            Me.chkValidateWayPoints.Checked = True
            'setting Validate Here Waypoint input when optimize is checked to yes
            Me.chkValidateWayPoints.Enabled = False
        Else
            Me.chkRouteOptimize.Checked = False
        End If
        ' The stop count in the optimize label depends on the fixed end: 4 or more with a fixed
        ' end, 3 or more otherwise.
        If UDF.FixedEndHere = 1 Then
            Me.chkFixedEnd.Checked = True
            Me.chkRouteOptimize.Text = "Optimize Routes (4 or More Stops)"
        Else
            Me.chkFixedEnd.Checked = False
            Me.chkRouteOptimize.Text = "Optimize Routes (3 or More Stops)"
        End If

        ' Recomputes validation as an OR, overriding the earlier assignment. For example,
        ' HereValidateWP = 0 with RouteOptimizeHere = 1 still leaves the box checked.
        If UDF.HereValidateWP = 1 OrElse UDF.RouteOptimizeHere = 1 Then
            Me.chkValidateWayPoints.Checked = True
        Else
            Me.chkValidateWayPoints.Checked = False
        End If

        If UDF.HereAvoidHighways = 1 Then
            Me.AvoidHighways.Checked = True
        Else
            Me.AvoidHighways.Checked = False
        End If

        If UDF.HereAvoidTolls = 1 Then
            Me.AvoidTolls.Checked = True
        Else
            Me.AvoidTolls.Checked = False
        End If

        ' Lists must be filled before SelectedIndex is assigned from UDF below. The SelectedText
        ' defaults here are then replaced by those stored indices. A stored index outside the list
        ' range, such as HereMapSize above 8, makes the assignment throw.
        With Me.cmbResultOut.Items
            .Add("Array Formula")
            .Add("Single String")
            Me.cmbResultOut.SelectedText = "Array Formula"
        End With

        With Me.cmbMapStyle.Items
            .Add("Normal")
            .Add("Satellite")
            .Add("Terrain")
            .Add("Hybrid")
            Me.cmbMapStyle.SelectedText = "Normal"
        End With
        With Me.cmbMapSize.Items
            .Add("300 X 300")
            .Add("350 X 350")
            .Add("400 X 400")
            .Add("500 X 500")
            .Add("700 X 700")
            .Add("1000 X 1000")
            .Add("1200 X 1200")
            .Add("1500 X 1500")
            .Add("2000 X 1500")
            Me.cmbMapSize.SelectedText = "400 X 400"
        End With

        If UDF.HereSummaryMap = 1 Then
            Me.chkSummaryMap.Checked = True
        Else
            Me.chkSummaryMap.Checked = False
        End If

        If UDF.HereWayPointList = 1 Then
            Me.chkWayPointList.Checked = True
        Else
            Me.chkWayPointList.Checked = False
        End If

        If UDF.HereTimeAwareRouting = 1 Then
            Me.chkUseTimeAwareRouting.Checked = True
        Else
            Me.chkUseTimeAwareRouting.Checked = False
        End If

        Me.cmbResultOut.SelectedIndex = UDF.HereDirArray
        Me.cmbMapStyle.SelectedIndex = UDF.HereMapStyle
        Me.cmbMapSize.SelectedIndex = UDF.HereMapSize

        ' Shows how many requests the session's HERE API object reports.
        Me.Label4.Text = "You have made " & UserSession.HereApi.HereDataRequestCount() & "  request(s) to Here Api Services in this Excel session."
        Me._isLoading = False

    End Sub

    ''' <summary>
    ''' Only hides the form. No UDF field is written, so the stored settings are left as they were.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Hide()

    End Sub

    ''' <summary>
    ''' Opens the API key dialog modally and disposes it afterwards. Any exception is shown in a
    ''' message box instead of propagating.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Using keyForm As New HereApiKey
                keyForm.ShowDialog()
            End Using

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ZalvaRa.HereRouteSettings: " + ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    Private Sub chkRouteOptimize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRouteOptimize.CheckedChanged
        Try
            If Me.chkRouteOptimize.Checked = True Then
                ' No warning while the constructor is restoring saved settings.
                If Me._isLoading = False Then
                    MsgBox("Please note when optimizing routes is turned on, you may incur additional charges from HERE.", vbExclamation, "Additional HERE Charges")
                End If

                ' Locks validation on while optimizing. Unchecking optimize re-enables the box but
                ' leaves it checked.
                Me.chkValidateWayPoints.Checked = True
                'setting Validate Here Waypoint input when optimize is checked to yes
                Me.chkValidateWayPoints.Enabled = False
            Else
                Me.chkValidateWayPoints.Enabled = True
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ZalvaRa.GoogleRouteSettings: " + ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
