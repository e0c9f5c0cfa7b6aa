<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form3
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form3))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Page1Only = New System.Windows.Forms.CheckBox()
        Me.GetNOTAM = New System.Windows.Forms.CheckBox()
        Me.GetWX = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(12, 68)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(200, 50)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "AIP DAP Aerodrome Charts"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(12, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(200, 50)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "AIP ERSA FAC"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(74, 348)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 40)
        Me.Button3.TabIndex = 0
        Me.Button3.Text = "Close"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.Red
        Me.Button4.Location = New System.Drawing.Point(12, 292)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(200, 50)
        Me.Button4.TabIndex = 3
        Me.Button4.Text = "Airservices Australia Conditions of Use"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Enabled = False
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(12, 236)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(200, 50)
        Me.Button5.TabIndex = 4
        Me.Button5.Text = "Open Airport Web Page"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(12, 124)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(200, 50)
        Me.Button6.TabIndex = 5
        Me.Button6.Text = "NAIPS Location Briefing"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button7.Location = New System.Drawing.Point(12, 180)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(200, 50)
        Me.Button7.TabIndex = 6
        Me.Button7.Text = "NAIPS Area Briefing"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Page1Only
        '
        Me.Page1Only.AutoSize = True
        Me.Page1Only.Checked = True
        Me.Page1Only.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Page1Only.Location = New System.Drawing.Point(218, 87)
        Me.Page1Only.Name = "Page1Only"
        Me.Page1Only.Size = New System.Drawing.Size(82, 17)
        Me.Page1Only.TabIndex = 7
        Me.Page1Only.Text = "Page 1 only"
        Me.Page1Only.UseVisualStyleBackColor = True
        '
        'GetNOTAM
        '
        Me.GetNOTAM.AutoSize = True
        Me.GetNOTAM.Checked = True
        Me.GetNOTAM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GetNOTAM.Location = New System.Drawing.Point(239, 180)
        Me.GetNOTAM.Name = "GetNOTAM"
        Me.GetNOTAM.Size = New System.Drawing.Size(65, 17)
        Me.GetNOTAM.TabIndex = 9
        Me.GetNOTAM.Text = "NOTAM"
        Me.GetNOTAM.UseVisualStyleBackColor = True
        '
        'GetWX
        '
        Me.GetWX.AutoSize = True
        Me.GetWX.Checked = True
        Me.GetWX.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GetWX.Location = New System.Drawing.Point(239, 150)
        Me.GetWX.Name = "GetWX"
        Me.GetWX.Size = New System.Drawing.Size(44, 17)
        Me.GetWX.TabIndex = 11
        Me.GetWX.Text = "WX"
        Me.GetWX.UseVisualStyleBackColor = True
        '
        'Form3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(336, 398)
        Me.Controls.Add(Me.GetWX)
        Me.Controls.Add(Me.GetNOTAM)
        Me.Controls.Add(Me.Page1Only)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form3"
        Me.Text = "Australian Documents"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Page1Only As System.Windows.Forms.CheckBox
    Friend WithEvents GetNOTAM As System.Windows.Forms.CheckBox
    Friend WithEvents GetWX As System.Windows.Forms.CheckBox
End Class
