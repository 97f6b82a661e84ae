<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCoordSys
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
        Me.txtLatLng = New System.Windows.Forms.TextBox
        Me.txtXY = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'txtLatLng
        '
        Me.txtLatLng.Location = New System.Drawing.Point(12, 12)
        Me.txtLatLng.Name = "txtLatLng"
        Me.txtLatLng.Size = New System.Drawing.Size(223, 20)
        Me.txtLatLng.TabIndex = 0
        '
        'txtXY
        '
        Me.txtXY.Location = New System.Drawing.Point(12, 38)
        Me.txtXY.Name = "txtXY"
        Me.txtXY.Size = New System.Drawing.Size(223, 20)
        Me.txtXY.TabIndex = 1
        '
        'frmCoordSys
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(247, 76)
        Me.Controls.Add(Me.txtXY)
        Me.Controls.Add(Me.txtLatLng)
        Me.Name = "frmCoordSys"
        Me.Text = "frmCoordSys"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLatLng As System.Windows.Forms.TextBox
    Friend WithEvents txtXY As System.Windows.Forms.TextBox
End Class
