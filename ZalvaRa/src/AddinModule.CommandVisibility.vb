' Shows, hides, enables or disables the add-in's command-bar and ribbon commands based on the feed
' string in UDF.UserDataFeeds, UDF.IsRegistered and UDF's premium-table and tract flags.
' SetRCVersion works in layered passes where each later block may overwrite an earlier one, so a
' control's final state is whatever the last matching block assigns. It settles a primary set of
' cmbtn controls first, then copies those states onto ribbon buttons and duplicate command-bar
' buttons. SetMapPointFeatures later resets only the route and locate buttons from a registry
' flag, so whichever of the two runs last decides those buttons. Errors are swallowed in all three
' methods.
Option Strict On
Option Explicit On

Imports System.Runtime.CompilerServices
Imports Microsoft.Win32
Imports ADODB
Imports ZalvaRa.BasicFunctionality
Imports ZalvaRa.Modules
Imports JALRAREN.Data.Entities.ZipStream
Imports System.Web.UI
Imports System.Xml.XPath


Partial Public Class AddinModule
	Inherits AddinExpress.MSO.ADXAddinModule


    ''' <summary>
    ''' Decides visibility and enabling for the feed, registration and data flags, then mirrors the
    ''' results, so any new command must be set here before the mirroring section at the end.
    ''' </summary>
    Private Sub SetRCVersion()

        ' Any statement that raises is skipped and the next one runs, so a failed assignment
        ' leaves that control as it was and the method never throws to its caller.
        On Error Resume Next

        ' First pass: these four feeds lose the mapping group and its distance, radius, closest
        ' and route buttons; every other feed gets them all, and later blocks narrow from there.
        If UDF.UserDataFeeds = "Basic ZipCode Data FindZip" Or UDF.UserDataFeeds = "Basic ZipCode Data Free" Or UDF.UserDataFeeds = "Premium Data Express" Or UDF.UserDataFeeds = "Premium Data Population" Then

            Me.AdxRibbonGroup1.Visible = False
            Me.cmbtnRouteMP.Visible = False
            Me.cmbtnLocateMP.Visible = False
            Me.cmbtnDistance2WP.Visible = False
            Me.cmbtnRadius.Visible = False
            Me.cmbtnDistance.Visible = False
            Me.cmbtnClosestZip.Visible = False
        Else

            Me.AdxRibbonGroup1.Visible = True
            Me.cmbtnRouteMP.Visible = True
            Me.cmbtnLocateMP.Visible = True
            Me.cmbtnDistance2WP.Visible = True
            Me.cmbtnRadius.Visible = True
            Me.cmbtnDistance.Visible = True
            Me.cmbtnClosestZip.Visible = True
        End If

        ' Runs after the pass above, so Lite keeps radius, distance and closest-zip but loses the
        ' route, locate and two-waypoint buttons.
        If UDF.UserDataFeeds = "Basic ZipCode Data Lite" Then
            Me.cmbtnRouteMP.Visible = False
            Me.cmbtnLocateMP.Visible = False
            Me.cmbtnDistance2WP.Visible = False
        End If

        ' The zip list is hidden only for the Free feed and shown for every other feed.
        If UDF.UserDataFeeds = "Basic ZipCode Data Free" Then
            Me.cmbtnZipList.Visible = False

        Else
            Me.cmbtnZipList.Visible = True
        End If



        ' Net effect for MapPoint: radius is hidden and then shown again on the next lines, so
        ' only distance and closest-zip end up hidden, while zip list and the route and locate
        ' buttons stay visible.
        If UDF.UserDataFeeds = "Basic ZipCode Data MapPoint" Then
            Me.cmbtnZipList.Visible = True
            Me.cmbtnRadius.Visible = False
            Me.cmbtnDistance.Visible = False
            Me.cmbtnClosestZip.Visible = False

            Me.cmbtnRadius.Visible = True
            Me.cmbtnRouteMP.Visible = True
            Me.cmbtnLocateMP.Visible = True
            Me.cmbtnDistance2WP.Visible = True

        End If

        ' Tract starts hidden for every feed and is shown again only where HasTractData is
        ' checked.
        Me.cmbtnTract.Visible = False


        ' Registered users take the feed-based branch; unregistered users fall to the Else that
        ' shows every data and ACS button.
        If UDF.IsRegistered = True Then
            ' A 20-character prefix test, so any feed beginning with "Premium ZipCode Data"
            ' enters, as do the two Premium Data feeds named here.
            If Left(UDF.UserDataFeeds, 20) = "Premium ZipCode Data" Or UDF.UserDataFeeds = "Premium Data Express" Or UDF.UserDataFeeds = "Premium Data Population" Then


                ' Premium ZipCode feeds get the full data and mapping set, while Express and
                ' Population lose the popup and the mapping buttons.
                If UDF.UserDataFeeds <> "Premium Data Express" And UDF.UserDataFeeds <> "Premium Data Population" Then
                    Me.AdxCommandBarPopup4.Visible = True
                    Me.cmbtnAreaCode.Visible = True
                    Me.cmbtnStateData.Visible = True
                    Me.cmbtnCountyData.Visible = True
                    Me.cmbtnCity.Visible = True
                    Me.cmbtnCensus.Visible = True
                    Me.cmbtnCensus2.Visible = True
                    Me.cmbtnCensus2010.Visible = True
                    Me.cmbtnJALRARENCensus2020.Visible = True
                    Me.cmbtnCBSA.Visible = True
                    Me.cmbtnRadius.Visible = True
                    Me.cmbtnDistance.Visible = True
                    Me.cmbtnClosestZip.Visible = True
                    Me.cmbtnRouteMP.Visible = True
                    Me.cmbtnLocateMP.Visible = True
                    Me.cmbtnDistance2WP.Visible = True


                    ' Overrides the default hiding at the top of the method.
                    If UDF.HasTractData Then
                        Me.cmbtnTract.Visible = True
                    Else

                        Me.cmbtnTract.Visible = False
                    End If

                Else
                    Me.AdxCommandBarPopup4.Visible = False
                    Me.cmbtnRouteMP.Visible = False
                    Me.cmbtnLocateMP.Visible = False
                    Me.cmbtnDistance2WP.Visible = False
                    Me.cmbtnRadius.Visible = False
                    Me.cmbtnDistance.Visible = False
                    Me.cmbtnClosestZip.Visible = False

                End If

                ' ACS buttons need the exact string; a longer feed that only shares the prefix
                ' does not get them.
                If UDF.UserDataFeeds = "Premium ZipCode Data" Then
                    Me.cmbtnACSCBSA.Visible = True
                    Me.cmbtnACSCounty.Visible = True
                    Me.cmbtnACSPlace.Visible = True
                    Me.cmbtnACSState.Visible = True
                    Me.cmbtnACSZCTA.Visible = True
                Else
                    Me.cmbtnACSCBSA.Visible = False
                    Me.cmbtnACSCounty.Visible = False
                    Me.cmbtnACSPlace.Visible = False
                    Me.cmbtnACSState.Visible = False
                    Me.cmbtnACSZCTA.Visible = False
                End If

                ' The popup and the area code, state, CBSA, county and city buttons are only
                ' disabled, so they stay visible, while census, ACS and tract are hidden.
                If UDF.HasPremiumDataTables = False Then

                    Me.AdxCommandBarPopup4.Enabled = False
                    Me.cmbtnAreaCode.Enabled = False
                    Me.cmbtnStateData.Enabled = False
                    Me.cmbtnCBSA.Enabled = False
                    Me.cmbtnCountyData.Enabled = False
                    Me.cmbtnCity.Enabled = False
                    Me.cmbtnCensus.Visible = False
                    Me.cmbtnCensus2.Visible = False
                    Me.cmbtnCensus2010.Visible = False
                    Me.cmbtnJALRARENCensus2020.Visible = False
                    Me.cmbtnACSCBSA.Visible = False
                    Me.cmbtnACSCounty.Visible = False
                    Me.cmbtnACSPlace.Visible = False
                    Me.cmbtnACSState.Visible = False
                    Me.cmbtnACSZCTA.Visible = False

                    Me.cmbtnTract.Visible = False
                End If

            Else


                ' Registered feeds outside the premium family: anything not starting with "Basic"
                ' gets the data buttons enabled and census shown, and Basic feeds lose the popup.
                If Left(UDF.UserDataFeeds, 5) <> "Basic" Then
                    Me.AdxCommandBarPopup4.Enabled = True
                    Me.cmbtnAreaCode.Enabled = True
                    Me.cmbtnStateData.Enabled = True
                    Me.cmbtnCBSA.Enabled = True
                    Me.cmbtnCountyData.Enabled = True
                    Me.cmbtnCity.Enabled = True
                    Me.cmbtnCensus.Visible = True
                    Me.cmbtnCensus2.Visible = True
                    Me.cmbtnCensus2010.Visible = True
                    Me.cmbtnJALRARENCensus2020.Visible = True


                Else

                    Me.AdxCommandBarPopup4.Visible = False


                End If

                If UDF.UserDataFeeds = "Premium ZipCode Data" Or UDF.IsRegistered = False Then
                    Me.cmbtnACSCBSA.Visible = True
                    Me.cmbtnACSCounty.Visible = True
                    Me.cmbtnACSPlace.Visible = True
                    Me.cmbtnACSState.Visible = True
                    Me.cmbtnACSZCTA.Visible = True
                Else
                    Me.cmbtnACSCBSA.Visible = False
                    Me.cmbtnACSCounty.Visible = False
                    Me.cmbtnACSPlace.Visible = False
                    Me.cmbtnACSState.Visible = False
                    Me.cmbtnACSZCTA.Visible = False
                End If


            End If
        Else


            ' Unregistered users see every data and ACS button; the block after this leaves them
            ' alone unless premium tables exist.
            Me.AdxCommandBarPopup4.Visible = True
            Me.cmbtnAreaCode.Visible = True
            Me.cmbtnStateData.Visible = True
            Me.cmbtnCity.Visible = True
            Me.cmbtnCountyData.Visible = True
            Me.cmbtnCBSA.Visible = True
            Me.cmbtnCensus.Visible = True
            Me.cmbtnCensus2.Visible = True
            Me.cmbtnCensus2010.Visible = True
            Me.cmbtnJALRARENCensus2020.Visible = True

            Me.cmbtnACSCBSA.Visible = True
            Me.cmbtnACSCounty.Visible = True
            Me.cmbtnACSPlace.Visible = True
            Me.cmbtnACSState.Visible = True
            Me.cmbtnACSZCTA.Visible = True
        End If
        ' Runs for every user and overwrites the Visible states above for popup, area code, state,
        ' CBSA and census. County and city only get Enabled here, so their Visible still comes
        ' from earlier steps.
        If UDF.HasPremiumDataTables = True And Left(UDF.UserDataFeeds, 5) <> "Basic" Then
            Me.AdxCommandBarPopup4.Visible = True
            Me.cmbtnAreaCode.Visible = True
            Me.cmbtnStateData.Visible = True
            Me.cmbtnCBSA.Visible = True
            Me.cmbtnCountyData.Enabled = True
            Me.cmbtnCity.Enabled = True

            Me.cmbtnCensus.Visible = True
            Me.cmbtnCensus2.Visible = True
            Me.cmbtnCensus2010.Visible = True
            Me.cmbtnJALRARENCensus2020.Visible = True

            ' The same exact-string ACS rule as the registered branch, applied again because this
            ' block may run for unregistered users too.
            If UDF.UserDataFeeds = "Premium ZipCode Data" Then
                Me.cmbtnACSCBSA.Visible = True
                Me.cmbtnACSCounty.Visible = True
                Me.cmbtnACSPlace.Visible = True
                Me.cmbtnACSState.Visible = True
                Me.cmbtnACSZCTA.Visible = True
            Else
                Me.cmbtnACSCBSA.Visible = False
                Me.cmbtnACSCounty.Visible = False
                Me.cmbtnACSPlace.Visible = False
                Me.cmbtnACSState.Visible = False
                Me.cmbtnACSZCTA.Visible = False
            End If

            ' Express and Population keep the popup only as a holder for tract. Example:
            ' registered Express with premium tables and tract data ends with the popup and tract
            ' visible, and area code, state, CBSA, city, county and census hidden.
            If UDF.UserDataFeeds = "Premium Data Express" Or UDF.UserDataFeeds = "Premium Data Population" Then
                If UDF.HasTractData Then
                    Me.AdxCommandBarPopup4.Visible = True
                    Me.cmbtnTract.Visible = True
                    Me.cmbtnAreaCode.Visible = False
                    Me.cmbtnStateData.Visible = False
                    Me.cmbtnCBSA.Visible = False
                    Me.cmbtnCity.Visible = False
                    Me.cmbtnCountyData.Visible = False
                    Me.cmbtnCensus.Visible = False
                    Me.cmbtnCensus2.Visible = False
                    Me.cmbtnCensus2010.Visible = False
                    Me.cmbtnJALRARENCensus2020.Visible = False
                    Me.cmbtnTract.Visible = True
                Else
                    Me.AdxCommandBarPopup4.Visible = False
                    Me.cmbtnTract.Visible = False
                    Me.cmbtnAreaCode.Visible = False
                    Me.cmbtnStateData.Visible = False
                    Me.cmbtnCBSA.Visible = False
                    Me.cmbtnCity.Visible = False
                    Me.cmbtnCountyData.Visible = False
                    Me.cmbtnCensus.Visible = False
                    Me.cmbtnCensus2.Visible = False
                    Me.cmbtnCensus2010.Visible = False
                    Me.cmbtnJALRARENCensus2020.Visible = False
                End If
            End If
        Else

            ' When premium tables are missing or the feed starts with "Basic", registered users
            ' lose every data, ACS and tract button; unregistered users keep what the Else at the
            ' top showed.
            If UDF.IsRegistered = True Then
                Me.AdxCommandBarPopup4.Visible = False
                Me.cmbtnAreaCode.Visible = False
                Me.cmbtnStateData.Visible = False
                Me.cmbtnCBSA.Visible = False
                Me.cmbtnCountyData.Visible = False
                Me.cmbtnCity.Visible = False
                Me.cmbtnCensus.Visible = False
                Me.cmbtnCensus2.Visible = False
                Me.cmbtnCensus2010.Visible = False
                Me.cmbtnJALRARENCensus2020.Visible = False

                Me.cmbtnACSCBSA.Visible = False
                Me.cmbtnACSCounty.Visible = False
                Me.cmbtnACSPlace.Visible = False
                Me.cmbtnACSState.Visible = False
                Me.cmbtnACSZCTA.Visible = False

                Me.cmbtnTract.Visible = False
            End If

        End If

        ' Repeat-last-query is disabled on every call, whatever the feed.
        Me.cmbtnRepeatLastQuery.Enabled = False
        Me.rbtnRepeatLastQuery.Enabled = False


        'SetFeatures Sync between Search and results companion

        rbtnJALRARENZipCode.Visible = Me.cmbtnZipCode.Visible
        ' Ribbon mirrors copy only Visible from the primary cmbtn controls, so a primary that is
        ' disabled but visible leaves its mirror visible.
        rbtnJALRARENFindZip.Visible = Me.cmbtnFindZip.Visible
        rbtnJALRARENDistance.Visible = Me.cmbtnDistance.Visible
        rbtnJALRARENRadius.Visible = Me.cmbtnRadius.Visible
        rbtnJALRARENRouteMP.Visible = Me.cmbtnRouteMP.Visible
        rbtnJALRARENLocateMP.Visible = Me.cmbtnLocateMP.Visible
        rbtnJALRARENDistance2WP.Visible = Me.cmbtnDistance2WP.Visible
        rbtnJALRARENClosestZip.Visible = Me.cmbtnClosestZip.Visible
        rbtnJALRARENZipList.Visible = Me.cmbtnZipList.Visible
        ' Area code and state mirrors take the primary's Visible as their Enabled, so they stay
        ' shown and are greyed out instead of hidden.
        rbtnJALRARENAreaCode.Enabled = Me.cmbtnAreaCode.Visible
        rbtnJALRARENState.Enabled = Me.cmbtnStateData.Visible
        rbtnCDXCBSA.Visible = Me.cmbtnCBSA.Visible
        rbtnJALRARENCounty.Visible = Me.cmbtnCountyData.Visible
        rbtnJALRARENCity.Visible = Me.cmbtnCity.Visible
        rbtnJALRARENCensus.Visible = Me.cmbtnCensus.Visible
        rbtnJALRARENCensus2.Visible = Me.cmbtnCensus2.Visible
        rbtnJALRARENCensus2010.Visible = Me.cmbtnCensus2010.Visible
        rbtnJALRARENCensus2020.Visible = Me.cmbtnJALRARENCensus2020.Visible
        rbtnCDXACSCBSA.Visible = Me.cmbtnACSCBSA.Visible


        rbtnCDXACSCounty.Visible = Me.cmbtnACSCounty.Visible
        rbtnCDXACSPlace.Visible = Me.cmbtnACSPlace.Visible
        rbtnCDXACSState.Visible = Me.cmbtnACSState.Visible
        rbtnCDXACSZCTA.Visible = Me.cmbtnACSZCTA.Visible


        rbtnJALRARENTract.Visible = Me.cmbtnTract.Visible

        ' The ribbon menu follows the popup's final visibility.
        AdxRibbonMenu2.Visible = Me.AdxCommandBarPopup4.Visible

        ' The duplicate command-bar buttons follow the same mapping as the ribbon mirrors above,
        ' so any primary added above needs both mirrors updated.
        Me.cmbtnJALRARENZipCode.Visible = Me.cmbtnZipCode.Visible
        Me.cmbtnJALRARENFindZip.Visible = Me.cmbtnFindZip.Visible
        Me.cmbtnJALRARENDistance.Visible = Me.cmbtnDistance.Visible
        Me.cmbtnJALRARENRadius.Visible = Me.cmbtnRadius.Visible
        Me.cmbtnJALRARENRouteMP.Visible = Me.cmbtnRouteMP.Visible
        Me.cmbtnJALRARENLocateMP.Visible = Me.cmbtnLocateMP.Visible
        Me.cmbtnJALRARENDistance2WP.Visible = Me.cmbtnDistance2WP.Visible
        Me.cmbtnJALRARENClosestZip.Visible = Me.cmbtnClosestZip.Visible
        Me.cmbtnJALRARENZipList.Visible = Me.cmbtnZipList.Visible
        Me.cmbtnJALRARENAreaCode.Enabled = Me.cmbtnAreaCode.Visible
        Me.cmbtnJALRARENState.Enabled = Me.cmbtnStateData.Visible
        Me.cmbtnCDXCBSA.Visible = Me.cmbtnCBSA.Visible
        Me.cmbtnJALRARENCounty.Visible = Me.cmbtnCountyData.Visible
        Me.cmbtnJALRARENCity.Visible = Me.cmbtnCity.Visible
        Me.cmbtnJALRARENCensus.Visible = Me.cmbtnCensus.Visible
        Me.cmbtnJALRARENCensus2.Visible = Me.cmbtnCensus2.Visible
        Me.cmbtnJALRARENCensus2010.Visible = Me.cmbtnCensus2010.Visible
        Me.cmbtnCDXACSCBSA.Visible = Me.cmbtnACSCBSA.Visible

        Me.cmbtnCDXACSCounty.Visible = Me.cmbtnACSCounty.Visible
        Me.cmbtnCDXACSPlace.Visible = Me.cmbtnACSPlace.Visible
        Me.cmbtnCDXACSState.Visible = Me.cmbtnACSState.Visible
        Me.cmbtnCDXACSZCTA.Visible = Me.cmbtnACSZCTA.Visible
        Me.cmbtnJALRARENTract.Visible = Me.cmbtnTract.Visible

        ' The second popup follows the first popup's final visibility.
        Me.AdxCommandBarPopup6.Visible = Me.AdxCommandBarPopup4.Visible

        ' Both the locate and the route Bing buttons follow the MapPoint locate button, not the
        ' route button.
        Me.cmbtnLocateBing.Visible = Me.cmbtnLocateMP.Visible
        rbtnJALRARENLocateBing.Visible = Me.cmbtnLocateMP.Visible
        Me.cmbtnJALRARENLocateBing.Visible = Me.cmbtnLocateMP.Visible
        Me.cmbtnRouteBing.Visible = Me.cmbtnLocateMP.Visible
        rbtnJALRARENRouteBing.Visible = Me.cmbtnLocateMP.Visible
        Me.cmbtnJALRARENRouteBing.Visible = Me.cmbtnLocateMP.Visible

    End Sub

    'SetMapPointFeatures
    Public Sub SetMapPointFeatures()
        ' Any failure, such as a registry value that CBool cannot convert, jumps to the empty
        ' Catch before any visibility is changed.
        Try
            ' An empty value is seeded as "False", so on first use the MapPoint buttons are hidden
            ' and the value converts cleanly on the next line.
            If RegistryHelper.GetValue("MapPointActive") = "" Then
                RegistryHelper.SetValue("MapPointActive", CStr(False))
            End If

            Dim boolMapPointActive = CBool(RegistryHelper.GetValue("MapPointActive"))

            ' Ribbon, duplicate and primary route and locate buttons are all set from the one
            ' flag. The Bing and two-waypoint buttons, which SetRCVersion derives from these, are
            ' not recomputed here.
            rbtnJALRARENRouteMP.Visible = boolMapPointActive
            rbtnJALRARENLocateMP.Visible = boolMapPointActive

            Me.cmbtnJALRARENRouteMP.Visible = boolMapPointActive
            Me.cmbtnJALRARENLocateMP.Visible = boolMapPointActive


            Me.AdxCommandBarButton6.Visible = boolMapPointActive
            Me.AdxCommandBarButton7.Visible = boolMapPointActive

            ' Overwrites what SetRCVersion chose for these primaries, even for feeds where it hid
            ' them.
            Me.cmbtnRouteMP.Visible = boolMapPointActive
            Me.cmbtnLocateMP.Visible = boolMapPointActive


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Stores whether Maptitude is available in UserSession.HasMaptitude; any exception from the
    ''' assignment is swallowed, leaving the previous value.
    ''' </summary>
    Public Sub SetHasAccessToMaptitude(isActive As Boolean)
        Try
            UserSession.HasMaptitude = isActive
        Catch ex As Exception

        End Try

    End Sub


End Class
