<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Info
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Lbl_Caption_Device = New System.Windows.Forms.Label()
        Me.Lbl_Caption_Serial = New System.Windows.Forms.Label()
        Me.Lbl_Caption_DOF = New System.Windows.Forms.Label()
        Me.Lbl_Caption_Det = New System.Windows.Forms.Label()
        Me.Lbl_Info_Device = New System.Windows.Forms.Label()
        Me.Lbl_Info_Serial = New System.Windows.Forms.Label()
        Me.Lbl_Info_DOF = New System.Windows.Forms.Label()
        Me.Lbl_Info_Det = New System.Windows.Forms.Label()
        Me.Btn_Close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Lbl_Caption_Device
        '
        Me.Lbl_Caption_Device.AutoSize = True
        Me.Lbl_Caption_Device.Location = New System.Drawing.Point(12, 15)
        Me.Lbl_Caption_Device.Name = "Lbl_Caption_Device"
        Me.Lbl_Caption_Device.TabIndex = 0
        Me.Lbl_Caption_Device.Text = "Device:"
        '
        'Lbl_Caption_Serial
        '
        Me.Lbl_Caption_Serial.AutoSize = True
        Me.Lbl_Caption_Serial.Location = New System.Drawing.Point(12, 40)
        Me.Lbl_Caption_Serial.Name = "Lbl_Caption_Serial"
        Me.Lbl_Caption_Serial.TabIndex = 1
        Me.Lbl_Caption_Serial.Text = "Serial number:"
        '
        'Lbl_Caption_DOF
        '
        Me.Lbl_Caption_DOF.AutoSize = True
        Me.Lbl_Caption_DOF.Location = New System.Drawing.Point(12, 65)
        Me.Lbl_Caption_DOF.Name = "Lbl_Caption_DOF"
        Me.Lbl_Caption_DOF.TabIndex = 2
        Me.Lbl_Caption_DOF.Text = "Date of manufacturing:"
        '
        'Lbl_Caption_Det
        '
        Me.Lbl_Caption_Det.AutoSize = True
        Me.Lbl_Caption_Det.Location = New System.Drawing.Point(12, 90)
        Me.Lbl_Caption_Det.Name = "Lbl_Caption_Det"
        Me.Lbl_Caption_Det.TabIndex = 3
        Me.Lbl_Caption_Det.Text = "Detector:"
        '
        'Lbl_Info_Device
        '
        Me.Lbl_Info_Device.Location = New System.Drawing.Point(150, 15)
        Me.Lbl_Info_Device.Name = "Lbl_Info_Device"
        Me.Lbl_Info_Device.Size = New System.Drawing.Size(140, 13)
        Me.Lbl_Info_Device.TabIndex = 4
        '
        'Lbl_Info_Serial
        '
        Me.Lbl_Info_Serial.AutoSize = True
        Me.Lbl_Info_Serial.Location = New System.Drawing.Point(150, 40)
        Me.Lbl_Info_Serial.Name = "Lbl_Info_Serial"
        Me.Lbl_Info_Serial.TabIndex = 5
        '
        'Lbl_Info_DOF
        '
        Me.Lbl_Info_DOF.AutoSize = True
        Me.Lbl_Info_DOF.Location = New System.Drawing.Point(150, 65)
        Me.Lbl_Info_DOF.Name = "Lbl_Info_DOF"
        Me.Lbl_Info_DOF.TabIndex = 6
        '
        'Lbl_Info_Det
        '
        Me.Lbl_Info_Det.AutoSize = True
        Me.Lbl_Info_Det.Location = New System.Drawing.Point(150, 90)
        Me.Lbl_Info_Det.Name = "Lbl_Info_Det"
        Me.Lbl_Info_Det.TabIndex = 7
        '
        'Btn_Close
        '
        Me.Btn_Close.Location = New System.Drawing.Point(100, 125)
        Me.Btn_Close.Name = "Btn_Close"
        Me.Btn_Close.Size = New System.Drawing.Size(95, 26)
        Me.Btn_Close.TabIndex = 8
        Me.Btn_Close.Text = "Close"
        Me.Btn_Close.UseVisualStyleBackColor = True
        '
        'FRM_Info
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 165)
        Me.Controls.Add(Me.Btn_Close)
        Me.Controls.Add(Me.Lbl_Info_Det)
        Me.Controls.Add(Me.Lbl_Info_DOF)
        Me.Controls.Add(Me.Lbl_Info_Serial)
        Me.Controls.Add(Me.Lbl_Info_Device)
        Me.Controls.Add(Me.Lbl_Caption_Det)
        Me.Controls.Add(Me.Lbl_Caption_DOF)
        Me.Controls.Add(Me.Lbl_Caption_Serial)
        Me.Controls.Add(Me.Lbl_Caption_Device)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Info"
        Me.Text = "OPM Info"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lbl_Caption_Device As System.Windows.Forms.Label
    Friend WithEvents Lbl_Caption_Serial As System.Windows.Forms.Label
    Friend WithEvents Lbl_Caption_DOF As System.Windows.Forms.Label
    Friend WithEvents Lbl_Caption_Det As System.Windows.Forms.Label
    Friend WithEvents Lbl_Info_Device As System.Windows.Forms.Label
    Friend WithEvents Lbl_Info_Serial As System.Windows.Forms.Label
    Friend WithEvents Lbl_Info_DOF As System.Windows.Forms.Label
    Friend WithEvents Lbl_Info_Det As System.Windows.Forms.Label
    Friend WithEvents Btn_Close As System.Windows.Forms.Button

End Class
