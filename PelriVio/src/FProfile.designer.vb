<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FProfile
#Region "Dispose"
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
#End Region
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FProfile))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.MainSetting = New System.Windows.Forms.TabPage()
        Me.txtIndirizzo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNome = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MeasuresSetup = New System.Windows.Forms.TabPage()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnModifyMisura = New System.Windows.Forms.Button()
        Me.btnDeleteMisura = New System.Windows.Forms.Button()
        Me.btnAddMisura = New System.Windows.Forms.Button()
        Me.lstMisure = New System.Windows.Forms.ListView()
        Me.Messages = New System.Windows.Forms.TabPage()
        Me.opMessages = New System.Windows.Forms.CheckBox()
        Me.lstInputLoad = New System.Windows.Forms.ComboBox()
        Me.lstInputClock = New System.Windows.Forms.ComboBox()
        Me.lstInputData = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.MainSetting.SuspendLayout()
        Me.MeasuresSetup.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Messages.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.MainSetting)
        Me.TabControl1.Controls.Add(Me.MeasuresSetup)
        Me.TabControl1.Controls.Add(Me.Messages)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(439, 222)
        Me.TabControl1.TabIndex = 0
        '
        'MainSetting
        '
        Me.MainSetting.Controls.Add(Me.txtIndirizzo)
        Me.MainSetting.Controls.Add(Me.Label2)
        Me.MainSetting.Controls.Add(Me.txtNome)
        Me.MainSetting.Controls.Add(Me.Label1)
        Me.MainSetting.Location = New System.Drawing.Point(4, 22)
        Me.MainSetting.Name = "MainSetting"
        Me.MainSetting.Padding = New System.Windows.Forms.Padding(3)
        Me.MainSetting.Size = New System.Drawing.Size(431, 196)
        Me.MainSetting.TabIndex = 0
        Me.MainSetting.Text = "Main Settings"
        Me.MainSetting.UseVisualStyleBackColor = True
        '
        'txtIndirizzo
        '
        Me.txtIndirizzo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIndirizzo.Location = New System.Drawing.Point(380, 54)
        Me.txtIndirizzo.MaxLength = 3
        Me.txtIndirizzo.Name = "txtIndirizzo"
        Me.txtIndirizzo.Size = New System.Drawing.Size(45, 20)
        Me.txtIndirizzo.TabIndex = 3
        Me.txtIndirizzo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(356, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Address of TRO AUTOATION used in RS232/RS485 serial comunication:"
        '
        'txtNome
        '
        Me.txtNome.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNome.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.HistoryList
        Me.txtNome.Location = New System.Drawing.Point(258, 15)
        Me.txtNome.MaxLength = 30
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Size = New System.Drawing.Size(167, 20)
        Me.txtNome.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Name of TRO AUTOMATION:"
        '
        'MeasuresSetup
        '
        Me.MeasuresSetup.Controls.Add(Me.PictureBox1)
        Me.MeasuresSetup.Controls.Add(Me.Label7)
        Me.MeasuresSetup.Controls.Add(Me.btnModifyMisura)
        Me.MeasuresSetup.Controls.Add(Me.btnDeleteMisura)
        Me.MeasuresSetup.Controls.Add(Me.btnAddMisura)
        Me.MeasuresSetup.Controls.Add(Me.lstMisure)
        Me.MeasuresSetup.Location = New System.Drawing.Point(4, 22)
        Me.MeasuresSetup.Name = "MeasuresSetup"
        Me.MeasuresSetup.Padding = New System.Windows.Forms.Padding(3)
        Me.MeasuresSetup.Size = New System.Drawing.Size(431, 196)
        Me.MeasuresSetup.TabIndex = 1
        Me.MeasuresSetup.Text = "Measures Settings"
        Me.MeasuresSetup.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(37, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(352, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "TRO AUTOMATION is able to execute six measurement at the same time"
        '
        'btnModifyMisura
        '
        Me.btnModifyMisura.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModifyMisura.Image = CType(resources.GetObject("btnModifyMisura.Image"), System.Drawing.Image)
        Me.btnModifyMisura.Location = New System.Drawing.Point(364, 160)
        Me.btnModifyMisura.Name = "btnModifyMisura"
        Me.btnModifyMisura.Size = New System.Drawing.Size(28, 28)
        Me.btnModifyMisura.TabIndex = 3
        Me.btnModifyMisura.UseVisualStyleBackColor = True
        '
        'btnDeleteMisura
        '
        Me.btnDeleteMisura.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteMisura.Image = CType(resources.GetObject("btnDeleteMisura.Image"), System.Drawing.Image)
        Me.btnDeleteMisura.Location = New System.Drawing.Point(398, 160)
        Me.btnDeleteMisura.Name = "btnDeleteMisura"
        Me.btnDeleteMisura.Size = New System.Drawing.Size(28, 28)
        Me.btnDeleteMisura.TabIndex = 2
        Me.btnDeleteMisura.UseVisualStyleBackColor = True
        '
        'btnAddMisura
        '
        Me.btnAddMisura.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddMisura.Image = CType(resources.GetObject("btnAddMisura.Image"), System.Drawing.Image)
        Me.btnAddMisura.Location = New System.Drawing.Point(330, 160)
        Me.btnAddMisura.Name = "btnAddMisura"
        Me.btnAddMisura.Size = New System.Drawing.Size(28, 28)
        Me.btnAddMisura.TabIndex = 1
        Me.btnAddMisura.UseVisualStyleBackColor = True
        '
        'lstMisure
        '
        Me.lstMisure.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMisure.Location = New System.Drawing.Point(6, 36)
        Me.lstMisure.Name = "lstMisure"
        Me.lstMisure.Size = New System.Drawing.Size(419, 118)
        Me.lstMisure.TabIndex = 0
        Me.lstMisure.UseCompatibleStateImageBehavior = False
        Me.lstMisure.View = System.Windows.Forms.View.Details
        '
        'Messages
        '
        Me.Messages.Controls.Add(Me.opMessages)
        Me.Messages.Controls.Add(Me.lstInputLoad)
        Me.Messages.Controls.Add(Me.lstInputClock)
        Me.Messages.Controls.Add(Me.lstInputData)
        Me.Messages.Controls.Add(Me.Label6)
        Me.Messages.Controls.Add(Me.Label5)
        Me.Messages.Controls.Add(Me.Label4)
        Me.Messages.Controls.Add(Me.Label3)
        Me.Messages.Location = New System.Drawing.Point(4, 22)
        Me.Messages.Name = "Messages"
        Me.Messages.Padding = New System.Windows.Forms.Padding(3)
        Me.Messages.Size = New System.Drawing.Size(431, 196)
        Me.Messages.TabIndex = 2
        Me.Messages.Text = "WinScope Messages"
        Me.Messages.UseVisualStyleBackColor = True
        '
        'opMessages
        '
        Me.opMessages.AutoSize = True
        Me.opMessages.Location = New System.Drawing.Point(9, 38)
        Me.opMessages.Name = "opMessages"
        Me.opMessages.Size = New System.Drawing.Size(285, 17)
        Me.opMessages.TabIndex = 8
        Me.opMessages.Text = "&Use window in WinScope to show diagnosis messages"
        Me.opMessages.UseVisualStyleBackColor = True
        '
        'lstInputLoad
        '
        Me.lstInputLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstInputLoad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstInputLoad.FormattingEnabled = True
        Me.lstInputLoad.Items.AddRange(New Object() {"None", "Output 0", "Output 1", "Output 2", "Output 3", "Output 4", "Output 5", "Output 6", "Output 7"})
        Me.lstInputLoad.Location = New System.Drawing.Point(325, 119)
        Me.lstInputLoad.Name = "lstInputLoad"
        Me.lstInputLoad.Size = New System.Drawing.Size(100, 21)
        Me.lstInputLoad.TabIndex = 7
        '
        'lstInputClock
        '
        Me.lstInputClock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstInputClock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstInputClock.FormattingEnabled = True
        Me.lstInputClock.Items.AddRange(New Object() {"None", "Input 0", "Input 1", "Input 2", "Input 3", "Input 4", "Input 5", "Input 6", "Input 7"})
        Me.lstInputClock.Location = New System.Drawing.Point(325, 65)
        Me.lstInputClock.Name = "lstInputClock"
        Me.lstInputClock.Size = New System.Drawing.Size(100, 21)
        Me.lstInputClock.TabIndex = 6
        '
        'lstInputData
        '
        Me.lstInputData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstInputData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstInputData.FormattingEnabled = True
        Me.lstInputData.Items.AddRange(New Object() {"None", "Input 0", "Input 1", "Input 2", "Input 3", "Input 4", "Input 5", "Input 6", "Input 7"})
        Me.lstInputData.Location = New System.Drawing.Point(325, 92)
        Me.lstInputData.Name = "lstInputData"
        Me.lstInputData.Size = New System.Drawing.Size(100, 21)
        Me.lstInputData.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 122)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(140, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Input number for load signal:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 95)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(141, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Input number for data signal:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(146, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Input number for &clock signal:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(351, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "This setup allow you to communicate with PLC that don't have serial port."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(361, 245)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Annulla"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(265, 245)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(90, 25)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'FProfile
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(463, 282)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FProfile"
        Me.Text = "TRO AUTOMATION profile"
        Me.TabControl1.ResumeLayout(False)
        Me.MainSetting.ResumeLayout(False)
        Me.MainSetting.PerformLayout()
        Me.MeasuresSetup.ResumeLayout(False)
        Me.MeasuresSetup.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Messages.ResumeLayout(False)
        Me.Messages.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents MainSetting As System.Windows.Forms.TabPage
    Friend WithEvents MeasuresSetup As System.Windows.Forms.TabPage
    Friend WithEvents Messages As System.Windows.Forms.TabPage
    Friend WithEvents txtNome As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIndirizzo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents btnModifyMisura As System.Windows.Forms.Button
    Friend WithEvents btnDeleteMisura As System.Windows.Forms.Button
    Friend WithEvents btnAddMisura As System.Windows.Forms.Button
    Friend WithEvents lstMisure As System.Windows.Forms.ListView
    Friend WithEvents lstInputData As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstInputLoad As System.Windows.Forms.ComboBox
    Friend WithEvents lstInputClock As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents opMessages As System.Windows.Forms.CheckBox
End Class
