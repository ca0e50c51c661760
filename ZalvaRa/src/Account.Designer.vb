Namespace Global.JALRAREN.ZipStream.AccountManager

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class Account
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
            Me.lblCustomer = New System.Windows.Forms.Label()
            Me.lblComputerId = New System.Windows.Forms.Label()
            Me.lblProduct = New System.Windows.Forms.Label()
            Me.lblData = New System.Windows.Forms.Label()
            Me.lblAccess = New System.Windows.Forms.Label()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.txtCode = New System.Windows.Forms.TextBox()
            Me.btnLicenceCode = New System.Windows.Forms.Button()
            Me.btnSiteLicence = New System.Windows.Forms.Button()
            Me.btnMaptitudeDemo = New System.Windows.Forms.Button()
            Me.btnDeactivate = New System.Windows.Forms.Button()
            Me.btnClose = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'lblCustomer
            '
            Me.lblCustomer.Location = New System.Drawing.Point(12, 12)
            Me.lblCustomer.Name = "lblCustomer"
            Me.lblCustomer.Size = New System.Drawing.Size(400, 18)
            Me.lblCustomer.TabIndex = 0
            '
            'lblComputerId
            '
            Me.lblComputerId.Location = New System.Drawing.Point(12, 32)
            Me.lblComputerId.Name = "lblComputerId"
            Me.lblComputerId.Size = New System.Drawing.Size(400, 18)
            Me.lblComputerId.TabIndex = 1
            '
            'lblProduct
            '
            Me.lblProduct.Location = New System.Drawing.Point(12, 52)
            Me.lblProduct.Name = "lblProduct"
            Me.lblProduct.Size = New System.Drawing.Size(400, 18)
            Me.lblProduct.TabIndex = 2
            '
            'lblData
            '
            Me.lblData.Location = New System.Drawing.Point(12, 72)
            Me.lblData.Name = "lblData"
            Me.lblData.Size = New System.Drawing.Size(400, 18)
            Me.lblData.TabIndex = 3
            '
            'lblAccess
            '
            Me.lblAccess.Location = New System.Drawing.Point(12, 92)
            Me.lblAccess.Name = "lblAccess"
            Me.lblAccess.Size = New System.Drawing.Size(400, 18)
            Me.lblAccess.TabIndex = 4
            '
            'Label1
            '
            Me.Label1.Location = New System.Drawing.Point(12, 128)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(50, 18)
            Me.Label1.TabIndex = 5
            Me.Label1.Text = "Code:"
            '
            'txtCode
            '
            Me.txtCode.Location = New System.Drawing.Point(66, 126)
            Me.txtCode.Name = "txtCode"
            Me.txtCode.Size = New System.Drawing.Size(348, 20)
            Me.txtCode.TabIndex = 6
            '
            'btnLicenceCode
            '
            Me.btnLicenceCode.Location = New System.Drawing.Point(66, 152)
            Me.btnLicenceCode.Name = "btnLicenceCode"
            Me.btnLicenceCode.Size = New System.Drawing.Size(110, 24)
            Me.btnLicenceCode.TabIndex = 7
            Me.btnLicenceCode.Text = "Apply Licence"
            Me.btnLicenceCode.UseVisualStyleBackColor = True
            '
            'btnSiteLicence
            '
            Me.btnSiteLicence.Location = New System.Drawing.Point(182, 152)
            Me.btnSiteLicence.Name = "btnSiteLicence"
            Me.btnSiteLicence.Size = New System.Drawing.Size(110, 24)
            Me.btnSiteLicence.TabIndex = 8
            Me.btnSiteLicence.Text = "Apply Site Licence"
            Me.btnSiteLicence.UseVisualStyleBackColor = True
            '
            'btnMaptitudeDemo
            '
            Me.btnMaptitudeDemo.Location = New System.Drawing.Point(298, 152)
            Me.btnMaptitudeDemo.Name = "btnMaptitudeDemo"
            Me.btnMaptitudeDemo.Size = New System.Drawing.Size(116, 24)
            Me.btnMaptitudeDemo.TabIndex = 9
            Me.btnMaptitudeDemo.Text = "Maptitude Demo"
            Me.btnMaptitudeDemo.UseVisualStyleBackColor = True
            '
            'btnDeactivate
            '
            Me.btnDeactivate.Location = New System.Drawing.Point(12, 214)
            Me.btnDeactivate.Name = "btnDeactivate"
            Me.btnDeactivate.Size = New System.Drawing.Size(140, 24)
            Me.btnDeactivate.TabIndex = 10
            Me.btnDeactivate.Text = "Deactivate Computer"
            Me.btnDeactivate.UseVisualStyleBackColor = True
            '
            'btnClose
            '
            Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnClose.Location = New System.Drawing.Point(324, 214)
            Me.btnClose.Name = "btnClose"
            Me.btnClose.Size = New System.Drawing.Size(90, 24)
            Me.btnClose.TabIndex = 11
            Me.btnClose.Text = "Close"
            Me.btnClose.UseVisualStyleBackColor = True
            '
            'Account
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnClose
            Me.ClientSize = New System.Drawing.Size(428, 250)
            Me.Controls.Add(Me.btnClose)
            Me.Controls.Add(Me.btnDeactivate)
            Me.Controls.Add(Me.btnMaptitudeDemo)
            Me.Controls.Add(Me.btnSiteLicence)
            Me.Controls.Add(Me.btnLicenceCode)
            Me.Controls.Add(Me.txtCode)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.lblAccess)
            Me.Controls.Add(Me.lblData)
            Me.Controls.Add(Me.lblProduct)
            Me.Controls.Add(Me.lblComputerId)
            Me.Controls.Add(Me.lblCustomer)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "Account"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Account"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Friend WithEvents lblCustomer As System.Windows.Forms.Label
        Friend WithEvents lblComputerId As System.Windows.Forms.Label
        Friend WithEvents lblProduct As System.Windows.Forms.Label
        Friend WithEvents lblData As System.Windows.Forms.Label
        Friend WithEvents lblAccess As System.Windows.Forms.Label
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents txtCode As System.Windows.Forms.TextBox
        Friend WithEvents btnLicenceCode As System.Windows.Forms.Button
        Friend WithEvents btnSiteLicence As System.Windows.Forms.Button
        Friend WithEvents btnMaptitudeDemo As System.Windows.Forms.Button
        Friend WithEvents btnDeactivate As System.Windows.Forms.Button
        Friend WithEvents btnClose As System.Windows.Forms.Button
    End Class

End Namespace
