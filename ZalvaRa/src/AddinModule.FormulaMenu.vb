Option Strict Off 'for developer | Off
Option Explicit On 'for developer | On
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    'component designer variable

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The designer container is disposed only on an explicit Dispose. The base class is
            ' disposed in Finally, so it is disposed even if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "EXCEL MENU AND TOOLBAR"

    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnCDXCBSA_Click
    '' Desc  : Click event for ZipStream CBSA toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnCDXCBSA_Click(ByVal sender As System.Object) Handles cmbtnCDXCBSA.Click
        'Call the CBSA Function
        CDXCBSA()
    End Sub

    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENCensus_Click
    '' Desc  : Click event for ZipStream Census 2000 toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENCensus_Click(ByVal sender As System.Object) Handles cmbtnJALRARENCensus.Click
        'Call the Census 2000 Function
        JALRARENCensus()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENCensus2_Click
    '' Desc  : Click event for ZipStream Census 2010 toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENCensus2_Click(ByVal sender As System.Object) Handles cmbtnJALRARENCensus2.Click
        ' Calls JALRARENCensus2, which is a separate routine from JALRARENCensus2010 used by the
        ' next handler.
        JALRARENCensus2()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENCensus2010_Click
    '' Desc  : Click event for ZipStream Census 2010 toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENCensus2010_Click(ByVal sender As System.Object) Handles cmbtnJALRARENCensus2010.Click
        'Call the Census 2010 Function
        JALRARENCensus2010()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENCensus2020_Click
    '' Desc  : Click event for ZipStream Census 2020 toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENCensus2020_Click(ByVal sender As System.Object) Handles cmbtnJALRARENCensus2020.Click
        'Call the Census 2020 function
        JALRARENCensus2020()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENCity_Click
    '' Desc  : Click event for ZipStream city toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENCity_Click(ByVal sender As System.Object) Handles cmbtnJALRARENCity.Click
        JALRARENCity()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENClosestZip_Click
    '' Desc  : Click event for ZipStream closest zip toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENClosestZip_Click(ByVal sender As System.Object) Handles cmbtnJALRARENClosestZip.Click
        'Call the closest zip function
        JALRARENClosestZip()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENCounty_Click
    '' Desc  : Click event for ZipStream county toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENCounty_Click(ByVal sender As System.Object) Handles cmbtnJALRARENCounty.Click
        'Call the county function
        JALRARENCounty()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENDistance_Click
    '' Desc  : Click event for ZipStream distance toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENDistance_Click(ByVal sender As System.Object) Handles cmbtnJALRARENDistance.Click
        'Call the Distance Formula
        JALRARENDistance()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENDistance2WP_Click
    '' Desc  : Click event for ZipStream distance between two points toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENDistance2WP_Click(ByVal sender As System.Object) Handles cmbtnJALRARENDistance2WP.Click
        'Call the two point distance function
        JALRARENDistance2WP()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENFindZip_Click
    '' Desc  : Click event for ZipStream Find Zip toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENFindZip_Click(ByVal sender As System.Object) Handles cmbtnJALRARENFindZip.Click
        'Call the Find Zip Code function
        JALRARENFindzip()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: cmbtnJALRARENLocateMP_Click
    '' Desc  : Click event for ZipStream Locate MapPoint toolbar button
    ''---------------------------------------------------------------------------------------
    Private Sub cmbtnJALRARENLocateMP_Click(ByVal sender As System.Object) Handles cmbtnJALRARENLocateMP.Click
        'Call the Locate a Market function
        JALRARENLocateMP()
    End Sub

    ''' <summary>
    ''' Each Handles clause binds to a designer-declared control field. Renaming or removing that
    ''' control requires updating the clause, or the button stops doing anything.
    ''' </summary>
    Private Sub cmbtnJALRARENRouteBing_Click(ByVal sender As System.Object) Handles cmbtnJALRARENRouteBing.Click
        'Call the Route a Market function
        JALRARENRouteBing()
    End Sub
    Private Sub cmbtnJALRARENLocateBing_Click(ByVal sender As System.Object) Handles cmbtnJALRARENLocateBing.Click
        'Call the Locate a Market function
        JALRARENLocateBing()
    End Sub
    Private Sub cmbtnJALRARENRadius_Click(ByVal sender As System.Object) Handles cmbtnJALRARENRadius.Click
        'Call the Radius function
        JALRARENRadius()
    End Sub

    Private Sub cmbtnJALRARENRouteMP_Click(ByVal sender As System.Object) Handles cmbtnJALRARENRouteMP.Click
        'Call the Route a Market function
        JALRARENRouteMP()
    End Sub
    Private Sub cmbtnJALRARENState_Click(ByVal sender As System.Object) Handles cmbtnJALRARENState.Click
        JALRARENState()
    End Sub
    Private Sub cmbtnJALRARENTract_Click(ByVal sender As System.Object) Handles cmbtnJALRARENTract.Click
        'Call the census track level
        JALRARENTract()
    End Sub
    Private Sub cmbtnJALRARENZipList_Click(ByVal sender As System.Object) Handles cmbtnJALRARENZipList.Click
        'Call the zip code list
        JALRARENZipList()
    End Sub
    ''---------------------------------------------------------------------------------------
    '' Method: DataUpdateCheck
    '' Desc  : Is there an update to the data?
    ''---------------------------------------------------------------------------------------
    Private Sub DataUpdateCheck()
        ' Any error ends the check without a message. The Finally block still runs on every exit,
        ' including the Exit Sub lines, so the cursor is always restored and CheckData cleared.
        Try

            Dim dbs = UserSession.DatabaseSettings

            ' FirstOrDefault gives Nothing when no setting is international. One international
            ' database anywhere in the session skips the whole data-age check.
            Dim internationalDb = (From m In dbs Where m.IsInternational).FirstOrDefault

            If internationalDb IsNot Nothing Then
                Exit Sub
            End If

            ' And binds tighter than Or. This reads as (CheckForTrial and not registered) Or
            ' CheckData False Or no update date on record, and any one of the three exits.
            If CheckForTrial = True And UDF.IsRegistered = False Or CheckData = False Or UDF.DataLastUpdate = "Field Not Found" Then Exit Sub
            ' A new last-update date from the data re-arms the reminder. Once the dates match, the
            ' warning state is left alone.
            If Not UDF.DataWarnDate = UDF.DataLastUpdate Then
                ' reset warning date if server date is different then current warning date
                UDF.DataWarnDate = UDF.DataLastUpdate
                ' DataWarn = 1 means the reminder may show. Other values keep it from showing
                ' until the update date changes.
                UDF.DataWarn = 1 'reset to warn again after last update
            End If
            ' Not applies to the whole comparison, so the dialog shows only when the gap is over
            ' 61 days. Math.Abs counts both directions: a warn date 70 days ago or 70 days ahead
            ' both give 70 and show the dialog, while 61 does not. With Option Strict Off, And
            ' evaluates both sides. An unparseable date throws in CType and falls to the Catch.
            If UDF.DataWarn = 1 And Not (Math.Abs(DateDiff("D", CType(UDF.DataWarnDate, Date), Now()))) <= 61 Then
                ' ShowDialog blocks until the user closes the form. A form shown modally is not
                ' disposed on close, so Using disposes it here.
                Using fs As New DataWarn(Me, Me.ExcelApp)
                    fs.ShowDialog()
                End Using
            End If
        Catch ex As Exception
        Finally
            Me.ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            ' Clearing the shared flag means one request gives one check. Later calls exit at the
            ' guard above until CheckData is set True again.
            CheckData = False
        End Try
    End Sub

    Private Sub cmbtnZip4_Click(ByVal sender As System.Object) Handles cmbtnZip4.Click, AdxCommandBarButton11.Click
        JALRARENZip4()
    End Sub

    ''' <summary>
    ''' This button, cmbtnJALRARENGeoDataUsage1 and the ribbon button all open the same settings.
    ''' Behaviour belongs in ShowJALRARENGeoDataSettings.
    ''' </summary>
    Private Sub cmbtnJALRARENGeoDataUsage_Click(sender As Object) Handles cmbtnJALRARENGeoDataUsage.Click
        ShowJALRARENGeoDataSettings()
    End Sub

    Private Sub cmbtnJALRARENGeoDataUsage1_Click(sender As Object) Handles cmbtnJALRARENGeoDataUsage1.Click
        ShowJALRARENGeoDataSettings()
    End Sub

    ''' <summary>
    ''' The pressed argument is not read, so the ribbon button acts the same in either state.
    ''' </summary>
    Private Sub rbtnJALRARENGeoDataUsage_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENGeoDataUsage.OnClick
        ShowJALRARENGeoDataSettings()
    End Sub

    ''' <summary>
    ''' Only a toolbar button is wired to JALRARENLocateMaptitude here. Routing to Maptitude has
    ''' three controls.
    ''' </summary>
    Private Sub cmbtnJALRARENLocateMaptitude_Click(sender As Object) Handles cmbtnJALRARENLocateMaptitude.Click
        JALRARENLocateMaptitude()
    End Sub

    Private Sub rbtnJALRARENRouteMaptitude_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENRouteMaptitude.OnClick
        JALRARENRouteMaptitude()
    End Sub

    Private Sub cmbtnJALRARENRouteMaptitude_Click(sender As Object) Handles cmbtnJALRARENRouteMaptitude.Click
        JALRARENRouteMaptitude()
    End Sub

    Private Sub cmbtnRouteMaptitude_Click(sender As Object) Handles cmbtnRouteMaptitude.Click
        'Call the Route to Maptitude function
        JALRARENRouteMaptitude()
    End Sub

    ''' <summary>
    ''' Three controls call JALRARENRouteHere. A change to routing goes in that routine so all three
    ''' stay in step.
    ''' </summary>
    Private Sub cmbtnRouteHere_Click(sender As Object) Handles cmbtnRouteHere.Click
        JALRARENRouteHere()
    End Sub

    Private Sub cmbtnJALRARENRouteHere_Click(sender As Object) Handles cmbtnJALRARENRouteHere.Click
        JALRARENRouteHere()
    End Sub

    Private Sub rbtnJALRARENRouteHere_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENRouteHere.OnClick
        JALRARENRouteHere()
    End Sub

    ''' <summary>
    ''' Locate Here has a ribbon button and two toolbar buttons, all calling JALRARENLocateHere.
    ''' </summary>
    Private Sub rbtnJALRARENLocateHere_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENLocateHere.OnClick
        JALRARENLocateHere()
    End Sub

    Private Sub cmbtnJALRARENLocateHere_Click(sender As Object) Handles cmbtnJALRARENLocateHere.Click
        JALRARENLocateHere()
    End Sub

    Private Sub cmbtnLocateHere_Click(sender As Object) Handles cmbtnLocateHere.Click
        'Call the Locate a market function
        JALRARENLocateHere()
    End Sub

    ''' <summary>
    ''' Route Google and Locate Google each have three entry points that call one routine per
    ''' action.
    ''' </summary>
    Private Sub cmbtnRouteGoogle_Click(sender As Object) Handles cmbtnRouteGoogle.Click
        'Call the Route to Google Maps function
        JALRARENRouteGoogle()
    End Sub

    Private Sub cmbtnJALRARENRouteGoogle_Click(sender As Object) Handles cmbtnJALRARENRouteGoogle.Click
        'Call the Route to Google Maps function
        JALRARENRouteGoogle()
    End Sub

    Private Sub rbtnJALRARENRouteGoogle_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENRouteGoogle.OnClick
        JALRARENRouteGoogle()
    End Sub

    Private Sub rbtnJALRARENLocateGoogle_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENLocateGoogle.OnClick
        JALRARENLocateGoogle()
    End Sub

    Private Sub cmbtnJALRARENLocateGoogle_Click(sender As Object) Handles cmbtnJALRARENLocateGoogle.Click
        JALRARENLocateGoogle()
    End Sub

    Private Sub cmbtnLocateGoogle_Click(sender As Object) Handles cmbtnLocateGoogle.Click
        'Call the Locate a market function
        JALRARENLocateGoogle()
    End Sub

#End Region


End Class
