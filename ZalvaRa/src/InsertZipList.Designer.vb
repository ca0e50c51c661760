<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InsertZipList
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cmbState = New System.Windows.Forms.ComboBox()
        Me.cmbCity = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbCounty = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNumber = New System.Windows.Forms.TextBox()
        Me.chkShowZip = New System.Windows.Forms.CheckBox()
        Me.cmbResultOut = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(446, 22)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(119, 35)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(446, 72)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(119, 35)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbState
        '
        Me.cmbState.FormattingEnabled = True
        Me.cmbState.Location = New System.Drawing.Point(66, 22)
        Me.cmbState.Name = "cmbState"
        Me.cmbState.Size = New System.Drawing.Size(184, 21)
        Me.cmbState.TabIndex = 5
        '
        'cmbCity
        '
        Me.cmbCity.Enabled = False
        Me.cmbCity.FormattingEnabled = True
        Me.cmbCity.Location = New System.Drawing.Point(66, 124)
        Me.cmbCity.Name = "cmbCity"
        Me.cmbCity.Size = New System.Drawing.Size(184, 21)
        Me.cmbCity.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 32)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "State:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(25, 126)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "City:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "County:"
        '
        'cmbCounty
        '
        Me.cmbCounty.Enabled = False
		Me.cmbCounty.FormattingEnabled = True
		Me.cmbCounty.Location = New System.Drawing.Point(66, 72)
		Me.cmbCounty.Name = "cmbCounty"
		Me.cmbCounty.Size = New System.Drawing.Size(184, 21)
		Me.cmbCounty.TabIndex = 9
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.Location = New System.Drawing.Point(63, 160)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(228, 13)
		Me.Label4.TabIndex = 11
		Me.Label4.Text = "County and City are optional selections"
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label5.Location = New System.Drawing.Point(273, 22)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(93, 13)
		Me.Label5.TabIndex = 12
		Me.Label5.Text = "Maximum Rows"
		'
		'txtNumber
		'
		Me.txtNumber.Location = New System.Drawing.Point(276, 43)
		Me.txtNumber.Name = "txtNumber"
		Me.txtNumber.Size = New System.Drawing.Size(126, 20)
		Me.txtNumber.TabIndex = 13
		Me.txtNumber.Text = "3000"
		'
		'chkShowZip
		'
		Me.chkShowZip.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkShowZip.Location = New System.Drawing.Point(446, 124)
		Me.chkShowZip.Name = "chkShowZip"
		Me.chkShowZip.Size = New System.Drawing.Size(93, 34)
		Me.chkShowZip.TabIndex = 14
		Me.chkShowZip.Text = "Only Show Zip Codes"
		Me.chkShowZip.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.chkShowZip.UseVisualStyleBackColor = True
		'
		'cmbResultOut
		'
		Me.cmbResultOut.FormattingEnabled = True
		Me.cmbResultOut.Items.AddRange(New Object() {"Array Formula", "Single String", "Text Report"})
		Me.cmbResultOut.Location = New System.Drawing.Point(276, 128)
		Me.cmbResultOut.Name = "cmbResultOut"
		Me.cmbResultOut.Size = New System.Drawing.Size(126, 21)
		Me.cmbResultOut.TabIndex = 15
		Me.cmbResultOut.Text = "Array Formula"
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label6.Location = New System.Drawing.Point(273, 106)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(85, 13)
		Me.Label6.TabIndex = 16
		Me.Label6.Text = "Result Output"
		'
		'InsertZipList
		'
		Me.AcceptButton = Me.btnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(577, 192)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.cmbResultOut)
		Me.Controls.Add(Me.chkShowZip)
		Me.Controls.Add(Me.txtNumber)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.cmbCounty)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.cmbCity)
		Me.Controls.Add(Me.cmbState)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "InsertZipList"
		Me.Text = "Insert ZipList"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbState As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCity As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbCounty As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtNumber As System.Windows.Forms.TextBox
    Friend WithEvents chkShowZip As System.Windows.Forms.CheckBox
    Friend WithEvents cmbResultOut As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
