' Command handlers that each open one modal data form over the Excel application. Every handler
' runs the same steps in order. It calls DataUpdateCheck and switches Excel's cursor to the wait
' pointer. If CheckForTrial is True, it gates the rest on a TrialWarning form. It then calls
' LoadFeeds(False) and shows a form built from ExcelApp and a string key. The handlers differ only
' in the form type, the key and the message prefix, and the ZIP-based ones choose a premium or
' basic key from UDF.HasPremiumDataTables. Errors from feed loading or the form are shown in a
' message box, and a Finally block always puts the default cursor back.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Opens InsertCFData with the "CDXCBSA" key, which matches the method name. Each handler below
    ''' repeats this body, and each body has a trial branch and a non-trial branch. A change to the
    ''' gate, the error text or the cursor handling therefore has to be made in every copy.
    ''' </summary>
    Private Sub CDXCBSA()

        ' DataUpdateCheck runs before the wait cursor is set and outside any Try. Anything it
        ' throws leaves this method without this handler's message box and with the cursor
        ' unchanged.
        DataUpdateCheck()

        ' The wait pointer stays on while the trial warning and the data form are open. Only the
        ' Finally blocks below set it back.
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        ' When CheckForTrial is False, the Else branch skips the gate entirely and goes straight
        ' to LoadFeeds and the form.
        If CheckForTrial = True Then
            ' The warning form receives this module and the Excel application. Its Using block
            ' keeps it alive until EndApp has been read and the data form has closed, and then
            ' disposes it.
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                ' A registered copy never sees the warning, but EndApp is still read below. In
                ' that case the value EndApp holds without ShowDialog decides whether the data
                ' form opens.
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    ' When EndApp is True, both LoadFeeds and the data form are skipped. The
                    ' Finally still resets the cursor, so the command simply ends with no form
                    ' shown.
                    If trialForm.EndApp = False Then
                        ' Feeds load inside the Try and before the form is constructed. A failure
                        ' here is reported with this command's prefix, and no form is created.
                        LoadFeeds(False)
                        ' The second argument is the key the form works from. Using disposes the
                        ' form as soon as the modal ShowDialog returns.
                        Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXCBSA")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    ' Only the exception message is shown, not its type or stack trace. The fixed
                    ' prefix is what tells which handler failed.
                    MessageBox.Show("ZalvaRa.CDXCBSA: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ' This runs after success, after an error and after an EndApp exit. It also
                    ' runs before the trial form is disposed at the end of its Using.
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            ' This branch has the same steps without the gate. Its key and prefix must stay
            ' identical to the trial branch so both paths behave the same.
            Try
                LoadFeeds(False)
                Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXCBSA")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.CDXCBSA: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same flow as CDXCBSA with the "CDXACSCBSA" key. Only the key string and the message prefix
    ''' differ.
    ''' </summary>
    Private Sub CDXACSCBSA()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                ' Three cases follow. If registered, there is no dialog, and EndApp decides. If
                ' unregistered and the dialog leaves EndApp False, feeds load and the form opens.
                ' If unregistered and EndApp is True, control goes straight to the Finally.
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' The key and the prefix at the Catch below both have to change if this
                        ' command is renamed.
                        Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXACSCBSA")
                            frm.ShowDialog()
                        End Using
                    End If

                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.CDXACSCBSA: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXACSCBSA")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.CDXACSCBSA: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens InsertACSCountyData instead of InsertCFData, still passing a key equal to the method
    ''' name.
    ''' </summary>
    Private Sub CDXACSCounty()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' Because the form type differs from the InsertCFData handlers, anything
                        ' this command does differently comes from that form's own code and not
                        ' from this handler.
                        Using frm As InsertACSCountyData = New InsertACSCountyData(ExcelApp, "CDXACSCounty")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.CDXACSCounty: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The non-trial branch constructs the same form type with the same key.
                Using frm As InsertACSCountyData = New InsertACSCountyData(ExcelApp, "CDXACSCounty")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.CDXACSCounty: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens InsertACSPlaceData with the "CDXACSPlace" key. The variable is named frm2 but plays
    ''' the same role as frm in the other handlers.
    ''' </summary>
    Private Sub CDXACSPlace()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' The form is disposed by Using after ShowDialog returns, just as in the
                        ' handlers that name it frm.
                        Using frm2 As InsertACSPlaceData = New InsertACSPlaceData(ExcelApp, "CDXACSPlace")
                            frm2.ShowDialog()
                        End Using
                    End If

                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.CDXACSPlace: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm2 As InsertACSPlaceData = New InsertACSPlaceData(ExcelApp, "CDXACSPlace")
                    frm2.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.CDXACSPlace: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Back to InsertCFData with the "CDXACSState" key. One form type serves CDXCBSA, CDXACSCBSA,
    ''' CDXACSState, CDXACSZCTA and JALRARENTract, and only the key string tells them apart.
    ''' </summary>
    Private Sub CDXACSState()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' Any change to the keys InsertCFData accepts has to stay in step with the
                        ' five strings passed to it in this file.
                        Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXACSState")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.CDXACSState: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXACSState")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.CDXACSState: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Another InsertCFData caller, this time with the "CDXACSZCTA" key.
    ''' </summary>
    Private Sub CDXACSZCTA()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXACSZCTA")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    ' The prefix repeats the method name, so this message can be traced back to
                    ' this handler.
                    MessageBox.Show("ZalvaRa.CDXACSZCTA: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm As InsertCFData = New InsertCFData(ExcelApp, "CDXACSZCTA")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.CDXACSZCTA: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same flow as CDXCBSA, with the "JALRARENTract" key passed to InsertCFData.
    ''' </summary>
    Private Sub JALRARENTract()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' JALRARENTract is the only JALRAREN handler that opens InsertCFData. The
                        ' other JALRAREN handlers each open a dedicated form with a ZIP-code key.
                        Using frm As InsertCFData = New InsertCFData(ExcelApp, "JALRARENTract")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENTract: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm As InsertCFData = New InsertCFData(ExcelApp, "JALRARENTract")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                ' The non-trial branch uses the same method-name prefix.
                MessageBox.Show("ZalvaRa.JALRARENTract: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens InsertFindZip. In both branches, UDF.HasPremiumDataTables is read only after LoadFeeds
    ''' has run.
    ''' </summary>
    Private Sub JALRARENFindzip()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        DataUpdateCheck()

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' Premium tables switch the key to "JALRARENZipCodePremium". Without them,
                        ' the dialog gets the basic "JALRARENZipCode" key.
                        If UDF.HasPremiumDataTables = True Then
                            ' Both key choices open the same form type. Only the string passed in
                            ' changes.
                            Using frm As InsertFindZip = New InsertFindZip(ExcelApp, "JALRARENZipCodePremium")
                                frm.ShowDialog()
                            End Using
                        Else
                            Using frm As InsertFindZip = New InsertFindZip(ExcelApp, "JALRARENZipCode")
                                frm.ShowDialog()
                            End Using
                        End If
                    End If
                Catch ex As Exception
                    ' The prefix is "FindZip", not the method name, so a search for
                    ' "JALRARENFindzip" will not find this message.
                    MessageBox.Show("ZalvaRa.FindZip: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The non-trial branch repeats the same premium test, so the key rule holds
                ' whether or not the trial gate ran.
                If UDF.HasPremiumDataTables = True Then
                    Using frm As InsertFindZip = New InsertFindZip(ExcelApp, "JALRARENZipCodePremium")
                        frm.ShowDialog()
                    End Using
                Else
                    Using frm As InsertFindZip = New InsertFindZip(ExcelApp, "JALRARENZipCode")
                        frm.ShowDialog()
                    End Using
                End If
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.FindZip: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The cursor is reset here even if InsertFindZip throws while it is being
                ' constructed.
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' ZIP list command. It picks premium or basic keys the same way as JALRARENFindzip.
    ''' </summary>
    Private Sub JALRARENZipList()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        If UDF.HasPremiumDataTables = True Then
                            Using frm As InsertZipList = New InsertZipList(ExcelApp, "JALRARENZipCodePremium")
                                ' TopMost places the list form above every window that is not
                                ' itself topmost, Excel's included, for as long as it is open.
                                frm.TopMost = True
                                frm.ShowDialog()
                                frm.Dispose()
                            End Using
                        Else
                            Using frm As InsertZipList = New InsertZipList(ExcelApp, "JALRARENZipCode")
                                frm.TopMost = True
                                frm.ShowDialog()
                                frm.Dispose()
                            End Using
                        End If
                    End If
                Catch ex As Exception
                    ' The prefix is "ZipList", shorter than the method name JALRARENZipList.
                    MessageBox.Show("ZalvaRa.ZipList: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The premium test here sits inside the Try. If reading HasPremiumDataTables
                ' throws, the error is reported with the ZipList prefix.
                If UDF.HasPremiumDataTables = True Then
                    Using frm As InsertZipList = New InsertZipList(ExcelApp, "JALRARENZipCodePremium")
                        frm.ShowDialog()
                    End Using
                Else
                    Using frm As InsertZipList = New InsertZipList(ExcelApp, "JALRARENZipCode")
                        frm.ShowDialog()
                    End Using
                End If
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.ZipList: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Distance command. It picks premium or basic keys the same way as JALRARENFindzip.
    ''' </summary>
    Private Sub JALRARENDistance()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' Only True selects the premium key, and any other result takes the basic
                        ' key. For example, a workbook setup without premium tables gets
                        ' "JALRARENZipCode".
                        If UDF.HasPremiumDataTables = True Then
                            Using frm As InsertJALRARENDistance = New InsertJALRARENDistance(ExcelApp, "JALRARENZipCodePremium")
                                frm.ShowDialog()
                            End Using
                        Else
                            Using frm As InsertJALRARENDistance = New InsertJALRARENDistance(ExcelApp, "JALRARENZipCode")
                                frm.ShowDialog()
                            End Using
                        End If
                    End If
                Catch ex As Exception
                    ' The prefix is "Distance" rather than the full method name.
                    MessageBox.Show("ZalvaRa.Distance: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The same key choice is repeated for the non-trial path.
                If UDF.HasPremiumDataTables = True Then
                    Using frm As InsertJALRARENDistance = New InsertJALRARENDistance(ExcelApp, "JALRARENZipCodePremium")
                        frm.ShowDialog()
                    End Using
                Else
                    Using frm As InsertJALRARENDistance = New InsertJALRARENDistance(ExcelApp, "JALRARENZipCode")
                        frm.ShowDialog()
                    End Using
                End If
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.Distance: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens InsertJALRARENRadius. Unlike Findzip, ZipList and Distance, it has no premium branch
    ''' in either path.
    ''' </summary>
    Private Sub JALRARENRadius()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' Always the basic "JALRARENZipCode" key, whatever HasPremiumDataTables
                        ' reports.
                        Using frm As InsertJALRARENRadius = New InsertJALRARENRadius(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.Radius: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The non-trial path passes the same fixed basic key as the trial path.
                Using frm As InsertJALRARENRadius = New InsertJALRARENRadius(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.Radius: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Closest-ZIP command. It always passes the basic "JALRARENZipCode" key and never checks
    ''' HasPremiumDataTables.
    ''' </summary>
    Private Sub JALRARENClosestZip()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' The key is fixed to "JALRARENZipCode", the same as Radius and
                        ' Distance2WP. Premium tables do not change what this form receives.
                        Using frm As InsertJALRARENClosestZip = New InsertJALRARENClosestZip(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    ' The prefix is "ClosestZip", which drops the JALRAREN part of the method
                    ' name.
                    MessageBox.Show("ZalvaRa.ClosestZip: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The same form and key are used whether or not the trial gate ran.
                Using frm As InsertJALRARENClosestZip = New InsertJALRARENClosestZip(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.ClosestZip: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same flow, opening InsertJALRARENDistance2WP. It always passes the basic "JALRARENZipCode"
    ''' key and never checks HasPremiumDataTables.
    ''' </summary>
    Private Sub JALRARENDistance2WP()

        DataUpdateCheck()

        ExcelApp.Cursor = Excel.XlMousePointer.xlWait

        If CheckForTrial = True Then
            Using trialForm As TrialWarning = New TrialWarning(Me, ExcelApp)
                If trialForm.IsRegistered = False Then
                    trialForm.ShowDialog()
                End If
                Try
                    If trialForm.EndApp = False Then
                        LoadFeeds(False)
                        ' The form is constructed only after the EndApp check passes and feeds
                        ' have loaded, matching every other handler.
                        Using frm As InsertJALRARENDistance2WP = New InsertJALRARENDistance2WP(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    ' Here the prefix matches the method name, unlike the other JALRAREN distance
                    ' commands.
                    MessageBox.Show("ZalvaRa.JALRARENDistance2WP: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The non-trial branch keeps the fixed basic key.
                Using frm As InsertJALRARENDistance2WP = New InsertJALRARENDistance2WP(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENDistance2WP: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' As in every handler, the cursor reset is in a Finally, so an exception from the
                ' form still restores the default pointer before this method returns.
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If

    End Sub

End Class
