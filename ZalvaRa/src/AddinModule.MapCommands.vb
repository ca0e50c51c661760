' Wires the add-in's ribbon buttons and context-menu entries to methods that open modal report and
' settings forms. Each report command sets Excel's wait cursor and, when CheckForTrial is True,
' builds a TrialWarning that may show a reminder and decides through EndApp whether to go on. It
' then calls LoadFeeds(False) and shows its Insert form with ExcelApp and the "JALRARENZipCode"
' argument. Exceptions from feed loading or the form are caught inside the command and shown in a
' message box prefixed with a name, and a Finally restores the cursor. The event handlers hold no
' logic of their own, and several context-menu entries call the same methods as ribbon buttons, so
' both entry points share one code path.
Imports ZalvaRa.ZalvaRaUtilities
Imports JALRAREN.Data.Entities.ZipStream
Imports AddinExpress.MSO
Imports System.Windows.Forms
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Methods"

#Region "Reports"
    ''' <summary>
    ''' Opens the InsertJALRARENRouteMP dialog. The other report commands below follow this same
    ''' flow and differ only in the form they open and the prefix of their error message, so a
    ''' change to the flow belongs in all of them.
    ''' </summary>
    Private Sub JALRARENRouteMP()
        ' The wait cursor is set first so it covers the registration check and feed loading. Any
        ' path that enters one of the Try blocks below restores it in Finally, whether the form
        ' opens, EndApp stops the command, or an exception is reported.
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        ' CheckForTrial decides whether a TrialWarning is created at all. When it is False, the
        ' Else branch runs the same load-and-show steps with no registration gate.
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                ' A registered user skips the reminder dialog, but EndApp is still read from the
                ' same object below. The gate therefore depends on what TrialWarning reports even
                ' when no dialog was shown.
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    ' When EndApp is True, no feeds are loaded and no form opens. The Finally
                    ' still runs, so the method returns with the cursor restored and no message
                    ' shown.
                    If oTrialWarning.EndApp = False Then
                        ' LoadFeeds(False) runs on every invocation, before the form is
                        ' constructed. If it throws, the form is never built and the Catch below
                        ' reports the error under this method's prefix.
                        LoadFeeds(False)
                        ' A form shown with ShowDialog is not disposed when it closes, so the
                        ' Using block frees it. Every report form receives the same
                        ' "JALRARENZipCode" argument.
                        Using frm = New InsertJALRARENRouteMP(ExcelApp, "JALRARENZipCode")
                            ' ShowDialog blocks here until the user closes the form, so
                            ' ExcelApp.Cursor stays xlWait for as long as the form is open; the
                            ' reset happens only afterwards, in Finally.
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    ' The prefix names the command, so "ZalvaRa.JALRARENRouteMP: " followed by the
                    ' exception text shows which command failed. The exception is not rethrown, so
                    ' the ribbon click handler returns normally.
                    MessageBox.Show("ZalvaRa.JALRARENRouteMP: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ' Because this sits in Finally, it runs after a normal close, after EndApp
                    ' stops the flow, and after the Catch has shown its message.
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            ' The registration check is skipped here; only the feed load and the form remain,
            ' inside the same kind of Try.
            Try
                ' This is the same call as in the trial branch, so a change to how feeds are
                ' loaded before a report must be made in both branches.
                LoadFeeds(False)
                Using frm = New InsertJALRARENRouteMP(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                ' The prefix matches the trial branch, so a reported message does not tell which
                ' branch ran; check CheckForTrial when tracing one.
                MessageBox.Show("ZalvaRa.JALRARENRouteMP: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENLocateMP using the same trial, feed-loading and cursor flow as
    ''' JALRARENRouteMP.
    ''' </summary>
    Private Sub JALRARENLocateMP()
        ' The cursor is changed before the TrialWarning object is created, so the wait cursor is
        ' already showing while the registration status is read.
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        ' Each report method passes its own copy of the literal "JALRARENZipCode".
                        ' Editing the argument in one method leaves the other forms unchanged.
                        Using frm = New InsertJALRARENLocateMP(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    ' The prefix text is typed by hand in each method, so renaming the method does
                    ' not change what users see in this message.
                    MessageBox.Show("ZalvaRa.JALRARENLocateMP: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENLocateMP(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENLocateMP: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENLocateBing using the same flow as JALRARENRouteMP; keep both branches
    ''' alike when editing.
    ''' </summary>
    Private Sub JALRARENLocateBing()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    ' When EndApp is False, the flow matches the Else branch exactly; the two
                    ' branches differ only in this gate and the TrialWarning that supplies it.
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENLocateBing(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENLocateBing: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The form is constructed inside the Try, so an exception from its constructor is
                ' reported by the Catch below, just like one raised while it is shown.
                Using frm = New InsertJALRARENLocateBing(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENLocateBing: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENRouteBing using the same flow as JALRARENRouteMP; keep both branches
    ''' alike when editing.
    ''' </summary>
    Private Sub JALRARENRouteBing()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        ' Only the form type and the message prefix set this method apart from the
                        ' other report commands; the argument, feed call and cursor handling are
                        ' identical.
                        Using frm = New InsertJALRARENRouteBing(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENRouteBing: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENRouteBing(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENRouteBing: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENLocateHere using the same flow as JALRARENRouteMP; keep both branches
    ''' alike when editing.
    ''' </summary>
    Private Sub JALRARENLocateHere()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                ' A new TrialWarning is created on each call, so an unregistered user sees the
                ' reminder every time this command runs, not just once per session.
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENLocateHere(ExcelApp, "JALRARENZipCode")
                            ' Closing the form returns control here. The Using block then ends
                            ' before Finally resets the cursor.
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENLocateHere: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENLocateHere(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENLocateHere: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENRouteHere using the same flow as JALRARENRouteMP; keep both branches
    ''' alike when editing.
    ''' </summary>
    Private Sub JALRARENRouteHere()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    If oTrialWarning.EndApp = False Then
                        ' Feeds are loaded here, not inside the form, so this method opens the
                        ' form only after LoadFeeds has returned without an exception.
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENRouteHere(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENRouteHere: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENRouteHere(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENRouteHere: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENLocateGoogle using the same flow as JALRARENRouteMP; keep both branches
    ''' alike when editing.
    ''' </summary>
    Private Sub JALRARENLocateGoogle()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    ' The TrialWarning is still in scope while the form is open, because the form
                    ' is shown inside the outer Using; it is disposed only after this Try ends.
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENLocateGoogle(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENLocateGoogle: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENLocateGoogle(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                ' A failure to construct or show InsertJALRARENLocateGoogle ends the command with
                ' this message; no other report form is tried in its place.
                MessageBox.Show("ZalvaRa.JALRARENLocateGoogle: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENRouteGoogle using the same flow as JALRARENRouteMP; keep both branches
    ''' alike when editing.
    ''' </summary>
    Private Sub JALRARENRouteGoogle()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                ' IsRegistered is read before the Try, so an exception from the check itself is
                ' not reported by the Catch below.
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENRouteGoogle(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENRouteGoogle: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENRouteGoogle(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENRouteGoogle: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENZip4 using the same flow as JALRARENRouteMP. The ribbon's Zip4 button
    ''' reaches it through rbtnJALRARENZip4_OnClick.
    ''' </summary>
    Private Sub JALRARENZip4()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        ' Same argument as the other report forms. A form that needs a different
                        ' input would need its own literal here and in the Else branch.
                        Using frm = New InsertJALRARENZip4(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENZip4: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENZip4(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENZip4: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Opens AppSettings modally with the add-in module and ExcelApp. Unlike the report commands,
    ''' it changes no cursor, runs no registration check and loads no feeds. An exception from the
    ''' form is shown with the ShowSettings prefix.
    ''' </summary>
    Private Sub ShowSettings()
        Try
            Using frm = New AppSettings(Me, ExcelApp)
                If frm.ShowDialog() = DialogResult.OK Then
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("ZalvaRa.ShowSettings: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Opens JALRARENGeoDataSettings modally with no constructor arguments, so unlike the report
    ''' forms it receives neither ExcelApp nor the add-in module. It shares only the wait cursor and
    ''' the message-box error handling, with no registration check or feed load.
    ''' </summary>
    Private Sub ShowJALRARENGeoDataSettings()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        Try
            ' The Using disposes the settings form once ShowDialog returns.
            Using oSettings = New JALRARENGeoDataSettings()
                oSettings.ShowDialog()
            End Using
        Catch ex As Exception
            ' The prefix reads JALRARENGeoDataUsage rather than this method's name. Search for
            ' that text when tracing a reported message.
            MessageBox.Show("ZalvaRa.JALRARENGeoDataUsage: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Restores the cursor set at the start of this method, whether or not the form opened.
            ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENLocateMaptitude using the same flow as JALRARENRouteMP; keep both
    ''' branches alike when editing.
    ''' </summary>
    Private Sub JALRARENLocateMaptitude()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    ' When EndApp is True, this command does nothing beyond the registration
                    ' check; Maptitude reports follow the same gate as the other providers.
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENLocateMaptitude(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENLocateMaptitude: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                ' The form and the prefix below are the only provider-specific parts of the Else
                ' branch.
                Using frm = New InsertJALRARENLocateMaptitude(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show("ZalvaRa.JALRARENLocateMaptitude: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens InsertJALRARENRouteMaptitude using the same flow as JALRARENRouteMP; keep both
    ''' branches alike when editing.
    ''' </summary>
    Private Sub JALRARENRouteMaptitude()
        ExcelApp.Cursor = Excel.XlMousePointer.xlWait
        If CheckForTrial = True Then
            'Check the user's registration status
            Using oTrialWarning = New TrialWarning(Me, ExcelApp)
                If oTrialWarning.IsRegistered = False Then
                    'Show the unregistered reminder form
                    oTrialWarning.ShowDialog()
                End If
                'If user does not purchase full version, end app or let her continue
                Try
                    ' The route form opens only after the trial gate passes and LoadFeeds returns.
                    ' An exception at either step is caught below and ends the command.
                    If oTrialWarning.EndApp = False Then
                        LoadFeeds(False)
                        Using frm = New InsertJALRARENRouteMaptitude(ExcelApp, "JALRARENZipCode")
                            frm.ShowDialog()
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show("ZalvaRa.JALRARENRouteMaptitude: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
                End Try
            End Using
        Else
            Try
                LoadFeeds(False)
                Using frm = New InsertJALRARENRouteMaptitude(ExcelApp, "JALRARENZipCode")
                    frm.ShowDialog()
                End Using
            Catch ex As Exception
                ' The prefix lets a reported error be traced to the Maptitude route command rather
                ' than the Maptitude locate command, which has the same flow.
                MessageBox.Show("ZalvaRa.JALRARENRouteMaptitude: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ExcelApp.Cursor = Excel.XlMousePointer.xlDefault
            End Try
        End If
    End Sub
#End Region

#Region "Events - Ribbon"

#Region "zJALRARENLink"
    ''' <summary>
    ''' Each ribbon handler is bound through Handles to one button's OnClick event and only forwards
    ''' to a command method. The sender, control and pressed arguments are not used, so the command
    ''' methods take no parameters.
    ''' </summary>
    Private Sub rbtnJALRARENZipCode_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENZipCode.OnClick
        JALRARENZipCode()
    End Sub
    ''' <summary>
    ''' Parameters without ByVal are passed by value in Visual Basic anyway, so this signature
    ''' matches the other ribbon handlers despite the shorter form.
    ''' </summary>
    Private Sub rbtnJALRARENFindZip_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnJALRARENFindZip.OnClick
        JALRARENFindzip()
    End Sub
    Private Sub rbtnJALRARENDistance_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENDistance.OnClick
        JALRARENDistance()
    End Sub
    Private Sub rbtnJALRARENRadius_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENRadius.OnClick
        JALRARENRadius()
    End Sub
    ''' <summary>
    ''' Report buttons such as this one reach methods that catch their own exceptions and restore
    ''' the cursor. Nothing thrown inside the report flow propagates back into the ribbon event.
    ''' </summary>
    Private Sub rbtnJALRARENRouteMP_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENRouteMP.OnClick
        JALRARENRouteMP()
    End Sub
    Private Sub rbtnJALRARENLocateMP_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENLocateMP.OnClick
        JALRARENLocateMP()
    End Sub
    Private Sub rbtnJALRARENRouteBing_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENRouteBing.OnClick
        JALRARENRouteBing()
    End Sub
    Private Sub rbtnJALRARENLocateBing_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENLocateBing.OnClick
        JALRARENLocateBing()
    End Sub
    Private Sub rbtnJALRARENDistance2WP_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENDistance2WP.OnClick
        JALRARENDistance2WP()
    End Sub
    Private Sub rbtnJALRARENClosestZip_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENClosestZip.OnClick
        JALRARENClosestZip()
    End Sub
    Private Sub rbtnJALRARENZipList_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENZipList.OnClick
        JALRARENZipList()
    End Sub
    Private Sub rbtnJALRARENAreaCode_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENAreaCode.OnClick
        JALRARENAreaCode()
    End Sub
    Private Sub rbtnJALRARENState_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENState.OnClick
        JALRARENState()
    End Sub
    Private Sub rbtnJALRARENCity_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENCity.OnClick
        JALRARENCity()
    End Sub
    Private Sub rbtnJALRARENCounty_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENCounty.OnClick
        JALRARENCounty()
    End Sub
    ''' <summary>
    ''' Census2010, Census2020 and the other census buttons each name a separate target. Which
    ''' method runs depends only on the handler, not on any argument passed by the ribbon.
    ''' </summary>
    Private Sub rbtnJALRARENCensus2010_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnJALRARENCensus2010.OnClick
        JALRARENCensus2010()
    End Sub
    Private Sub rbtnJALRARENCensus2020_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnJALRARENCensus2020.OnClick
        JALRARENCensus2020()
    End Sub
    Private Sub rbtnJALRARENCensus_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENCensus.OnClick
        JALRARENCensus()
    End Sub
    Private Sub rbtnJALRARENCensus2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENCensus2.OnClick
        JALRARENCensus2()
    End Sub
    ''' <summary>
    ''' The CDX buttons follow the same pattern. Their command methods are also reached from the
    ''' context-menu handlers further down.
    ''' </summary>
    Private Sub rbtnCDXCBSA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnCDXCBSA.OnClick
        CDXCBSA()
    End Sub
    Private Sub rbtnCDXACSCBSA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnCDXACSCBSA.OnClick
        CDXACSCBSA()
    End Sub
    Private Sub rbtnCDXACSCounty_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnCDXACSCounty.OnClick
        CDXACSCounty()
    End Sub
    Private Sub rbtnCDXACSPlace_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnCDXACSPlace.OnClick
        CDXACSPlace()
    End Sub
    Private Sub rbtnCDXACSState_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnCDXACSState.OnClick
        CDXACSState()
    End Sub
    Private Sub rbtnCDXACSZCTA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnCDXACSZCTA.OnClick
        CDXACSZCTA()
    End Sub
    Private Sub rbtnJALRARENTract_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENTract.OnClick
        JALRARENTract()
    End Sub
    Private Sub rbtnJALRARENZip4_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnJALRARENZip4.OnClick
        JALRARENZip4()
    End Sub
    ''' <summary>
    ''' The Maptitude locate button forwards to the method whose trial and feed flow is shown in the
    ''' Reports region above.
    ''' </summary>
    Private Sub rbtnJALRARENLocateMaptitude_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnJALRARENLocateMaptitude.OnClick
        JALRARENLocateMaptitude()
    End Sub
#End Region

#End Region

#Region "Events - Context"
    ''' <summary>
    ''' Context-menu handlers receive only sender, unlike the ribbon handlers, but they call the
    ''' same command methods. A change to one of those methods therefore affects both the ribbon
    ''' button and the menu entry.
    ''' </summary>
    Private Sub cmbtnJALRARENZipCode_Click(sender As Object) Handles cmbtnJALRARENZipCode.Click
        JALRARENZipCode()
    End Sub
    ''' <summary>
    ''' CDXACSCBSA is reached both from this entry and from rbtnCDXACSCBSA, so both run exactly the
    ''' same code.
    ''' </summary>
    Private Sub cmbtnCDXACSCBSA_Click(sender As Object) Handles cmbtnCDXACSCBSA.Click
        CDXACSCBSA()
    End Sub
    Private Sub cmbtnCDXACSCounty_Click(sender As Object) Handles cmbtnCDXACSCounty.Click
        CDXACSCounty()
    End Sub

    Private Sub cmbtnCDXACSPlace_Click(sender As Object) Handles cmbtnCDXACSPlace.Click
        CDXACSPlace()
    End Sub

    Private Sub cmbtnCDXACSState_Click(sender As Object) Handles cmbtnCDXACSState.Click
        CDXACSState()
    End Sub

    Private Sub cmbtnCDXACSZCTA_Click(sender As Object) Handles cmbtnCDXACSZCTA.Click
        CDXACSZCTA()
    End Sub

    ''' <summary>
    ''' The area-code command is shared with rbtnJALRARENAreaCode_OnClick. This handler adds no
    ''' checks of its own before the call.
    ''' </summary>
    Private Sub cmbtnJALRARENAreaCode_Click(sender As Object) Handles cmbtnJALRARENAreaCode.Click
        JALRARENAreaCode()
    End Sub
#End Region

End Class
