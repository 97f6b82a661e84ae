<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.lblStatus = New System.Windows.Forms.Label
        Me.MapView = New Trimble.TPS.Windows.MapView
        Me.chkExpert = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.lnkSave = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(3, 638)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(689, 19)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "Status2"
        '
        'MapView
        '
        Me.MapView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MapView.Location = New System.Drawing.Point(6, 3)
        Me.MapView.Name = "MapView"
        Me.MapView.Size = New System.Drawing.Size(775, 632)
        Me.MapView.TabIndex = 5
        '
        'chkExpert
        '
        Me.chkExpert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExpert.AutoSize = True
        Me.chkExpert.Location = New System.Drawing.Point(608, 637)
        Me.chkExpert.Name = "chkExpert"
        Me.chkExpert.Size = New System.Drawing.Size(56, 17)
        Me.chkExpert.TabIndex = 6
        Me.chkExpert.Text = "Expert"
        Me.chkExpert.UseVisualStyleBackColor = True
        Me.chkExpert.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(544, 637)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(37, 19)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'lnkSave
        '
        Me.lnkSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkSave.AutoSize = True
        Me.lnkSave.Location = New System.Drawing.Point(698, 638)
        Me.lnkSave.Name = "lnkSave"
        Me.lnkSave.Size = New System.Drawing.Size(75, 13)
        Me.lnkSave.TabIndex = 8
        Me.lnkSave.TabStop = True
        Me.lnkSave.Text = "Save Demand"
        Me.lnkSave.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(785, 657)
        Me.Controls.Add(Me.lnkSave)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.chkExpert)
        Me.Controls.Add(Me.MapView)
        Me.Controls.Add(Me.lblStatus)
        Me.Name = "Form1"
        Me.Text = "Quick Viewer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents MapView As Trimble.TPS.Windows.MapView
    Friend WithEvents chkExpert As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lnkSave As System.Windows.Forms.LinkLabel

End Class
