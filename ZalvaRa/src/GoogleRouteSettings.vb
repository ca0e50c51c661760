' A settings dialog that copies shared Google routing options from udf into its checkboxes and
' combo boxes when constructed, and writes them back when OK is clicked. The flags travel as 1 or
' 0 integers, and the combo choices travel as raw item indexes. The constructor raises _isLoading
' while it restores state, so the route-optimize handler can tell a restore from a user click.
' Turning route optimization on forces waypoint validation on and locks it. The remaining buttons
' open modal dialogs for the API key and the service check.
Imports System.Net.Mail
Imports System.Windows.Forms
Imports JALRAREN.ZipStream
Imports JALRAREN.Common.Extensions
Imports JALRAREN.Data.Entities.ZipStream
Imports Excel = Microsoft.Office.Interop.Excel 'Office Excel

Public Class GoogleRouteSettings

    ''' <summary>
    ''' Each checkbox maps to 1 when checked and 0 otherwise. The combo values are stored as
    ''' indexes, so their meaning depends on the order the items are added in New; reordering those
    ''' lists changes what existing saved values select.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If chkRouteOptimize.Checked = True Then
            udf.RouteOptimizeGoogle = 1
        Else
            udf.RouteOptimizeGoogle = 0
        End If

        If chkFixedEnd.Checked = True Then
            udf.FixedEndGoogle = 1
        Else
            udf.FixedEndGoogle = 0
        End If

        If chkValidateWayPoints.Checked = True Then
            udf.GoogleValidateWP = 1
        Else
            udf.GoogleValidateWP = 0
        End If

        If AvoidHighways.Checked = True Then
            udf.GoogleAvoidHighways = 1
        Else
            udf.GoogleAvoidHighways = 0
        End If

        If AvoidTolls.Checked = True Then
            udf.GoogleAvoidTolls = 1
        Else
            udf.GoogleAvoidTolls = 0
        End If

        If chkSummaryMap.Checked = True Then
            udf.GoogleSummaryMap = 1
        Else
            udf.GoogleSummaryMap = 0
        End If

        If chkWayPointList.Checked = True Then
            udf.GoogleWayPointList = 1
        Else
            udf.GoogleWayPointList = 0
        End If

        If chkUseTimeAwareRouting.Checked = True Then
            udf.GoogleTimeAwareRouting = 1
        Else
            udf.GoogleTimeAwareRouting = 0
        End If

        udf.GoogleDirArray = cmbResultOut.SelectedIndex
        udf.GoogleMapStyle = cmbMapStyle.SelectedIndex
        udf.GoogleMapSize = cmbMapSize.SelectedIndex

        ' By this point every setting has already been written to udf, so any error raised while
        ' closing is ignored and cannot lose the chosen values.
        On Error Resume Next
        Me.Close()
    End Sub

    Private _objApp As Excel._Application

    Private _addin

    Private _dataFeed As DataFeed

    ''' <summary>
    ''' True only while the constructor runs. chkRouteOptimize_CheckedChanged reads it to skip the
    ''' charge warning when a saved "on" value is restored.
    ''' </summary>
    Private _isLoading As Boolean

    Public Property Cancelled As Boolean

    ''' <summary>
    ''' Order matters: waypoint validation is restored first, and then an enabled route optimization
    ''' overrides it. For example, GoogleValidateWP = 0 with RouteOptimizeGoogle = 1 ends with the
    ''' validate box checked and disabled. Setting chkRouteOptimize.Checked also raises its
    ''' CheckedChanged handler, which applies the same lock.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _isLoading = True
        If udf.GoogleValidateWP = 1 Then
            chkValidateWayPoints.Checked = True
        Else
            chkValidateWayPoints.Checked = False
        End If

        If udf.RouteOptimizeGoogle = 1 Then
            chkRouteOptimize.Checked = True
            chkValidateWayPoints.Checked = True
            chkValidateWayPoints.Enabled = False
        Else
            chkRouteOptimize.Checked = False
        End If

        ' A fixed end only changes the stop threshold shown in the label, from 3 to 4. The label
        ' is set here and is not updated if the box is toggled later.
        If udf.FixedEndGoogle = 1 Then
            chkFixedEnd.Checked = True
            chkRouteOptimize.Text = "Optimize Routes (4 or More Stops)"
        Else
            chkFixedEnd.Checked = False
            chkRouteOptimize.Text = "Optimize Routes (3 or More Stops)"
        End If

        If udf.GoogleAvoidHighways = 1 Then
            AvoidHighways.Checked = True
        Else
            AvoidHighways.Checked = False
        End If

        If udf.GoogleAvoidTolls = 1 Then
            AvoidTolls.Checked = True
        Else
            AvoidTolls.Checked = False
        End If

        With cmbResultOut.Items
            .Add("Array Formula")
            .Add("Single String")
        End With

        ' This text is only a starting value. The selections that stick are applied from the udf
        ' indexes further down.
        cmbResultOut.SelectedText = "Array Formula"

        With cmbMapStyle.Items
            .Add("Normal")
            .Add("Satellite")
            .Add("Terrain")
            .Add("Hybrid")
        End With

        cmbMapStyle.SelectedText = "Normal"

        With cmbMapSize.Items
            .Add("300 X 300")
            .Add("350 X 350")
            .Add("400 X 400")
            .Add("500 X 500")
            .Add("640 X 640")
        End With

        cmbMapSize.SelectedText = "400 X 400"

        If udf.GoogleSummaryMap = 1 Then
            chkSummaryMap.Checked = True
        Else
            chkSummaryMap.Checked = False
        End If

        If udf.GoogleWayPointList = 1 Then
            chkWayPointList.Checked = True
        Else
            chkWayPointList.Checked = False
        End If

        If udf.GoogleTimeAwareRouting = 1 Then
            chkUseTimeAwareRouting.Checked = True
        Else
            chkUseTimeAwareRouting.Checked = False
        End If

        ' Each index must fit its list, which is 0–1, 0–3 and 0–4 respectively, or -1. Any other
        ' value makes the assignment throw, and the dialog is not created.
        cmbResultOut.SelectedIndex = udf.GoogleDirArray
        cmbMapStyle.SelectedIndex = udf.GoogleMapStyle
        cmbMapSize.SelectedIndex = udf.GoogleMapSize
        Label4.Text = "You have made " & UserSession.GoogleMapsApi.GoogleDataRequestCount() & "  request(s) to Google Api Services in this Excel session."

        ' The service check is offered only when an API key is already set.
        If StringExtensions.IsNullOrEmpty(udf.GoogleApiKey) Then
            btnCheckGoogleServices.Visible = False
        Else
            btnCheckGoogleServices.Visible = True
        End If

        _isLoading = False
    End Sub

    ''' <summary>
    ''' The form is hidden rather than closed, and udf is left untouched, so any edits made in the
    ''' dialog are discarded.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' After the key dialog closes, the check button is revealed if a key now exists. The button is
    ''' never hidden here, even if the key was cleared.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Using myApiKey As New GoogleApiKey
                myApiKey.ShowDialog()
            End Using

            If StringExtensions.IsNullOrEmpty(udf.GoogleApiKey) Then
            Else
                btnCheckGoogleServices.Visible = True
            End If

        Catch ex As Exception
            MessageBox.Show("ZalvaRa.GoogleRouteSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs both on user clicks and during construction. Unchecking re-enables the validate box but
    ''' leaves its checked state as it was.
    ''' </summary>
    Private Sub chkRouteOptimize_CheckedChanged(sender As Object, e As EventArgs) Handles chkRouteOptimize.CheckedChanged
        Try

            If chkRouteOptimize.Checked = True Then
                If _isLoading = False Then
                    MsgBox("Please note when optimizing routes is turned on, you may incur additional charges from Google.", MsgBoxStyle.Exclamation, "Additional Google Charges")
                End If

                chkValidateWayPoints.Checked = True
                chkValidateWayPoints.Enabled = False
            Else
                chkValidateWayPoints.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.GoogleRouteSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The button is normally visible only when a key exists, but the key is checked again here
    ''' before the modal check dialog is opened and then disposed.
    ''' </summary>
    Private Sub btnCheckGoogleServices_Click(sender As Object, e As EventArgs) Handles btnCheckGoogleServices.Click

        Try
            If StringExtensions.IsNullOrEmpty(udf.GoogleApiKey) Then
                MsgBox("Please first set your Google Api Please note when optimizing routes is turned on, you may incur additional charges from Google.", MsgBoxStyle.Exclamation, "Additional Google Charges")
            Else
                Using myGoogleServiceCheck As New GoogleServiceCheck
                    myGoogleServiceCheck.ShowDialog()
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.GoogleServiceCheck: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

End Class
