<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FDiagnosi
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FDiagnosi))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Info = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblMisure = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblVersioneADC = New System.Windows.Forms.Label()
        Me.lblVersioneEnco = New System.Windows.Forms.Label()
        Me.lblVersioneCPU = New System.Windows.Forms.Label()
        Me.lblProtocollo = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.InOut = New System.Windows.Forms.TabPage()
        Me.stsInput00 = New System.Windows.Forms.Label()
        Me.nameInput00 = New System.Windows.Forms.Label()
        Me.InputAnalog1 = New System.Windows.Forms.TabPage()
        Me.InputAnalog2 = New System.Windows.Forms.TabPage()
        Me.InputAnalog3 = New System.Windows.Forms.TabPage()
        Me.InputAnalog4 = New System.Windows.Forms.TabPage()
        Me.Encoder1 = New System.Windows.Forms.TabPage()
        Me.Encoder2 = New System.Windows.Forms.TabPage()
        Me.Comm = New System.Windows.Forms.TabPage()
        Me.cmdCLOSE = New System.Windows.Forms.Button()
        Me.cmdWRITE = New System.Windows.Forms.Button()
        Me.picUnusedSignal = New System.Windows.Forms.PictureBox()
        Me.lblUnusedSignal = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CalibrateTrans2 = New PelriVio.CalibrateTrans()
        Me.CalibrateTrans1 = New PelriVio.CalibrateTrans()
        Me.CalibrateTrans3 = New PelriVio.CalibrateTrans()
        Me.CalibrateTrans4 = New PelriVio.CalibrateTrans()
        Me.CalibrateTrans5 = New PelriVio.CalibrateTrans()
        Me.CalibrateTrans6 = New PelriVio.CalibrateTrans()
        Me.TabControl1.SuspendLayout()
        Me.Info.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.InOut.SuspendLayout()
        Me.InputAnalog1.SuspendLayout()
        Me.InputAnalog2.SuspendLayout()
        Me.InputAnalog3.SuspendLayout()
        Me.InputAnalog4.SuspendLayout()
        Me.Encoder1.SuspendLayout()
        Me.Encoder2.SuspendLayout()
        CType(Me.picUnusedSignal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.Info)
        Me.TabControl1.Controls.Add(Me.InOut)
        Me.TabControl1.Controls.Add(Me.InputAnalog1)
        Me.TabControl1.Controls.Add(Me.InputAnalog2)
        Me.TabControl1.Controls.Add(Me.InputAnalog3)
        Me.TabControl1.Controls.Add(Me.InputAnalog4)
        Me.TabControl1.Controls.Add(Me.Encoder1)
        Me.TabControl1.Controls.Add(Me.Encoder2)
        Me.TabControl1.Controls.Add(Me.Comm)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(549, 216)
        Me.TabControl1.TabIndex = 0
        '
        'Info
        '
        Me.Info.Controls.Add(Me.GroupBox2)
        Me.Info.Controls.Add(Me.GroupBox1)
        Me.Info.Location = New System.Drawing.Point(4, 22)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(3)
        Me.Info.Size = New System.Drawing.Size(541, 190)
        Me.Info.TabIndex = 0
        Me.Info.Text = "Info"
        Me.Info.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblMisure)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox2.Location = New System.Drawing.Point(235, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(303, 184)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Measures"
        '
        'lblMisure
        '
        Me.lblMisure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMisure.Location = New System.Drawing.Point(3, 16)
        Me.lblMisure.Name = "lblMisure"
        Me.lblMisure.Size = New System.Drawing.Size(297, 165)
        Me.lblMisure.TabIndex = 0
        Me.lblMisure.Text = "Label12"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblVersioneADC)
        Me.GroupBox1.Controls.Add(Me.lblVersioneEnco)
        Me.GroupBox1.Controls.Add(Me.lblVersioneCPU)
        Me.GroupBox1.Controls.Add(Me.lblProtocollo)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 184)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Firmware"
        '
        'lblVersioneADC
        '
        Me.lblVersioneADC.AutoSize = True
        Me.lblVersioneADC.Location = New System.Drawing.Point(199, 119)
        Me.lblVersioneADC.Name = "lblVersioneADC"
        Me.lblVersioneADC.Size = New System.Drawing.Size(45, 13)
        Me.lblVersioneADC.TabIndex = 7
        Me.lblVersioneADC.Text = "Label12"
        '
        'lblVersioneEnco
        '
        Me.lblVersioneEnco.AutoSize = True
        Me.lblVersioneEnco.Location = New System.Drawing.Point(199, 93)
        Me.lblVersioneEnco.Name = "lblVersioneEnco"
        Me.lblVersioneEnco.Size = New System.Drawing.Size(45, 13)
        Me.lblVersioneEnco.TabIndex = 6
        Me.lblVersioneEnco.Text = "Label12"
        '
        'lblVersioneCPU
        '
        Me.lblVersioneCPU.AutoSize = True
        Me.lblVersioneCPU.Location = New System.Drawing.Point(199, 67)
        Me.lblVersioneCPU.Name = "lblVersioneCPU"
        Me.lblVersioneCPU.Size = New System.Drawing.Size(45, 13)
        Me.lblVersioneCPU.TabIndex = 5
        Me.lblVersioneCPU.Text = "Label13"
        '
        'lblProtocollo
        '
        Me.lblProtocollo.AutoSize = True
        Me.lblProtocollo.Location = New System.Drawing.Point(199, 25)
        Me.lblProtocollo.Name = "lblProtocollo"
        Me.lblProtocollo.Size = New System.Drawing.Size(45, 13)
        Me.lblProtocollo.TabIndex = 4
        Me.lblProtocollo.Text = "Label12"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 119)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(170, 13)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Analog to digital converter version:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 93)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(131, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Encoder interface version:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 67)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(111, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "CPU firmware version:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 25)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(103, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Type of instrumento:"
        '
        'InOut
        '
        Me.InOut.Controls.Add(Me.stsInput00)
        Me.InOut.Controls.Add(Me.nameInput00)
        Me.InOut.Location = New System.Drawing.Point(4, 22)
        Me.InOut.Name = "InOut"
        Me.InOut.Padding = New System.Windows.Forms.Padding(3)
        Me.InOut.Size = New System.Drawing.Size(541, 173)
        Me.InOut.TabIndex = 1
        Me.InOut.Text = "In/Out"
        Me.InOut.UseVisualStyleBackColor = True
        '
        'stsInput00
        '
        Me.stsInput00.BackColor = System.Drawing.Color.Honeydew
        Me.stsInput00.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.stsInput00.Location = New System.Drawing.Point(35, 37)
        Me.stsInput00.Name = "stsInput00"
        Me.stsInput00.Size = New System.Drawing.Size(15, 15)
        Me.stsInput00.TabIndex = 2
        '
        'nameInput00
        '
        Me.nameInput00.AutoSize = True
        Me.nameInput00.Location = New System.Drawing.Point(56, 39)
        Me.nameInput00.Name = "nameInput00"
        Me.nameInput00.Size = New System.Drawing.Size(46, 13)
        Me.nameInput00.TabIndex = 0
        Me.nameInput00.Text = "Input 00"
        '
        'InputAnalog1
        '
        Me.InputAnalog1.Controls.Add(Me.CalibrateTrans2)
        Me.InputAnalog1.Location = New System.Drawing.Point(4, 22)
        Me.InputAnalog1.Name = "InputAnalog1"
        Me.InputAnalog1.Padding = New System.Windows.Forms.Padding(3)
        Me.InputAnalog1.Size = New System.Drawing.Size(541, 173)
        Me.InputAnalog1.TabIndex = 2
        Me.InputAnalog1.Text = "2mV/V #1"
        Me.InputAnalog1.UseVisualStyleBackColor = True
        '
        'InputAnalog2
        '
        Me.InputAnalog2.Controls.Add(Me.CalibrateTrans1)
        Me.InputAnalog2.Location = New System.Drawing.Point(4, 22)
        Me.InputAnalog2.Name = "InputAnalog2"
        Me.InputAnalog2.Size = New System.Drawing.Size(541, 173)
        Me.InputAnalog2.TabIndex = 5
        Me.InputAnalog2.Text = "2mV/V #2"
        Me.InputAnalog2.UseVisualStyleBackColor = True
        '
        'InputAnalog3
        '
        Me.InputAnalog3.Controls.Add(Me.CalibrateTrans3)
        Me.InputAnalog3.Location = New System.Drawing.Point(4, 22)
        Me.InputAnalog3.Name = "InputAnalog3"
        Me.InputAnalog3.Size = New System.Drawing.Size(541, 173)
        Me.InputAnalog3.TabIndex = 4
        Me.InputAnalog3.Text = "0-10V #1"
        Me.InputAnalog3.UseVisualStyleBackColor = True
        '
        'InputAnalog4
        '
        Me.InputAnalog4.Controls.Add(Me.CalibrateTrans4)
        Me.InputAnalog4.Location = New System.Drawing.Point(4, 22)
        Me.InputAnalog4.Name = "InputAnalog4"
        Me.InputAnalog4.Size = New System.Drawing.Size(541, 173)
        Me.InputAnalog4.TabIndex = 7
        Me.InputAnalog4.Text = "0-10V #2"
        Me.InputAnalog4.UseVisualStyleBackColor = True
        '
        'Encoder1
        '
        Me.Encoder1.Controls.Add(Me.CalibrateTrans5)
        Me.Encoder1.Location = New System.Drawing.Point(4, 22)
        Me.Encoder1.Name = "Encoder1"
        Me.Encoder1.Size = New System.Drawing.Size(541, 173)
        Me.Encoder1.TabIndex = 3
        Me.Encoder1.Text = "Encoder #1"
        Me.Encoder1.UseVisualStyleBackColor = True
        '
        'Encoder2
        '
        Me.Encoder2.Controls.Add(Me.CalibrateTrans6)
        Me.Encoder2.Location = New System.Drawing.Point(4, 22)
        Me.Encoder2.Name = "Encoder2"
        Me.Encoder2.Size = New System.Drawing.Size(541, 173)
        Me.Encoder2.TabIndex = 6
        Me.Encoder2.Text = "Encoder #2"
        Me.Encoder2.UseVisualStyleBackColor = True
        '
        'Comm
        '
        Me.Comm.Location = New System.Drawing.Point(4, 22)
        Me.Comm.Name = "Comm"
        Me.Comm.Size = New System.Drawing.Size(541, 173)
        Me.Comm.TabIndex = 8
        Me.Comm.Text = "Serial comm"
        Me.Comm.UseVisualStyleBackColor = True
        '
        'cmdCLOSE
        '
        Me.cmdCLOSE.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCLOSE.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCLOSE.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCLOSE.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCLOSE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCLOSE.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCLOSE.Location = New System.Drawing.Point(471, 234)
        Me.cmdCLOSE.Name = "cmdCLOSE"
        Me.cmdCLOSE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCLOSE.Size = New System.Drawing.Size(90, 25)
        Me.cmdCLOSE.TabIndex = 19
        Me.cmdCLOSE.Text = "Close"
        Me.cmdCLOSE.UseVisualStyleBackColor = False
        '
        'cmdWRITE
        '
        Me.cmdWRITE.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdWRITE.BackColor = System.Drawing.SystemColors.Control
        Me.cmdWRITE.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdWRITE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdWRITE.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdWRITE.Location = New System.Drawing.Point(313, 234)
        Me.cmdWRITE.Name = "cmdWRITE"
        Me.cmdWRITE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdWRITE.Size = New System.Drawing.Size(152, 25)
        Me.cmdWRITE.TabIndex = 18
        Me.cmdWRITE.Text = "Write calibration values"
        Me.cmdWRITE.UseVisualStyleBackColor = False
        '
        'picUnusedSignal
        '
        Me.picUnusedSignal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picUnusedSignal.Image = CType(resources.GetObject("picUnusedSignal.Image"), System.Drawing.Image)
        Me.picUnusedSignal.InitialImage = CType(resources.GetObject("picUnusedSignal.InitialImage"), System.Drawing.Image)
        Me.picUnusedSignal.Location = New System.Drawing.Point(12, 234)
        Me.picUnusedSignal.Name = "picUnusedSignal"
        Me.picUnusedSignal.Size = New System.Drawing.Size(24, 24)
        Me.picUnusedSignal.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picUnusedSignal.TabIndex = 22
        Me.picUnusedSignal.TabStop = False
        '
        'lblUnusedSignal
        '
        Me.lblUnusedSignal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblUnusedSignal.AutoSize = True
        Me.lblUnusedSignal.Location = New System.Drawing.Point(43, 239)
        Me.lblUnusedSignal.Name = "lblUnusedSignal"
        Me.lblUnusedSignal.Size = New System.Drawing.Size(263, 13)
        Me.lblUnusedSignal.TabIndex = 21
        Me.lblUnusedSignal.Text = "This input is not used and disabled in instrument profile"
        '
        'Timer1
        '
        '
        'CalibrateTrans2
        '
        Me.CalibrateTrans2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalibrateTrans2.Location = New System.Drawing.Point(3, 3)
        Me.CalibrateTrans2.Name = "CalibrateTrans2"
        Me.CalibrateTrans2.Size = New System.Drawing.Size(535, 167)
        Me.CalibrateTrans2.TabIndex = 1
        '
        'CalibrateTrans1
        '
        Me.CalibrateTrans1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalibrateTrans1.Location = New System.Drawing.Point(3, 3)
        Me.CalibrateTrans1.Name = "CalibrateTrans1"
        Me.CalibrateTrans1.Size = New System.Drawing.Size(535, 167)
        Me.CalibrateTrans1.TabIndex = 0
        '
        'CalibrateTrans3
        '
        Me.CalibrateTrans3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalibrateTrans3.Location = New System.Drawing.Point(3, 3)
        Me.CalibrateTrans3.Name = "CalibrateTrans3"
        Me.CalibrateTrans3.Size = New System.Drawing.Size(535, 167)
        Me.CalibrateTrans3.TabIndex = 1
        '
        'CalibrateTrans4
        '
        Me.CalibrateTrans4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalibrateTrans4.Location = New System.Drawing.Point(3, 3)
        Me.CalibrateTrans4.Name = "CalibrateTrans4"
        Me.CalibrateTrans4.Size = New System.Drawing.Size(535, 167)
        Me.CalibrateTrans4.TabIndex = 1
        '
        'CalibrateTrans5
        '
        Me.CalibrateTrans5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalibrateTrans5.Location = New System.Drawing.Point(3, 3)
        Me.CalibrateTrans5.Name = "CalibrateTrans5"
        Me.CalibrateTrans5.Size = New System.Drawing.Size(535, 167)
        Me.CalibrateTrans5.TabIndex = 1
        '
        'CalibrateTrans6
        '
        Me.CalibrateTrans6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalibrateTrans6.Location = New System.Drawing.Point(3, 3)
        Me.CalibrateTrans6.Name = "CalibrateTrans6"
        Me.CalibrateTrans6.Size = New System.Drawing.Size(535, 167)
        Me.CalibrateTrans6.TabIndex = 1
        '
        'FDiagnosi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(573, 271)
        Me.Controls.Add(Me.picUnusedSignal)
        Me.Controls.Add(Me.lblUnusedSignal)
        Me.Controls.Add(Me.cmdCLOSE)
        Me.Controls.Add(Me.cmdWRITE)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FDiagnosi"
        Me.Text = "FDiagnosi"
        Me.TabControl1.ResumeLayout(False)
        Me.Info.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.InOut.ResumeLayout(False)
        Me.InOut.PerformLayout()
        Me.InputAnalog1.ResumeLayout(False)
        Me.InputAnalog2.ResumeLayout(False)
        Me.InputAnalog3.ResumeLayout(False)
        Me.InputAnalog4.ResumeLayout(False)
        Me.Encoder1.ResumeLayout(False)
        Me.Encoder2.ResumeLayout(False)
        CType(Me.picUnusedSignal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents Info As TabPage
    Friend WithEvents InOut As TabPage
    Public WithEvents cmdCLOSE As Button
    Public WithEvents cmdWRITE As Button
    Friend WithEvents InputAnalog1 As TabPage
    Friend WithEvents Encoder1 As TabPage
    Friend WithEvents InputAnalog3 As TabPage
    Friend WithEvents InputAnalog2 As TabPage
    Friend WithEvents Encoder2 As TabPage
    Friend WithEvents InputAnalog4 As TabPage
    Friend WithEvents Comm As TabPage
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents picUnusedSignal As PictureBox
    Friend WithEvents lblUnusedSignal As Label
    Friend WithEvents Timer1 As Timer
    Friend WithEvents lblProtocollo As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents lblVersioneCPU As Label
    Friend WithEvents lblVersioneEnco As Label
    Friend WithEvents lblVersioneADC As Label
    Friend WithEvents lblMisure As Label
    Friend WithEvents stsInput00 As Label
    Friend WithEvents nameInput00 As Label
    Friend WithEvents CalibrateTrans1 As CalibrateTrans
    Friend WithEvents CalibrateTrans2 As CalibrateTrans
    Friend WithEvents CalibrateTrans3 As CalibrateTrans
    Friend WithEvents CalibrateTrans4 As CalibrateTrans
    Friend WithEvents CalibrateTrans5 As CalibrateTrans
    Friend WithEvents CalibrateTrans6 As CalibrateTrans
End Class
