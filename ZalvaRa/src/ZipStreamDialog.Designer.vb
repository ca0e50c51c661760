<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZipStreamDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZipStreamDialog))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ddlDataFeeds = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtFirstIndexLocation = New System.Windows.Forms.TextBox()
        Me.GetData = New System.Windows.Forms.Button()
        Me.Settings = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lstbSelectedFields = New System.Windows.Forms.ListBox()
        Me.lstbAvailableFields = New System.Windows.Forms.ListBox()
        Me.MoveDown = New System.Windows.Forms.Button()
        Me.MoveUp = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.RemoveAll = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Remove = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AddBlank = New System.Windows.Forms.Button()
        Me.AddAll = New System.Windows.Forms.Button()
        Me.Add = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(-1, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(592, 77)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ddlDataFeeds)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 83)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(252, 53)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select Data Feed"
        '
        'ddlDataFeeds
        '
        Me.ddlDataFeeds.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlDataFeeds.FormattingEnabled = True
        Me.ddlDataFeeds.Location = New System.Drawing.Point(6, 19)
        Me.ddlDataFeeds.Name = "ddlDataFeeds"
        Me.ddlDataFeeds.Size = New System.Drawing.Size(237, 21)
        Me.ddlDataFeeds.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtFirstIndexLocation)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(270, 83)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(144, 53)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "First Index Location"
        '
        'txtFirstIndexLocation
        '
        Me.txtFirstIndexLocation.Location = New System.Drawing.Point(7, 19)
        Me.txtFirstIndexLocation.Name = "txtFirstIndexLocation"
        Me.txtFirstIndexLocation.Size = New System.Drawing.Size(129, 20)
        Me.txtFirstIndexLocation.TabIndex = 0
        '
        'GetData
        '
        Me.GetData.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.GetData.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GetData.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GetData.Location = New System.Drawing.Point(501, 83)
        Me.GetData.Name = "GetData"
        Me.GetData.Size = New System.Drawing.Size(75, 23)
        Me.GetData.TabIndex = 3
        Me.GetData.Text = "Get Data"
        Me.GetData.UseVisualStyleBackColor = False
        '
        'Settings
        '
        Me.Settings.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Settings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Settings.Location = New System.Drawing.Point(420, 113)
        Me.Settings.Name = "Settings"
        Me.Settings.Size = New System.Drawing.Size(75, 23)
        Me.Settings.TabIndex = 4
        Me.Settings.Text = "Settings"
        Me.Settings.UseVisualStyleBackColor = False
        '
        'Cancel
        '
        Me.Cancel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cancel.Location = New System.Drawing.Point(501, 113)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 5
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lstbSelectedFields)
        Me.GroupBox3.Controls.Add(Me.lstbAvailableFields)
        Me.GroupBox3.Controls.Add(Me.MoveDown)
        Me.GroupBox3.Controls.Add(Me.MoveUp)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.RemoveAll)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Remove)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.AddBlank)
        Me.GroupBox3.Controls.Add(Me.AddAll)
        Me.GroupBox3.Controls.Add(Me.Add)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 142)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(564, 350)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Data Fields:"
        '
        'lstbSelectedFields
        '
        Me.lstbSelectedFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstbSelectedFields.FormattingEnabled = True
        Me.lstbSelectedFields.Location = New System.Drawing.Point(272, 48)
        Me.lstbSelectedFields.Name = "lstbSelectedFields"
        Me.lstbSelectedFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstbSelectedFields.Size = New System.Drawing.Size(260, 251)
        Me.lstbSelectedFields.TabIndex = 20
        '
        'lstbAvailableFields
        '
        Me.lstbAvailableFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstbAvailableFields.FormattingEnabled = True
        Me.lstbAvailableFields.Location = New System.Drawing.Point(6, 48)
        Me.lstbAvailableFields.Name = "lstbAvailableFields"
        Me.lstbAvailableFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstbAvailableFields.Size = New System.Drawing.Size(260, 251)
        Me.lstbAvailableFields.TabIndex = 19
        '
        'MoveDown
        '
        Me.MoveDown.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.MoveDown.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.MoveDown.Location = New System.Drawing.Point(538, 174)
        Me.MoveDown.Name = "MoveDown"
        Me.MoveDown.Size = New System.Drawing.Size(19, 23)
        Me.MoveDown.TabIndex = 16
        Me.MoveDown.Text = "$"
        Me.MoveDown.UseVisualStyleBackColor = False
        '
        'MoveUp
        '
        Me.MoveUp.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.MoveUp.Font = New System.Drawing.Font("Wingdings 3", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.MoveUp.Location = New System.Drawing.Point(538, 145)
        Me.MoveUp.Name = "MoveUp"
        Me.MoveUp.Size = New System.Drawing.Size(19, 23)
        Me.MoveUp.TabIndex = 15
        Me.MoveUp.Text = "#"
        Me.MoveUp.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label4.Location = New System.Drawing.Point(289, 319)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 12)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "H"
        '
        'RemoveAll
        '
        Me.RemoveAll.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RemoveAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoveAll.Location = New System.Drawing.Point(310, 313)
        Me.RemoveAll.Name = "RemoveAll"
        Me.RemoveAll.Size = New System.Drawing.Size(75, 23)
        Me.RemoveAll.TabIndex = 13
        Me.RemoveAll.Text = "Remove All"
        Me.RemoveAll.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label3.Location = New System.Drawing.Point(289, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 12)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "f"
        '
        'Remove
        '
        Me.Remove.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Remove.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Remove.Location = New System.Drawing.Point(310, 19)
        Me.Remove.Name = "Remove"
        Me.Remove.Size = New System.Drawing.Size(75, 23)
        Me.Remove.TabIndex = 11
        Me.Remove.Text = "Remove"
        Me.Remove.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label2.Location = New System.Drawing.Point(232, 319)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "I"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label1.Location = New System.Drawing.Point(232, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "g"
        '
        'AddBlank
        '
        Me.AddBlank.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.AddBlank.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddBlank.Location = New System.Drawing.Point(151, 19)
        Me.AddBlank.Name = "AddBlank"
        Me.AddBlank.Size = New System.Drawing.Size(75, 23)
        Me.AddBlank.TabIndex = 7
        Me.AddBlank.Text = "Add Blank"
        Me.AddBlank.UseVisualStyleBackColor = False
        '
        'AddAll
        '
        Me.AddAll.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.AddAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddAll.Location = New System.Drawing.Point(151, 313)
        Me.AddAll.Name = "AddAll"
        Me.AddAll.Size = New System.Drawing.Size(75, 23)
        Me.AddAll.TabIndex = 6
        Me.AddAll.Text = "Add All"
        Me.AddAll.UseVisualStyleBackColor = False
        '
        'Add
        '
        Me.Add.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Add.Location = New System.Drawing.Point(63, 19)
        Me.Add.Name = "Add"
        Me.Add.Size = New System.Drawing.Size(75, 23)
        Me.Add.TabIndex = 5
        Me.Add.Text = "Add"
        Me.Add.UseVisualStyleBackColor = False
        '
        'ZipStreamDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(588, 504)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Settings)
        Me.Controls.Add(Me.GetData)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ZipStreamDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ZipStream"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ddlDataFeeds As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtFirstIndexLocation As System.Windows.Forms.TextBox
    Friend WithEvents GetData As System.Windows.Forms.Button
    Friend WithEvents Settings As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents AddAll As System.Windows.Forms.Button
    Friend WithEvents Add As System.Windows.Forms.Button
    Friend WithEvents AddBlank As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Remove As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents RemoveAll As System.Windows.Forms.Button
    Friend WithEvents MoveDown As System.Windows.Forms.Button
    Friend WithEvents MoveUp As System.Windows.Forms.Button
    Friend WithEvents lstbAvailableFields As System.Windows.Forms.ListBox
    Friend WithEvents lstbSelectedFields As System.Windows.Forms.ListBox
End Class
