' Connects the add-in's ribbon buttons and command-bar buttons to private command methods of the
' partial AddinModule class. Most ribbon handlers have a command-bar twin that calls the same
' method, and several handlers also listen to extra AdxCommandBarButton controls. The data
' commands share one sequence: DataUpdateCheck, wait cursor, an optional TrialWarning gate when
' CheckForTrial is true, LoadFeeds(False), then a modal data-entry form keyed by a request name
' string. The link commands hand a URL to Process.Start. ShowAccount opens account dialogs and
' reloads database settings afterwards.
Imports AddinExpress.MSO
Imports System.EventArgs
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.ApplicationServices
Imports JALRAREN.Common
Imports JALRAREN.Common.FileManager
Imports JALRAREN.Common.Utilities
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.DataClient.UDF
Imports JALRAREN.ZipStream.DataClient.ProgressFormClient
Imports JALRAREN.ZipStream.DataClient.Client
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.DataClient.Client.Maps
Imports JALRAREN.ZipStream.DataClient.Client.Maps.MapQuest
Imports JALRAREN.ZipStream.DataClient.Client.Maps.Bing
Imports JALRAREN.ZipStream.DataClient.Client.Maps.Maptitude
Imports JALRAREN.ZipStream.DataClient.UDF.SettingManager
Imports JALRAREN.ZipStream.AccountManager.Utilities


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Global Variables"

#End Region

#Region "Ribbon Events"
    ''' <summary>
    ''' Ribbon handlers receive a pressed flag that none of them read. The click alone starts the
    ''' command, so the ribbon button and its command-bar twin below end up in the same method.
    ''' </summary>
    Private Sub rbtnZalvaRa_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnZalvaRa.OnClick
        ShowZipStreamDialog()
    End Sub
    ''' <summary>
    ''' Command-bar counterpart of the ribbon handler above. Keeping both pointed at
    ''' ShowZipStreamDialog means a change to the command needs to be made in only one place.
    ''' </summary>
    Private Sub cmbtnZalvaRa_Click(sender As Object) Handles cmbtnZalvaRa.Click
        ShowZipStreamDialog()
    End Sub
    Private Sub rbtnWebsite_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnWebsite.OnClick
        OpenWebsite()
    End Sub
    Private Sub cmbtnWebsite_Click(sender As Object) Handles cmbtnWebsite.Click
        OpenWebsite()
    End Sub
    Private Sub rbtnHelpFile_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnHelpFile.OnClick
        OpenHelp()
    End Sub
    Private Sub cmbtnHelpFile_Click(sender As Object) Handles cmbtnHelpFile.Click
        OpenHelp()
    End Sub
    Private Sub rbtnQuickStartGuide_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnQuickStartGuide.OnClick
        OpenTutorial()
    End Sub
    Private Sub cmbtnQuickStartGuide_Click(sender As Object) Handles cmbtnQuickStartGuide.Click
        OpenTutorial()
    End Sub
    Private Sub rbtnAccount_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnAccount.OnClick
        ShowAccount()
    End Sub
    Private Sub cmbtnAccount_Click(sender As Object) Handles cmbtnAccount.Click
        ShowAccount()
    End Sub
    Private Sub rbtnSettings_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnSettings.OnClick
        ShowSettings()
    End Sub
    Private Sub cmbtnSettings_Click(sender As Object) Handles cmbtnSettings.Click
        ShowSettings()
    End Sub
    ''' <summary>
    ''' One handler listens to two controls, so cmbtnZipCode and AdxCommandBarButton2 start the same
    ''' ZIP code request. Removing either name from the Handles clause disconnects that button
    ''' without any compile error.
    ''' </summary>
    Private Sub cmbtnZipCode_Click(sender As Object) Handles cmbtnZipCode.Click, AdxCommandBarButton2.Click
        JALRARENZipCode()
    End Sub
    Private Sub cmbtnAreaCode_Click(sender As Object) Handles cmbtnAreaCode.Click
        JALRARENAreaCode()
    End Sub
    Private Sub cmbtnStateData_Click(sender As Object) Handles cmbtnStateData.Click
        JALRARENState()
    End Sub
    Private Sub cmbtnCountyData_Click(sender As Object) Handles cmbtnCountyData.Click
        JALRARENCounty()
    End Sub
    Private Sub cmbtnCity_Click(sender As Object) Handles cmbtnCity.Click
        JALRARENCity()
    End Sub
    Private Sub cmbtnCensus2010_Click(sender As Object) Handles cmbtnCensus2010.Click
        JALRARENCensus2010()
    End Sub
    Private Sub cmbtnCensus2020_Click(sender As Object) Handles cmbtnCensus2020.Click
        JALRARENCensus2020()
    End Sub
    Private Sub cmbtnCensus_Click(sender As Object) Handles cmbtnCensus.Click
        JALRARENCensus()
    End Sub
    Private Sub cmbtnCensus2_Click(sender As Object) Handles cmbtnCensus2.Click
        JALRARENCensus2()
    End Sub
    Private Sub cmbtnCBSA_Click(sender As Object) Handles cmbtnCBSA.Click
        CDXCBSA()
    End Sub
    Private Sub cmbtnACSCBSA_Click(sender As Object) Handles cmbtnACSCBSA.Click
        CDXACSCBSA()
    End Sub
    Private Sub cmbtnACSCounty_Click(sender As Object) Handles cmbtnACSCounty.Click
        CDXACSCounty()
    End Sub
    Private Sub cmbtnACSPlace_Click(sender As Object) Handles cmbtnACSPlace.Click
        CDXACSPlace()
    End Sub
    Private Sub cmbtnACSState_Click(sender As Object) Handles cmbtnACSState.Click
        CDXACSState()
    End Sub
    Private Sub cmbtnACSZCTA_Click(sender As Object) Handles cmbtnACSZCTA.Click
        CDXACSZCTA()
    End Sub
    Private Sub cmbtnTract_Click(sender As Object) Handles cmbtnTract.Click
        JALRARENTract()
    End Sub
    ''' <summary>
    ''' Like the ZIP code handler, this one also serves AdxCommandBarButton3. The handlers that
    ''' follow pair each cmbtn control with a numbered AdxCommandBarButton in the same way.
    ''' </summary>
    Private Sub cmbtnFindZip_Click(sender As Object) Handles cmbtnFindZip.Click, AdxCommandBarButton3.Click
        JALRARENFindzip()
    End Sub
    Private Sub cmbtnZipList_Click(sender As Object) Handles cmbtnZipList.Click, AdxCommandBarButton10.Click
        JALRARENZipList()
    End Sub
    Private Sub cmbtnDistance_Click(sender As Object) Handles cmbtnDistance.Click, AdxCommandBarButton4.Click
        JALRARENDistance()
    End Sub
    Private Sub cmbtnRadius_Click(sender As Object) Handles cmbtnRadius.Click, AdxCommandBarButton5.Click
        JALRARENRadius()
    End Sub
    Private Sub cmbtnClosestZip_Click(sender As Object) Handles cmbtnClosestZip.Click, AdxCommandBarButton9.Click
        JALRARENClosestZip()
    End Sub
    Private Sub cmbtnDistance2WP_Click(sender As Object) Handles cmbtnDistance2WP.Click, AdxCommandBarButton8.Click
        JALRARENDistance2WP()
    End Sub
    Private Sub cmbtnRouteMP_Click(sender As Object) Handles cmbtnRouteMP.Click, AdxCommandBarButton6.Click
        JALRARENRouteMP()
    End Sub
    Private Sub cmbtnLocateMP_Click(sender As Object) Handles cmbtnLocateMP.Click, AdxCommandBarButton7.Click
        JALRARENLocateMP()
    End Sub
    Private Sub cmbtnLocateBing_Click(sender As Object) Handles cmbtnLocateBing.Click
        JALRARENLocateBing()
    End Sub
    Private Sub cmbtnRouteBing_Click(sender As Object) Handles cmbtnRouteBing.Click
        JALRARENRouteBing()
    End Sub
    ''' <summary>
    ''' Three handlers for four controls all call GetData(ExcelApp, True) with identical arguments.
    ''' The repeat-last-query buttons behave the same only while all three calls stay in step.
    ''' </summary>
    Private Sub cmbtnRepeatLastQuery_Click(sender As Object) Handles cmbtnRepeatLastQuery.Click
        GetData(ExcelApp, True)
    End Sub
    Private Sub rbtnRepeatLastQuery_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnRepeatLastQuery.OnClick
        GetData(ExcelApp, True)
    End Sub
    ''' <summary>
    ''' This handler also serves AdxCommandBarButton1. That makes it the fourth control wired to the
    ''' identical GetData call.
    ''' </summary>
    Private Sub cellRepeatLastQuery_Click(sender As Object) Handles cellRepeatLastQuery.Click, AdxCommandBarButton1.Click
        GetData(ExcelApp, True)
    End Sub
    Private Sub cmbtnJALRARENZip4_Click(sender As Object) Handles cmbtnJALRARENZip4.Click
        JALRARENZip4()
    End Sub
    Private Sub cmbtnLocateMaptitude_Click(sender As Object) Handles cmbtnLocateMaptitude.Click
        JALRARENLocateMaptitude()
    End Sub

#End Region

#Region "Menu Functions"

#Region "ZalvaRa Functions"


#Region "ZalvaRa"

    ''' <summary>
    ''' Starts the main request flow, but only when a worksheet is active and the active cell shows
    ''' something. DataUpdateCheck runs before the wait cursor and outside the Try, so anything it
    ''' throws reaches the caller instead of the message box below.
    ''' </summary>
    Private Sub ShowZipStreamDialog()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        Try
            ' The sheet test must come first, because reading ActiveCell with no worksheet open
            ' would fail before the text test could run.
            If ExcelApp.ActiveSheet Is Nothing Then
                MsgBox("Please open a worksheet to begin using this function.", MsgBoxStyle.Critical, "Missing Required Data")
            ElseIf ExcelApp.ActiveCell.Text = "" Then
                MsgBox("The selected cell must contain a valid data request index." & vbNewLine & _
                       "Enter the data items you need (such as zip codes) in a column of the spreadsheet. Then position the cell pointer on the first item in the list.", MsgBoxStyle.Critical, "Missing Required Data")
            Else
                ' Master runs only after both guards pass, so it can rely on an active sheet and a
                ' non-empty active cell.
                Master()
            End If
        Catch ex As Exception
            ' Any exception from the checks or from Master ends up here. The Finally block still
            ' restores the cursor afterwards.
            MessageBox.Show("ZalvaRa.ShowStreamerDialog: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Set the cursor to the default cursor
            ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

#End Region

#Region "OpenWebsite"
    ''' <summary>
    ''' Hands the product web page to Process.Start, which opens it in the system's default handler
    ''' for URLs. Failures to launch are caught below, and the wait cursor is shown only while the
    ''' launch call runs.
    ''' </summary>
    Private Sub OpenWebsite()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        Try
            Process.Start("http://www.addin-vendor.example/zipstream/")
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.OpenWebsite: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Set the cursor to the default cursor
            ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub
#End Region

#Region "OpenHelp"
    ''' <summary>
    ''' Same launch pattern as OpenWebsite, using the help address instead.
    ''' </summary>
    Private Sub OpenHelp()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        Try
            Process.Start("http://www.addin-vendor.example/support/zipstream/help4/")
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.OpenHelp: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Set the cursor to the default cursor
            ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub
#End Region

#Region "OpenTutorial"

    ''' <summary>
    ''' Same launch pattern as OpenWebsite, using the quick start address instead.
    ''' </summary>
    Private Sub OpenTutorial()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        Try
            Process.Start("http://www.addin-vendor.example/zipstream/quick-start-guide/")
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.OpenTutorial: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Set the cursor to the default cursor
            ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

#End Region

#Region "ShowAccount"

    ''' <summary>
    ''' Chooses the account dialog from the licensing state. A registered user goes straight to
    ''' Account. An unregistered user first sees AccountDemo and reaches Account only if
    ''' RegistrationSuccess comes back true.
    ''' </summary>
    Public Sub ShowAccount()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        Try
            Dim license As New JALRAREN.ZipStream.Utilities.Licensing
            ' The version is read from the file holding the running assembly, so every dialog
            ' below receives the same Version. New Version throws if FileVersion is not in numeric
            ' dotted form; that exception lands in the Catch below.
            Dim vi As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)

            If license.IsRegistered Then
                Using Acct As New JALRAREN.ZipStream.AccountManager.Account(Me, New Version(vi.FileVersion))
                    Acct.ShowDialog()
                    ' ShowDialog is modal, so this line runs only after the user closes the
                    ' account dialog. Settings changed there therefore take effect before the form
                    ' is disposed.
                    LoadDatabaseSettings()
                End Using
            Else
                Using AcctDemo As New JALRAREN.ZipStream.AccountManager.AccountDemo(Me, New Version(vi.FileVersion))
                    AcctDemo.ShowDialog()
                    ' If the demo dialog closes without a successful registration, neither the
                    ' Account dialog nor the settings reload happens.
                    If AcctDemo.RegistrationSuccess Then
                        Using Acct As New JALRAREN.ZipStream.AccountManager.Account(Me, New Version(vi.FileVersion))
                            Acct.ShowDialog()
                            ' Mirrors the registered path, so settings are reloaded after a fresh
                            ' registration as well.
                            LoadDatabaseSettings()
                        End Using
                    End If
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.ShowLicense: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Set the cursor to the default cursor
            ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

#End Region

#End Region

#Region "Data Functions"

#Region "JALRARENZipCode"

    ''' <summary>
    ''' Shows the ZIP code request form. When CheckForTrial is true, the flow passes through a
    ''' TrialWarning first. The trial and non-trial branches run the same LoadFeeds and form steps.
    ''' </summary>
    Private Sub JALRARENZipCode()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            ' The TrialWarning is built before the Try, and it lives for the whole branch so that
            ' EndApp can be read after its dialog closes.
            Using trial As New TrialWarning(Me, ExcelApp)
                ' A registered user skips the warning dialog. EndApp is still checked on the next
                ' lines in either case.
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    ' When EndApp is true, nothing further runs. The Finally block still resets
                    ' the cursor.
                    If Not trial.EndApp Then
                        ' Feeds are loaded before the form is created, so the form sees current
                        ' feed data. Every data command here passes False.
                        LoadFeeds(False)
                        ' The same command opens a different request, "JALRARENZipCodePremium" or
                        ' "JALRARENZipCode", depending on HasPremiumDataTables.
                        If HasPremiumDataTables Then
                            ' Using disposes the modal form as soon as the user closes it.
                            Using DgForm As New InsertCFData(ExcelApp, "JALRARENZipCodePremium")
                                DgForm.ShowDialog()
                            End Using
                        Else
                            Using DgForm As New InsertCFData(ExcelApp, "JALRARENZipCode")
                                DgForm.ShowDialog()
                            End Using
                        End If
                    End If
                Catch ex As Exception
                    ' This label differs from the one used in the non-trial branch, so the message
                    ' shows which branch failed.
                    MessageBox.Show("ZalvaRa.ZipCode: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            ' When no trial check is needed, the form opens directly with the same premium choice
            ' as above.
            Try
                LoadFeeds(False)
                If HasPremiumDataTables Then
                    Using DgForm As New InsertCFData(ExcelApp, "JALRARENZipCodePremium")
                        DgForm.ShowDialog()
                    End Using
                Else
                    Using DgForm As New InsertCFData(ExcelApp, "JALRARENZipCode")
                        DgForm.ShowDialog()
                    End Using
                End If
            Catch ex As Exception
                ' The Finally block restores the default cursor whether the form closed normally
                ' or an error was shown.
                MessageBox.Show("ZalvaRa.JALRARENZipCode: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENAreaCode"

    ''' <summary>
    ''' Same pattern as JALRARENZipCode with a single request name and no premium choice.
    ''' </summary>
    Private Sub JALRARENAreaCode()
        ' DataUpdateCheck runs before the wait cursor is set, as in every data command in this
        ' region.
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                ' The warning dialog is shown only to unregistered users. EndApp then decides
                ' whether the area code form opens.
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        Using DgForm As New InsertCFData(ExcelApp, "JALRARENAreaCode")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENAreaCode: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                ' This branch is identical to the trial branch minus the TrialWarning gate.
                LoadFeeds(False)
                Using DgForm As New InsertCFData(ExcelApp, "JALRARENAreaCode")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENAreaCode: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENState"

    ''' <summary>
    ''' Opens the state request form through the same trial gate, LoadFeeds, and modal InsertCFData
    ''' sequence as the area code command. Only the request name "JALRARENState" differs.
    ''' </summary>
    Private Sub JALRARENState()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                ' The TrialWarning dialog appears only for an unregistered install. EndApp is
                ' checked afterwards regardless.
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        Using DgForm As New InsertCFData(ExcelApp, "JALRARENState")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENState: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                ' The non-trial path skips the warning entirely and goes straight to loading
                ' feeds.
                LoadFeeds(False)
                Using DgForm As New InsertCFData(ExcelApp, "JALRARENState")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENState: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENCity"

    ''' <summary>
    ''' Follows the shared pattern but uses the InsertCityData form instead of InsertCFData. The
    ''' city request therefore goes through its own form class while still receiving ExcelApp and a
    ''' request name.
    ''' </summary>
    Private Sub JALRARENCity()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        ' The form is disposed when its modal dialog closes, before the Finally
                        ' block resets the cursor.
                        Using DgForm As New InsertCityData(ExcelApp, "JALRARENCity")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENCity: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' Same form and request name as the trial branch, so both paths give identical
                ' results once the gate is passed.
                Using DgForm As New InsertCityData(ExcelApp, "JALRARENCity")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENCity: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENCounty"

    ''' <summary>
    ''' Follows the shared pattern with the InsertCountyData form, passing "JALRARENCounty" as the
    ''' request name.
    ''' </summary>
    Private Sub JALRARENCounty()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        ' LoadFeeds has already run on the line above, so the county form opens
                        ' with feeds loaded.
                        Using DgForm As New InsertCountyData(ExcelApp, "JALRARENCounty")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENCounty: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' Non-trial path, using the same form class and request name as the trial path.
                Using DgForm As New InsertCountyData(ExcelApp, "JALRARENCounty")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENCounty: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENCensus2010"

    ''' <summary>
    ''' The census commands below all use InsertCFData. The request name string is the only thing
    ''' that distinguishes them, so copying one to add another means changing that string in both
    ''' branches.
    ''' </summary>
    Private Sub JALRARENCensus2010()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        ' "JALRARENCensus2010" appears in both branches. They must stay equal, or
                        ' trial and non-trial users would get different requests.
                        Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus2010")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENCensus2010: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus2010")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENCensus2010: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENCensus2020"

    ''' <summary>
    ''' Same census pattern with the request name "JALRARENCensus2020".
    ''' </summary>
    Private Sub JALRARENCensus2020()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus2020")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENCensus2020: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' Must match the request name used in the trial branch above.
                Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus2020")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENCensus2020: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENCensus"

    ''' <summary>
    ''' Same census pattern with the request name "JALRARENCensus", which carries no year suffix.
    ''' </summary>
    Private Sub JALRARENCensus()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENCensus: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The non-trial branch repeats the trial branch's request name.
                Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENCensus: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#Region "JALRARENCensus2"

    ''' <summary>
    ''' Last of the census commands, using the request name "JALRARENCensus2" with the shared trial
    ''' gate and form sequence.
    ''' </summary>
    Private Sub JALRARENCensus2()
        DataUpdateCheck()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            Using trial As New TrialWarning(Me, ExcelApp)
                If Not trial.IsRegistered Then trial.ShowDialog()
                Try
                    If Not trial.EndApp Then
                        LoadFeeds(False)
                        ' The form opens only when the trial gate leaves EndApp false.
                        Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus2")
                            DgForm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENCensus2: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using DgForm As New InsertCFData(ExcelApp, "JALRARENCensus2")
                    DgForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENCensus2: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The cursor is reset here on both success and failure, matching every data
                ' command in this region.
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
