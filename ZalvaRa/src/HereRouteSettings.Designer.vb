<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HereRouteSettings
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.AvoidTolls = New System.Windows.Forms.CheckBox()
        Me.AvoidHighways = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cmbResultOut = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkRouteOptimize = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkFixedEnd = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkWayPointList = New System.Windows.Forms.CheckBox()
        Me.chkSummaryMap = New System.Windows.Forms.CheckBox()
        Me.chkUseTimeAwareRouting = New System.Windows.Forms.CheckBox()
        Me.chkValidateWayPoints = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbMapSize = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbMapStyle = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(426, 12)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(119, 35)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(371, 19)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Please select your HERE Api options"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(426, 53)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(119, 35)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.AvoidTolls)
        Me.GroupBox1.Controls.Add(Me.AvoidHighways)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(16, 82)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(242, 85)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Avoid Options"
        '
        'AvoidTolls
        '
        Me.AvoidTolls.AutoSize = True
        Me.AvoidTolls.Location = New System.Drawing.Point(151, 36)
        Me.AvoidTolls.Name = "AvoidTolls"
        Me.AvoidTolls.Size = New System.Drawing.Size(53, 17)
        Me.AvoidTolls.TabIndex = 1
        Me.AvoidTolls.Text = "Tolls"
        Me.AvoidTolls.UseVisualStyleBackColor = True
        '
        'AvoidHighways
        '
        Me.AvoidHighways.AutoSize = True
        Me.AvoidHighways.Location = New System.Drawing.Point(16, 36)
        Me.AvoidHighways.Name = "AvoidHighways"
        Me.AvoidHighways.Size = New System.Drawing.Size(80, 17)
        Me.AvoidHighways.TabIndex = 0
        Me.AvoidHighways.Text = "Highways"
        Me.AvoidHighways.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(426, 96)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(119, 35)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "Set HERE Api Key"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cmbResultOut
        '
        Me.cmbResultOut.FormattingEnabled = True
        Me.cmbResultOut.Location = New System.Drawing.Point(17, 296)
        Me.cmbResultOut.Name = "cmbResultOut"
        Me.cmbResultOut.Size = New System.Drawing.Size(193, 21)
        Me.cmbResultOut.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(17, 272)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(193, 21)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Direction and WayPoint Output"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(13, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(245, 40)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "You have made 100000 HERE Api  requests in this Excel session."
        '
        'chkRouteOptimize
        '
        Me.chkRouteOptimize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRouteOptimize.Location = New System.Drawing.Point(6, 24)
        Me.chkRouteOptimize.Name = "chkRouteOptimize"
        Me.chkRouteOptimize.Size = New System.Drawing.Size(107, 30)
        Me.chkRouteOptimize.TabIndex = 26
        Me.chkRouteOptimize.Text = "Optimize Routes (4 or More Stops)"
        Me.chkRouteOptimize.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkFixedEnd)
        Me.GroupBox3.Controls.Add(Me.chkRouteOptimize)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(426, 137)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(119, 90)
        Me.GroupBox3.TabIndex = 27
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Optimize"
        '
        'chkFixedEnd
        '
        Me.chkFixedEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFixedEnd.Location = New System.Drawing.Point(6, 55)
        Me.chkFixedEnd.Name = "chkFixedEnd"
        Me.chkFixedEnd.Size = New System.Drawing.Size(107, 30)
        Me.chkFixedEnd.TabIndex = 27
        Me.chkFixedEnd.Text = "Fixed End Point"
        Me.chkFixedEnd.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkWayPointList)
        Me.GroupBox2.Controls.Add(Me.chkSummaryMap)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(279, 137)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(132, 77)
        Me.GroupBox2.TabIndex = 36
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Trip Summary"
        '
        'chkWayPointList
        '
        Me.chkWayPointList.AutoSize = True
        Me.chkWayPointList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWayPointList.Location = New System.Drawing.Point(15, 48)
        Me.chkWayPointList.Name = "chkWayPointList"
        Me.chkWayPointList.Size = New System.Drawing.Size(91, 17)
        Me.chkWayPointList.TabIndex = 1
        Me.chkWayPointList.Text = "WayPoint List"
        Me.chkWayPointList.UseVisualStyleBackColor = True
        '
        'chkSummaryMap
        '
        Me.chkSummaryMap.AutoSize = True
        Me.chkSummaryMap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSummaryMap.Location = New System.Drawing.Point(15, 18)
        Me.chkSummaryMap.Name = "chkSummaryMap"
        Me.chkSummaryMap.Size = New System.Drawing.Size(85, 17)
        Me.chkSummaryMap.TabIndex = 0
        Me.chkSummaryMap.Text = "Include Map"
        Me.chkSummaryMap.UseVisualStyleBackColor = True
        '
        'chkUseTimeAwareRouting
        '
        Me.chkUseTimeAwareRouting.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseTimeAwareRouting.Location = New System.Drawing.Point(279, 261)
        Me.chkUseTimeAwareRouting.Name = "chkUseTimeAwareRouting"
        Me.chkUseTimeAwareRouting.Size = New System.Drawing.Size(137, 30)
        Me.chkUseTimeAwareRouting.TabIndex = 35
        Me.chkUseTimeAwareRouting.Text = "Use time aware routing"
        Me.chkUseTimeAwareRouting.UseVisualStyleBackColor = True
        '
        'chkValidateWayPoints
        '
        Me.chkValidateWayPoints.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkValidateWayPoints.Location = New System.Drawing.Point(279, 233)
        Me.chkValidateWayPoints.Name = "chkValidateWayPoints"
        Me.chkValidateWayPoints.Size = New System.Drawing.Size(192, 32)
        Me.chkValidateWayPoints.TabIndex = 33
        Me.chkValidateWayPoints.Text = "Validate Waypoints before Routing"
        Me.chkValidateWayPoints.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.cmbMapSize)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.cmbMapStyle)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(278, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(131, 119)
        Me.GroupBox4.TabIndex = 34
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Map Options"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 63)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 16)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Size"
        '
        'cmbMapSize
        '
        Me.cmbMapSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMapSize.FormattingEnabled = True
        Me.cmbMapSize.Location = New System.Drawing.Point(6, 82)
        Me.cmbMapSize.Name = "cmbMapSize"
        Me.cmbMapSize.Size = New System.Drawing.Size(119, 21)
        Me.cmbMapSize.TabIndex = 26
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 16)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Style"
        '
        'cmbMapStyle
        '
        Me.cmbMapStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMapStyle.FormattingEnabled = True
        Me.cmbMapStyle.Location = New System.Drawing.Point(6, 36)
        Me.cmbMapStyle.Name = "cmbMapStyle"
        Me.cmbMapStyle.Size = New System.Drawing.Size(119, 21)
        Me.cmbMapStyle.TabIndex = 24
        '
        'HereRouteSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(557, 342)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.chkUseTimeAwareRouting)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkValidateWayPoints)
        Me.Controls.Add(Me.cmbResultOut)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HereRouteSettings"
        Me.Text = "HERE Api Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents AvoidTolls As System.Windows.Forms.CheckBox
    Friend WithEvents AvoidHighways As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmbResultOut As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkRouteOptimize As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkFixedEnd As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWayPointList As System.Windows.Forms.CheckBox
    Friend WithEvents chkSummaryMap As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseTimeAwareRouting As System.Windows.Forms.CheckBox
    Friend WithEvents chkValidateWayPoints As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbMapSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbMapStyle As System.Windows.Forms.ComboBox
End Class
