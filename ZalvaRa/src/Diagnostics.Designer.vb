<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Diagnostics
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblIsRunning = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtServiceLog = New System.Windows.Forms.TextBox()
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.btnOpenDataFolder = New System.Windows.Forms.Button()
        Me.btnOpenApplicationFolder = New System.Windows.Forms.Button()
        Me.btnAddinLogs = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(486, 58)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(139, 35)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(486, 12)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(139, 35)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblIsRunning
        '
        Me.lblIsRunning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIsRunning.Location = New System.Drawing.Point(172, 47)
        Me.lblIsRunning.Name = "lblIsRunning"
        Me.lblIsRunning.Size = New System.Drawing.Size(117, 13)
        Me.lblIsRunning.TabIndex = 13
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtServiceLog)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 141)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(613, 286)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Log"
        '
        'txtServiceLog
        '
        Me.txtServiceLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServiceLog.Location = New System.Drawing.Point(6, 19)
        Me.txtServiceLog.Multiline = True
        Me.txtServiceLog.Name = "txtServiceLog"
        Me.txtServiceLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtServiceLog.Size = New System.Drawing.Size(601, 261)
        Me.txtServiceLog.TabIndex = 0
        '
        'btnClearLog
        '
        Me.btnClearLog.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnClearLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearLog.Location = New System.Drawing.Point(548, 117)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(75, 23)
        Me.btnClearLog.TabIndex = 16
        Me.btnClearLog.Text = "Clear Log"
        Me.btnClearLog.UseVisualStyleBackColor = False
        '
        'btnOpenDataFolder
        '
        Me.btnOpenDataFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenDataFolder.Location = New System.Drawing.Point(18, 34)
        Me.btnOpenDataFolder.Name = "btnOpenDataFolder"
        Me.btnOpenDataFolder.Size = New System.Drawing.Size(139, 37)
        Me.btnOpenDataFolder.TabIndex = 17
        Me.btnOpenDataFolder.Text = "Open Data Folder"
        Me.btnOpenDataFolder.UseVisualStyleBackColor = True
        '
        'btnOpenApplicationFolder
        '
        Me.btnOpenApplicationFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenApplicationFolder.Location = New System.Drawing.Point(163, 34)
        Me.btnOpenApplicationFolder.Name = "btnOpenApplicationFolder"
        Me.btnOpenApplicationFolder.Size = New System.Drawing.Size(157, 37)
        Me.btnOpenApplicationFolder.TabIndex = 18
        Me.btnOpenApplicationFolder.Text = "Open Application Folder"
        Me.btnOpenApplicationFolder.UseVisualStyleBackColor = True
        '
        'btnAddinLogs
        '
        Me.btnAddinLogs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddinLogs.Location = New System.Drawing.Point(326, 34)
        Me.btnAddinLogs.Name = "btnAddinLogs"
        Me.btnAddinLogs.Size = New System.Drawing.Size(140, 37)
        Me.btnAddinLogs.TabIndex = 19
        Me.btnAddinLogs.Text = "Add-In Logs"
        Me.btnAddinLogs.UseVisualStyleBackColor = True
        '
        'Diagnostics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(637, 434)
        Me.Controls.Add(Me.btnAddinLogs)
        Me.Controls.Add(Me.btnOpenApplicationFolder)
        Me.Controls.Add(Me.btnOpenDataFolder)
        Me.Controls.Add(Me.btnClearLog)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblIsRunning)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Diagnostics"
        Me.Text = "ZipStream Diagnostics"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents lblIsRunning As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents txtServiceLog As TextBox
    Friend WithEvents btnClearLog As Button
    Friend WithEvents btnOpenDataFolder As Button
    Friend WithEvents btnOpenApplicationFolder As Button
    Friend WithEvents btnAddinLogs As Button
End Class
