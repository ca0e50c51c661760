<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AppSettings
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.btnDiagnostics = New System.Windows.Forms.Button()
        Me.btnJALRARENGeoDataSettings = New System.Windows.Forms.Button()
        Me.cmdMaptitude = New System.Windows.Forms.Button()
        Me.btnHereApiSettings = New System.Windows.Forms.Button()
        Me.btnGoogleApiSettings = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(207, 12)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(139, 35)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(207, 53)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(139, 35)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Cancel"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(16, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(156, 35)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "ZalvaRa Settings"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'cmdSettings
        '
        Me.cmdSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSettings.Location = New System.Drawing.Point(16, 256)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(156, 35)
        Me.cmdSettings.TabIndex = 9
        Me.cmdSettings.Text = "MapPoint Settings"
        Me.cmdSettings.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(16, 213)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(156, 38)
        Me.Button3.TabIndex = 14
        Me.Button3.Text = "Bing Maps Settings"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'btnDiagnostics
        '
        Me.btnDiagnostics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDiagnostics.Location = New System.Drawing.Point(207, 254)
        Me.btnDiagnostics.Name = "btnDiagnostics"
        Me.btnDiagnostics.Size = New System.Drawing.Size(139, 37)
        Me.btnDiagnostics.TabIndex = 15
        Me.btnDiagnostics.Text = "Diagnostics"
        Me.btnDiagnostics.UseVisualStyleBackColor = False
        '
        'btnJALRARENGeoDataSettings
        '
        Me.btnJALRARENGeoDataSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnJALRARENGeoDataSettings.Location = New System.Drawing.Point(16, 173)
        Me.btnJALRARENGeoDataSettings.Name = "btnJALRARENGeoDataSettings"
        Me.btnJALRARENGeoDataSettings.Size = New System.Drawing.Size(156, 35)
        Me.btnJALRARENGeoDataSettings.TabIndex = 16
        Me.btnJALRARENGeoDataSettings.Text = "JALRARENGeoData Settings"
        Me.btnJALRARENGeoDataSettings.UseVisualStyleBackColor = False
        '
        'cmdMaptitude
        '
        Me.cmdMaptitude.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMaptitude.Location = New System.Drawing.Point(16, 133)
        Me.cmdMaptitude.Name = "cmdMaptitude"
        Me.cmdMaptitude.Size = New System.Drawing.Size(156, 35)
        Me.cmdMaptitude.TabIndex = 17
        Me.cmdMaptitude.Text = "Maptitude Settings"
        Me.cmdMaptitude.UseVisualStyleBackColor = False
        '
        'btnHereApiSettings
        '
        Me.btnHereApiSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHereApiSettings.Location = New System.Drawing.Point(16, 53)
        Me.btnHereApiSettings.Name = "btnHereApiSettings"
        Me.btnHereApiSettings.Size = New System.Drawing.Size(156, 35)
        Me.btnHereApiSettings.TabIndex = 18
        Me.btnHereApiSettings.Text = "HERE Api Settings"
        Me.btnHereApiSettings.UseVisualStyleBackColor = False
        '
        'btnGoogleApiSettings
        '
        Me.btnGoogleApiSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGoogleApiSettings.Location = New System.Drawing.Point(16, 94)
        Me.btnGoogleApiSettings.Name = "btnGoogleApiSettings"
        Me.btnGoogleApiSettings.Size = New System.Drawing.Size(156, 35)
        Me.btnGoogleApiSettings.TabIndex = 19
        Me.btnGoogleApiSettings.Text = "Google Api Settings"
        Me.btnGoogleApiSettings.UseVisualStyleBackColor = False
        '
        'AppSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(363, 310)
        Me.Controls.Add(Me.btnGoogleApiSettings)
        Me.Controls.Add(Me.btnHereApiSettings)
        Me.Controls.Add(Me.cmdMaptitude)
        Me.Controls.Add(Me.btnJALRARENGeoDataSettings)
        Me.Controls.Add(Me.btnDiagnostics)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.cmdSettings)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppSettings"
        Me.Text = "Application Settings"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents cmdSettings As System.Windows.Forms.Button
    Friend WithEvents Button3 As Button
    Friend WithEvents btnDiagnostics As Button
    Friend WithEvents btnJALRARENGeoDataSettings As Button
    Friend WithEvents cmdMaptitude As Button
    Friend WithEvents btnHereApiSettings As Button
    Friend WithEvents btnGoogleApiSettings As Button

End Class
