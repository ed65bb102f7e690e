<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PortStatus
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.stsInput00 = New System.Windows.Forms.Label()
        Me.nameInput00 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'stsInput00
        '
        Me.stsInput00.BackColor = System.Drawing.Color.Honeydew
        Me.stsInput00.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.stsInput00.Location = New System.Drawing.Point(3, 0)
        Me.stsInput00.Name = "stsInput00"
        Me.stsInput00.Size = New System.Drawing.Size(15, 15)
        Me.stsInput00.TabIndex = 4
        '
        'nameInput00
        '
        Me.nameInput00.AutoSize = True
        Me.nameInput00.Location = New System.Drawing.Point(24, 2)
        Me.nameInput00.Name = "nameInput00"
        Me.nameInput00.Size = New System.Drawing.Size(46, 13)
        Me.nameInput00.TabIndex = 3
        Me.nameInput00.Text = "Input 00"
        '
        'PortStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.stsInput00)
        Me.Controls.Add(Me.nameInput00)
        Me.Name = "PortStatus"
        Me.Size = New System.Drawing.Size(103, 18)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents stsInput00 As Label
    Friend WithEvents nameInput00 As Label
End Class
