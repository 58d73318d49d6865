<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalteLin
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.VbaControl1 = New VBAControl()
        Me.SuspendLayout()
        '
        'VbaControl1
        '
        Me.VbaControl1.BackColor = System.Drawing.Color.Transparent
        Me.VbaControl1.Location = New System.Drawing.Point(0, -4)
        Me.VbaControl1.Name = "VbaControl1"
        Me.VbaControl1.Size = New System.Drawing.Size(198, 164)
        Me.VbaControl1.TabIndex = 0
        '
        'CalteLin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.VbaControl1)
        Me.Name = "CalteLin"
        Me.Size = New System.Drawing.Size(198, 178)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents VbaControl1 As VBAControl
End Class
