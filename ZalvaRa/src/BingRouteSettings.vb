' A Windows form for editing Bing Maps route settings. The constructor copies shared values from
' UDF into the checkboxes, combo boxes and time picker. OK writes them back as 1/0 flags, combo
' indexes and a time string, then closes the active form; Cancel only hides the form. Two checkbox
' pairs exclude each other as they are ticked, and the optimize label tracks the fixed-end box.
Imports Microsoft.Office.Interop

Public Class BingRouteSettings
    Private _objApp As Excel._Application
    Private _addin As Object
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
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
    ''' Every value is written to UDF before the form closes.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Each box becomes a 1/0 integer flag. The constructor reads the same flags with "= 1", so
        ' a flag holding any other value loads as unchecked.
        If CheckBox1.Checked = True Then
            UDF.BingAvoidHighways = 1
        Else
            UDF.BingAvoidHighways = 0
        End If

        If CheckBox2.Checked = True Then
            UDF.BingAvoidTolls = 1
        Else
            UDF.BingAvoidTolls = 0
        End If

        If CheckBox3.Checked = True Then
            UDF.BingAvoidmHighways = 1
        Else
            UDF.BingAvoidmHighways = 0
        End If

        If CheckBox4.Checked = True Then
            UDF.BingAvoidmTolls = 1
        Else
            UDF.BingAvoidmTolls = 0
        End If

        If CheckBox5.Checked = True Then
            UDF.BingValidateWP = 1
        Else
            UDF.BingValidateWP = 0
        End If

        If chkSummaryMap.Checked = True Then
            UDF.BingSummaryMap = 1
        Else
            UDF.BingSummaryMap = 0
        End If

        If chkWayPointList.Checked = True Then
            UDF.BingWayPointList = 1
        Else
            UDF.BingWayPointList = 0
        End If

        If chkRouteOptimize.Checked Then
            UDF.RouteOptimizeBing = 1
        Else
            UDF.RouteOptimizeBing = 0
        End If

        If chkFixedEnd.Checked = True Then
            UDF.FixedEndBing = 1
        Else
            UDF.FixedEndBing = 0
        End If

        If chkUseBing.Checked Then
            UDF.UseBing = 1
        Else
            UDF.UseBing = 0
        End If

        ' TimeValue keeps only the time of day from the picker and stores it as a string. The
        ' constructor puts today's date back in front of it, so only the time survives a round
        ' trip.
        UDF.BingStartTime = CType(TimeValue(DTStart.Value), String)

        ' Combo selections are stored by position, not text, so they depend on the item order
        ' added in the constructor. For example, MapSize 2 means "400 X 400".
        UDF.BingDirArray = cmbResultOut.SelectedIndex
        UDF.MapStyle = cmbMapStyle.SelectedIndex
        UDF.MapSize = cmbMapSize.SelectedIndex

        ' Errors from closing, such as there being no active form, are ignored and the handler
        ' just returns.
        On Error Resume Next
        System.Windows.Forms.Form.ActiveForm.Close()
    End Sub

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Controls are filled only after InitializeComponent has created them. Setting Checked
        ' here also runs the CheckedChanged handlers below.
        If UDF.RouteOptimizeBing = 1 Then
            Me.chkRouteOptimize.Checked = True
        Else
            Me.chkRouteOptimize.Checked = False
        End If

        ' The label reads "4 or More Stops" with a fixed end and "3 or More Stops" without one,
        ' the same texts chkFixedEnd_CheckedChanged sets later.
        If UDF.FixedEndBing = 1 Then
            Me.chkFixedEnd.Checked = True
            chkRouteOptimize.Text = "Optimize Routes (4 or More Stops)"
        Else
            Me.chkFixedEnd.Checked = False
            chkRouteOptimize.Text = "Optimize Routes (3 or More Stops)"
        End If

        If UDF.UseBing = 1 Then
            Me.chkUseBing.Checked = True
        Else
            Me.chkUseBing.Checked = False
        End If


        ' Loading the avoid pairs runs the exclusion handlers. If BingAvoidHighways and
        ' BingAvoidmHighways are both 1, checking CheckBox3 second clears CheckBox1, so only
        ' CheckBox3 shows as checked.
        If UDF.BingAvoidHighways = 1 Then
            Me.CheckBox1.Checked = True
        Else
            Me.CheckBox1.Checked = False
        End If

        If UDF.BingAvoidTolls = 1 Then
            Me.CheckBox2.Checked = True
        Else
            Me.CheckBox2.Checked = False
        End If
        If UDF.BingAvoidmHighways = 1 Then
            Me.CheckBox3.Checked = True
        Else
            Me.CheckBox3.Checked = False
        End If

        If UDF.BingAvoidmTolls = 1 Then
            Me.CheckBox4.Checked = True
        Else
            Me.CheckBox4.Checked = False
        End If

        If UDF.BingValidateWP = 1 Then
            Me.CheckBox5.Checked = True
        Else
            Me.CheckBox5.Checked = False
        End If

        ' Items are added in a fixed order that gives the stored indexes their meaning. The
        ' SelectedIndex taken from UDF at the end of the constructor decides the final selection.
        With Me.cmbResultOut.Items
            .Add("Array Formula")
            .Add("Single String")
            cmbResultOut.SelectedText = "Array Formula"
        End With

        With Me.cmbMapStyle.Items
            .Add("Aerial")
            .Add("Aerial with Labels")
            .Add("Collins Bart")
            .Add("Ordnance Survey")
            .Add("Road")
            cmbMapStyle.SelectedText = "Road"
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
            cmbMapSize.SelectedText = "400 X 400"
        End With

        If UDF.BingSummaryMap = 1 Then
            Me.chkSummaryMap.Checked = True
        Else
            Me.chkSummaryMap.Checked = False
        End If

        If UDF.BingWayPointList = 1 Then
            Me.chkWayPointList.Checked = True
        Else
            Me.chkWayPointList.Checked = False
        End If


        ' Today's date and the stored time string are joined and converted to a Date. Only the
        ' time part matters, because OK drops the date again.
        DTStart.Value = Date.Today & " " & UDF.BingStartTime
        cmbResultOut.SelectedIndex = UDF.BingDirArray
        cmbMapStyle.SelectedIndex = UDF.MapStyle
        cmbMapSize.SelectedIndex = UDF.MapSize

        ' The request count is read once, when the form is built, and is not refreshed while the
        ' form stays open.
        Me.Label4.Text = "You have made " & UserSession.BingMaps.BingMapsRequestCount() & "  request(s) to Bing Maps in this Excel session."
    End Sub

#End Region

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' Hides the form without writing anything to UDF or setting Cancelled. The instance and its
    ''' control states remain.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Sub BingRouteSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Opens the BingKey form modally, and Using disposes it once ShowDialog returns. Any exception
    ''' is shown in a message box prefixed with this form's name.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Using frmBK As New BingKey
                frmBK.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.BingRouteSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' CheckBox1 and CheckBox3 exclude each other: ticking one clears the other. Unticking clears
    ''' nothing, so both can be off.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged


        If CheckBox1.Checked = True Then
            CheckBox3.Checked = False

        End If
    End Sub

    ''' <summary>
    ''' CheckBox2 and CheckBox4 form the same kind of exclusive pair.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        If CheckBox2.Checked = True Then
            CheckBox4.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' This handler mirrors CheckBox1_CheckedChanged. Clearing CheckBox1 here raises its handler,
    ''' but that handler acts only on a tick, so the two handlers do not loop.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            CheckBox1.Checked = False
        End If
    End Sub

    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked = True Then
            CheckBox2.Checked = False
        End If

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub cmbMapStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMapStyle.SelectedIndexChanged

    End Sub

    Private Sub chkRouteOptimize_CheckedChanged(sender As Object, e As EventArgs) Handles chkRouteOptimize.CheckedChanged

    End Sub

    ''' <summary>
    ''' Keeps the optimize label in step with the fixed-end box while the form is open.
    ''' </summary>
    Private Sub chkFixedEnd_CheckedChanged(sender As Object, e As EventArgs) Handles chkFixedEnd.CheckedChanged

        If Me.chkFixedEnd.Checked = True Then
            chkRouteOptimize.Text = "Optimize Routes (4 or More Stops)"
        Else
            chkRouteOptimize.Text = "Optimize Routes (3 or More Stops)"
        End If
    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click

    End Sub

    ''' <summary>
    ''' CheckBox5's value is read only on OK. Changing it has no immediate effect.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged

    End Sub

End Class
