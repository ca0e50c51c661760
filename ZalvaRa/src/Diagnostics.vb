''' <summary>
''' Diagnostics Class for the Client Application
''' </summary>
Public Class Diagnostics

    ''' <summary>
    ''' Performs tasks on form load
    ''' </summary>
    ''' <param name="sender">source of the event</param>
    ''' <param name="e">An <see cref="EventArgs">event </see> that contains no event data</param>
    Private Sub Diagnostics_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The log is read once when the form loads. It is reloaded only after a successful clear,
        ' not while the form stays open.
        Call LoadDataServiceLog()
    End Sub

    ''' <summary>
    ''' Cancels the form and hides it
    ''' </summary>
    ''' <param name="sender">source of the event</param>
    ''' <param name="e">An <see cref="EventArgs">event </see> that contains no event data</param>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'close the form
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Processes and loads the data service log to the text box
    ''' </summary>
    Private Sub LoadDataServiceLog()
        'get log file content
        Dim LogFileName As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\\" & "JALRARENTechnologies\ZalvaRa" & "\\" & "ZalvaRaService.log"
        Dim sLogData As String = String.Empty
        ' A missing log file is treated the same as an empty one, so opening the form never fails
        ' for lack of a log.
        If System.IO.File.Exists(LogFileName) Then
            sLogData = System.IO.File.ReadAllText(LogFileName)
        End If
        'put in text box
        If sLogData.Length = 0 Then
            ' This placeholder appears both when the file is missing and when it has zero length.
            Me.txtServiceLog.Text = "No log data has been generated."
        Else
            Me.txtServiceLog.Text = sLogData
        End If

    End Sub

    ''' <summary>
    ''' Button event that will clear the service log data
    ''' </summary>
    ''' <param name="sender">source of the event</param>
    ''' <param name="e">An <see cref="EventArgs">event </see> that contains no event data</param>
    Private Sub btnClearLog_Click(sender As Object, e As EventArgs) Handles btnClearLog.Click
        'user confirm action
        Dim response As DialogResult = MessageBox.Show("You are about to clear the data log file.  Are you sure you want to continue?", "User Confirmation Required", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

        'delete the log file
        If response = DialogResult.Yes Then
            Me.Cursor = Cursors.WaitCursor

            Try
                ' This path must match the one LoadDataServiceLog reads, because each method
                ' builds it separately.
                Dim LogFileName As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\\" & "JALRARENTechnologies\ZalvaRa" & "\\" & "ZalvaRaService.log"
                ' Writing an empty string truncates the file instead of deleting it, so the log
                ' file stays at the same path. If the file is missing, this creates it empty.
                System.IO.File.WriteAllText(LogFileName, String.Empty)

                'refresh data
                Call LoadDataServiceLog()

                'send message
                MessageBox.Show("The data log file has been cleared.", "Operation Successful", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Catch ex As Exception
                MessageBox.Show("Unable to clear data log: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The Finally block restores the cursor whether the clear succeeds or fails.
                Me.Cursor = Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the data folder
    ''' </summary>
    ''' <param name="sender">source of the event</param>
    ''' <param name="e">An <see cref="EventArgs">event </see> that contains no event data</param>
    Private Sub btnOpenDataFolder_Click(sender As Object, e As EventArgs) Handles btnOpenDataFolder.Click
        Try
            Dim DataFolderName As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\\" & "JALRARENTechnologies\ZalvaRa" & "\\"
            ' Passing a folder path to Process.Start opens it in the Windows shell.
            Process.Start(DataFolderName)

        Catch ex As Exception
            MessageBox.Show("Unable to open your data folder: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the application folder
    ''' </summary>
    ''' <param name="sender">source of the event</param>
    ''' <param name="e">An <see cref="EventArgs">event </see> that contains no event data</param>
    Private Sub btnOpenApplicationFolder_Click(sender As Object, e As EventArgs) Handles btnOpenApplicationFolder.Click
        ' Declared outside the Try so the error message can show the path that was tried. It is
        ' still Nothing if building the path fails.
        Dim ApplicationFolderName As String = Nothing

        Try
            ApplicationFolderName = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\\" & "ZalvaRa" & "\\"
            Process.Start(ApplicationFolderName)

        Catch ex As Exception
            MessageBox.Show("Unable to open your application folder: " & ApplicationFolderName & vbCrLf & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the add-in logs
    ''' </summary>
    ''' <param name="sender">source of the event</param>
    ''' <param name="e">An <see cref="EventArgs">event </see> that contains no event data</param>
    Private Sub btnAddinLogs_Click(sender As Object, e As EventArgs) Handles btnAddinLogs.Click
        Try
            ' Add-in logs are per user under LocalApplicationData, while the service log is shared
            ' under CommonApplicationData.
            Dim logFolderName As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\\" & "Temp\JALRAREN.ZipStream" & "\\"
            Process.Start(logFolderName)

        Catch ex As Exception
            MessageBox.Show("Unable to open your data folder: " & ex.Message, "Unable To Complete Request", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
