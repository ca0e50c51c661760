Namespace Global.JALRAREN.ZipStream.AccountManager

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class AccountDemo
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
            Me.lblTrial = New System.Windows.Forms.Label()
            Me.lblData = New System.Windows.Forms.Label()
            Me.lblComputerId = New System.Windows.Forms.Label()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.txtUserName = New System.Windows.Forms.TextBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.txtKeyCode = New System.Windows.Forms.TextBox()
            Me.btnRegister = New System.Windows.Forms.Button()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.txtCode = New System.Windows.Forms.TextBox()
            Me.btnResetDemo = New System.Windows.Forms.Button()
            Me.btnMaptitudeDemo = New System.Windows.Forms.Button()
            Me.btnClose = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'lblTrial
            '
            Me.lblTrial.Location = New System.Drawing.Point(12, 12)
            Me.lblTrial.Name = "lblTrial"
            Me.lblTrial.Size = New System.Drawing.Size(400, 18)
            Me.lblTrial.TabIndex = 0
            '
            'lblData
            '
            Me.lblData.Location = New System.Drawing.Point(12, 32)
            Me.lblData.Name = "lblData"
            Me.lblData.Size = New System.Drawing.Size(400, 18)
            Me.lblData.TabIndex = 1
            '
            'lblComputerId
            '
            Me.lblComputerId.Location = New System.Drawing.Point(12, 52)
            Me.lblComputerId.Name = "lblComputerId"
            Me.lblComputerId.Size = New System.Drawing.Size(400, 18)
            Me.lblComputerId.TabIndex = 2
            '
            'Label1
            '
            Me.Label1.Location = New System.Drawing.Point(12, 86)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(80, 18)
            Me.Label1.TabIndex = 3
            Me.Label1.Text = "User name:"
            '
            'txtUserName
            '
            Me.txtUserName.Location = New System.Drawing.Point(96, 84)
            Me.txtUserName.Name = "txtUserName"
            Me.txtUserName.Size = New System.Drawing.Size(220, 20)
            Me.txtUserName.TabIndex = 4
            '
            'Label2
            '
            Me.Label2.Location = New System.Drawing.Point(12, 112)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(80, 18)
            Me.Label2.TabIndex = 5
            Me.Label2.Text = "Key code:"
            '
            'txtKeyCode
            '
            Me.txtKeyCode.Location = New System.Drawing.Point(96, 110)
            Me.txtKeyCode.Name = "txtKeyCode"
            Me.txtKeyCode.Size = New System.Drawing.Size(220, 20)
            Me.txtKeyCode.TabIndex = 6
            '
            'btnRegister
            '
            Me.btnRegister.Location = New System.Drawing.Point(324, 108)
            Me.btnRegister.Name = "btnRegister"
            Me.btnRegister.Size = New System.Drawing.Size(90, 24)
            Me.btnRegister.TabIndex = 7
            Me.btnRegister.Text = "Register"
            Me.btnRegister.UseVisualStyleBackColor = True
            '
            'Label3
            '
            Me.Label3.Location = New System.Drawing.Point(12, 150)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(80, 18)
            Me.Label3.TabIndex = 8
            Me.Label3.Text = "Code:"
            '
            'txtCode
            '
            Me.txtCode.Location = New System.Drawing.Point(96, 148)
            Me.txtCode.Name = "txtCode"
            Me.txtCode.Size = New System.Drawing.Size(318, 20)
            Me.txtCode.TabIndex = 9
            '
            'btnResetDemo
            '
            Me.btnResetDemo.Location = New System.Drawing.Point(96, 174)
            Me.btnResetDemo.Name = "btnResetDemo"
            Me.btnResetDemo.Size = New System.Drawing.Size(110, 24)
            Me.btnResetDemo.TabIndex = 10
            Me.btnResetDemo.Text = "Reset Demo"
            Me.btnResetDemo.UseVisualStyleBackColor = True
            '
            'btnMaptitudeDemo
            '
            Me.btnMaptitudeDemo.Location = New System.Drawing.Point(212, 174)
            Me.btnMaptitudeDemo.Name = "btnMaptitudeDemo"
            Me.btnMaptitudeDemo.Size = New System.Drawing.Size(150, 24)
            Me.btnMaptitudeDemo.TabIndex = 11
            Me.btnMaptitudeDemo.Text = "Enable Maptitude Demo"
            Me.btnMaptitudeDemo.UseVisualStyleBackColor = True
            '
            'btnClose
            '
            Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnClose.Location = New System.Drawing.Point(324, 214)
            Me.btnClose.Name = "btnClose"
            Me.btnClose.Size = New System.Drawing.Size(90, 24)
            Me.btnClose.TabIndex = 12
            Me.btnClose.Text = "Close"
            Me.btnClose.UseVisualStyleBackColor = True
            '
            'AccountDemo
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnClose
            Me.ClientSize = New System.Drawing.Size(428, 250)
            Me.Controls.Add(Me.btnClose)
            Me.Controls.Add(Me.btnMaptitudeDemo)
            Me.Controls.Add(Me.btnResetDemo)
            Me.Controls.Add(Me.txtCode)
            Me.Controls.Add(Me.Label3)
            Me.Controls.Add(Me.btnRegister)
            Me.Controls.Add(Me.txtKeyCode)
            Me.Controls.Add(Me.Label2)
            Me.Controls.Add(Me.txtUserName)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.lblComputerId)
            Me.Controls.Add(Me.lblData)
            Me.Controls.Add(Me.lblTrial)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "AccountDemo"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Account"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Friend WithEvents lblTrial As System.Windows.Forms.Label
        Friend WithEvents lblData As System.Windows.Forms.Label
        Friend WithEvents lblComputerId As System.Windows.Forms.Label
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents txtUserName As System.Windows.Forms.TextBox
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents txtKeyCode As System.Windows.Forms.TextBox
        Friend WithEvents btnRegister As System.Windows.Forms.Button
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents txtCode As System.Windows.Forms.TextBox
        Friend WithEvents btnResetDemo As System.Windows.Forms.Button
        Friend WithEvents btnMaptitudeDemo As System.Windows.Forms.Button
        Friend WithEvents btnClose As System.Windows.Forms.Button
    End Class

End Namespace
