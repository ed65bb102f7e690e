<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSetupEthernet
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lbIPnuovo = New System.Windows.Forms.Label()
        Me.txtIPnuovo = New System.Windows.Forms.TextBox()
        Me.lbIPoriginale = New System.Windows.Forms.Label()
        Me.txtIPoriginale = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtMaskNuova = New System.Windows.Forms.TextBox()
        Me.lbMaskNuova = New System.Windows.Forms.Label()
        Me.txtGatewayNuovo = New System.Windows.Forms.TextBox()
        Me.lbGatewayNuovo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(167, 153)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.TabIndex = 19
        Me.cmdCancel.Text = "Annulla"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(71, 153)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(90, 25)
        Me.cmdOK.TabIndex = 18
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lbIPnuovo
        '
        Me.lbIPnuovo.AutoSize = True
        Me.lbIPnuovo.Location = New System.Drawing.Point(12, 55)
        Me.lbIPnuovo.Name = "lbIPnuovo"
        Me.lbIPnuovo.Size = New System.Drawing.Size(60, 13)
        Me.lbIPnuovo.TabIndex = 20
        Me.lbIPnuovo.Text = "&IP address:"
        '
        'txtIPnuovo
        '
        Me.txtIPnuovo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIPnuovo.Location = New System.Drawing.Point(187, 52)
        Me.txtIPnuovo.Name = "txtIPnuovo"
        Me.txtIPnuovo.Size = New System.Drawing.Size(129, 20)
        Me.txtIPnuovo.TabIndex = 21
        '
        'lbIPoriginale
        '
        Me.lbIPoriginale.AutoSize = True
        Me.lbIPoriginale.Location = New System.Drawing.Point(12, 15)
        Me.lbIPoriginale.Name = "lbIPoriginale"
        Me.lbIPoriginale.Size = New System.Drawing.Size(104, 13)
        Me.lbIPoriginale.TabIndex = 22
        Me.lbIPoriginale.Text = "Previous IP address:"
        '
        'txtIPoriginale
        '
        Me.txtIPoriginale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIPoriginale.Enabled = False
        Me.txtIPoriginale.Location = New System.Drawing.Point(187, 12)
        Me.txtIPoriginale.Name = "txtIPoriginale"
        Me.txtIPoriginale.Size = New System.Drawing.Size(129, 20)
        Me.txtIPoriginale.TabIndex = 23
        '
        'Timer1
        '
        '
        'txtMaskNuova
        '
        Me.txtMaskNuova.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaskNuova.Location = New System.Drawing.Point(187, 78)
        Me.txtMaskNuova.Name = "txtMaskNuova"
        Me.txtMaskNuova.Size = New System.Drawing.Size(129, 20)
        Me.txtMaskNuova.TabIndex = 25
        '
        'lbMaskNuova
        '
        Me.lbMaskNuova.AutoSize = True
        Me.lbMaskNuova.Location = New System.Drawing.Point(12, 81)
        Me.lbMaskNuova.Name = "lbMaskNuova"
        Me.lbMaskNuova.Size = New System.Drawing.Size(72, 13)
        Me.lbMaskNuova.TabIndex = 24
        Me.lbMaskNuova.Text = "&Subnet mask:"
        '
        'txtGatewayNuovo
        '
        Me.txtGatewayNuovo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGatewayNuovo.Location = New System.Drawing.Point(187, 104)
        Me.txtGatewayNuovo.Name = "txtGatewayNuovo"
        Me.txtGatewayNuovo.Size = New System.Drawing.Size(129, 20)
        Me.txtGatewayNuovo.TabIndex = 27
        '
        'lbGatewayNuovo
        '
        Me.lbGatewayNuovo.AutoSize = True
        Me.lbGatewayNuovo.Location = New System.Drawing.Point(12, 107)
        Me.lbGatewayNuovo.Name = "lbGatewayNuovo"
        Me.lbGatewayNuovo.Size = New System.Drawing.Size(92, 13)
        Me.lbGatewayNuovo.TabIndex = 26
        Me.lbGatewayNuovo.Text = "&Gateway address:"
        '
        'FSetupEthernet
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(328, 190)
        Me.Controls.Add(Me.txtGatewayNuovo)
        Me.Controls.Add(Me.lbGatewayNuovo)
        Me.Controls.Add(Me.txtMaskNuova)
        Me.Controls.Add(Me.lbMaskNuova)
        Me.Controls.Add(Me.txtIPoriginale)
        Me.Controls.Add(Me.lbIPoriginale)
        Me.Controls.Add(Me.txtIPnuovo)
        Me.Controls.Add(Me.lbIPnuovo)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSetupEthernet"
        Me.Text = "Setup Ethernet port"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lbIPnuovo As System.Windows.Forms.Label
    Friend WithEvents txtIPnuovo As System.Windows.Forms.TextBox
    Friend WithEvents lbIPoriginale As System.Windows.Forms.Label
    Friend WithEvents txtIPoriginale As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtMaskNuova As System.Windows.Forms.TextBox
    Friend WithEvents lbMaskNuova As System.Windows.Forms.Label
    Friend WithEvents txtGatewayNuovo As System.Windows.Forms.TextBox
    Friend WithEvents lbGatewayNuovo As System.Windows.Forms.Label
End Class
