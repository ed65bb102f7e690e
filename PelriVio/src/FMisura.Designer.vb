<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMisura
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMisura))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Signals = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnModifySignal = New System.Windows.Forms.Button()
        Me.btnDeleteSignal = New System.Windows.Forms.Button()
        Me.btnAddSignal = New System.Windows.Forms.Button()
        Me.lstSegnali = New System.Windows.Forms.ListView()
        Me.Transducer2 = New System.Windows.Forms.TabPage()
        Me.Transducer1 = New System.Windows.Forms.TabPage()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.opAutoOffset = New System.Windows.Forms.CheckBox()
        Me.txtAbsMaxValue = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lbAbsMaxValue = New System.Windows.Forms.Label()
        Me.lstTrasduttore1 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MainSetting = New System.Windows.Forms.TabPage()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.opNoStartStops = New System.Windows.Forms.CheckBox()
        Me.lstTipoMisura = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNomeMisura = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Memories = New System.Windows.Forms.TabPage()
        Me.opStartTriggera = New System.Windows.Forms.CheckBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.opSelectJobs = New System.Windows.Forms.RadioButton()
        Me.opSelectPhases = New System.Windows.Forms.RadioButton()
        Me.opNoOpSelect = New System.Windows.Forms.RadioButton()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Signals.SuspendLayout()
        Me.Transducer1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSetting.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.Memories.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(396, 280)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.TabIndex = 17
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
        Me.cmdOK.Location = New System.Drawing.Point(300, 280)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(90, 25)
        Me.cmdOK.TabIndex = 16
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'Signals
        '
        Me.Signals.Controls.Add(Me.PictureBox2)
        Me.Signals.Controls.Add(Me.Label3)
        Me.Signals.Controls.Add(Me.btnModifySignal)
        Me.Signals.Controls.Add(Me.btnDeleteSignal)
        Me.Signals.Controls.Add(Me.btnAddSignal)
        Me.Signals.Controls.Add(Me.lstSegnali)
        Me.Signals.Location = New System.Drawing.Point(4, 22)
        Me.Signals.Name = "Signals"
        Me.Signals.Padding = New System.Windows.Forms.Padding(3)
        Me.Signals.Size = New System.Drawing.Size(466, 235)
        Me.Signals.TabIndex = 5
        Me.Signals.Text = "Signals"
        Me.Signals.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(28, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(148, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Assign input and output signal"
        '
        'btnModifySignal
        '
        Me.btnModifySignal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModifySignal.Image = CType(resources.GetObject("btnModifySignal.Image"), System.Drawing.Image)
        Me.btnModifySignal.Location = New System.Drawing.Point(393, 197)
        Me.btnModifySignal.Name = "btnModifySignal"
        Me.btnModifySignal.Size = New System.Drawing.Size(28, 28)
        Me.btnModifySignal.TabIndex = 3
        Me.btnModifySignal.UseVisualStyleBackColor = True
        '
        'btnDeleteSignal
        '
        Me.btnDeleteSignal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteSignal.Image = CType(resources.GetObject("btnDeleteSignal.Image"), System.Drawing.Image)
        Me.btnDeleteSignal.Location = New System.Drawing.Point(427, 197)
        Me.btnDeleteSignal.Name = "btnDeleteSignal"
        Me.btnDeleteSignal.Size = New System.Drawing.Size(28, 28)
        Me.btnDeleteSignal.TabIndex = 2
        Me.btnDeleteSignal.UseVisualStyleBackColor = True
        '
        'btnAddSignal
        '
        Me.btnAddSignal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddSignal.Image = CType(resources.GetObject("btnAddSignal.Image"), System.Drawing.Image)
        Me.btnAddSignal.Location = New System.Drawing.Point(359, 197)
        Me.btnAddSignal.Name = "btnAddSignal"
        Me.btnAddSignal.Size = New System.Drawing.Size(28, 28)
        Me.btnAddSignal.TabIndex = 1
        Me.btnAddSignal.UseVisualStyleBackColor = True
        '
        'lstSegnali
        '
        Me.lstSegnali.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSegnali.Location = New System.Drawing.Point(6, 28)
        Me.lstSegnali.Name = "lstSegnali"
        Me.lstSegnali.Size = New System.Drawing.Size(449, 163)
        Me.lstSegnali.TabIndex = 0
        Me.lstSegnali.UseCompatibleStateImageBehavior = False
        Me.lstSegnali.View = System.Windows.Forms.View.Details
        '
        'Transducer2
        '
        Me.Transducer2.Location = New System.Drawing.Point(4, 22)
        Me.Transducer2.Name = "Transducer2"
        Me.Transducer2.Padding = New System.Windows.Forms.Padding(3)
        Me.Transducer2.Size = New System.Drawing.Size(466, 235)
        Me.Transducer2.TabIndex = 4
        Me.Transducer2.Text = "Transducer2"
        Me.Transducer2.UseVisualStyleBackColor = True
        '
        'Transducer1
        '
        Me.Transducer1.Controls.Add(Me.PictureBox1)
        Me.Transducer1.Controls.Add(Me.opAutoOffset)
        Me.Transducer1.Controls.Add(Me.txtAbsMaxValue)
        Me.Transducer1.Controls.Add(Me.Label6)
        Me.Transducer1.Controls.Add(Me.lbAbsMaxValue)
        Me.Transducer1.Controls.Add(Me.lstTrasduttore1)
        Me.Transducer1.Controls.Add(Me.Label4)
        Me.Transducer1.Location = New System.Drawing.Point(4, 22)
        Me.Transducer1.Name = "Transducer1"
        Me.Transducer1.Padding = New System.Windows.Forms.Padding(3)
        Me.Transducer1.Size = New System.Drawing.Size(466, 235)
        Me.Transducer1.TabIndex = 3
        Me.Transducer1.Text = "Transducer1"
        Me.Transducer1.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(9, 87)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 20
        Me.PictureBox1.TabStop = False
        '
        'opAutoOffset
        '
        Me.opAutoOffset.AutoSize = True
        Me.opAutoOffset.Location = New System.Drawing.Point(6, 133)
        Me.opAutoOffset.Name = "opAutoOffset"
        Me.opAutoOffset.Size = New System.Drawing.Size(143, 17)
        Me.opAutoOffset.TabIndex = 9
        Me.opAutoOffset.Text = "Enable &offset auto adjust"
        Me.opAutoOffset.UseVisualStyleBackColor = True
        '
        'txtAbsMaxValue
        '
        Me.txtAbsMaxValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAbsMaxValue.Location = New System.Drawing.Point(346, 68)
        Me.txtAbsMaxValue.Name = "txtAbsMaxValue"
        Me.txtAbsMaxValue.Size = New System.Drawing.Size(114, 20)
        Me.txtAbsMaxValue.TabIndex = 8
        Me.txtAbsMaxValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(39, 91)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(412, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "The instrument immediately stops work if this value is exceeded (setting GO signal" & _
    " low)"
        '
        'lbAbsMaxValue
        '
        Me.lbAbsMaxValue.AutoSize = True
        Me.lbAbsMaxValue.Location = New System.Drawing.Point(6, 71)
        Me.lbAbsMaxValue.Name = "lbAbsMaxValue"
        Me.lbAbsMaxValue.Size = New System.Drawing.Size(156, 13)
        Me.lbAbsMaxValue.TabIndex = 2
        Me.lbAbsMaxValue.Text = "&Absolute maximum digital value:"
        '
        'lstTrasduttore1
        '
        Me.lstTrasduttore1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTrasduttore1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstTrasduttore1.FormattingEnabled = True
        Me.lstTrasduttore1.Items.AddRange(New Object() {"Load cell channel number 1", "Load cell channel number 2", "Analog 0-10V channel number 1", "Analog 0-10V channel number 2"})
        Me.lstTrasduttore1.Location = New System.Drawing.Point(222, 19)
        Me.lstTrasduttore1.Name = "lstTrasduttore1"
        Me.lstTrasduttore1.Size = New System.Drawing.Size(238, 21)
        Me.lstTrasduttore1.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Transducer:"
        '
        'MainSetting
        '
        Me.MainSetting.Controls.Add(Me.CheckBox1)
        Me.MainSetting.Controls.Add(Me.opNoStartStops)
        Me.MainSetting.Controls.Add(Me.lstTipoMisura)
        Me.MainSetting.Controls.Add(Me.Label2)
        Me.MainSetting.Controls.Add(Me.txtNomeMisura)
        Me.MainSetting.Controls.Add(Me.Label1)
        Me.MainSetting.Location = New System.Drawing.Point(4, 22)
        Me.MainSetting.Name = "MainSetting"
        Me.MainSetting.Padding = New System.Windows.Forms.Padding(3)
        Me.MainSetting.Size = New System.Drawing.Size(466, 235)
        Me.MainSetting.TabIndex = 0
        Me.MainSetting.Text = "Main"
        Me.MainSetting.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(6, 117)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(212, 17)
        Me.CheckBox1.TabIndex = 7
        Me.CheckBox1.Text = "&Require computer conection to working"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'opNoStartStops
        '
        Me.opNoStartStops.AutoSize = True
        Me.opNoStartStops.Location = New System.Drawing.Point(6, 94)
        Me.opNoStartStops.Name = "opNoStartStops"
        Me.opNoStartStops.Size = New System.Drawing.Size(257, 17)
        Me.opNoStartStops.TabIndex = 6
        Me.opNoStartStops.Text = "Simply stop acquiring when START signal go low"
        Me.opNoStartStops.UseVisualStyleBackColor = True
        '
        'lstTipoMisura
        '
        Me.lstTipoMisura.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTipoMisura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstTipoMisura.FormattingEnabled = True
        Me.lstTipoMisura.Items.AddRange(New Object() {"Do not used", "PRESS force and position measure", "PEAK TO PEAK eccentricity measure", "BASIC simple measure of a value", "TEST CYLINDER for test machine "})
        Me.lstTipoMisura.Location = New System.Drawing.Point(167, 54)
        Me.lstTipoMisura.Name = "lstTipoMisura"
        Me.lstTipoMisura.Size = New System.Drawing.Size(288, 21)
        Me.lstTipoMisura.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Type of measure:"
        '
        'txtNomeMisura
        '
        Me.txtNomeMisura.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNomeMisura.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.HistoryList
        Me.txtNomeMisura.Location = New System.Drawing.Point(307, 15)
        Me.txtNomeMisura.MaxLength = 30
        Me.txtNomeMisura.Name = "txtNomeMisura"
        Me.txtNomeMisura.Size = New System.Drawing.Size(148, 20)
        Me.txtNomeMisura.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Name of measure:"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.MainSetting)
        Me.TabControl1.Controls.Add(Me.Memories)
        Me.TabControl1.Controls.Add(Me.Transducer1)
        Me.TabControl1.Controls.Add(Me.Transducer2)
        Me.TabControl1.Controls.Add(Me.Signals)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(474, 261)
        Me.TabControl1.TabIndex = 15
        '
        'Memories
        '
        Me.Memories.Controls.Add(Me.opStartTriggera)
        Me.Memories.Controls.Add(Me.PictureBox4)
        Me.Memories.Controls.Add(Me.Label8)
        Me.Memories.Controls.Add(Me.opSelectJobs)
        Me.Memories.Controls.Add(Me.opSelectPhases)
        Me.Memories.Controls.Add(Me.opNoOpSelect)
        Me.Memories.Controls.Add(Me.TextBox1)
        Me.Memories.Controls.Add(Me.Label5)
        Me.Memories.Location = New System.Drawing.Point(4, 22)
        Me.Memories.Name = "Memories"
        Me.Memories.Padding = New System.Windows.Forms.Padding(3)
        Me.Memories.Size = New System.Drawing.Size(466, 235)
        Me.Memories.TabIndex = 6
        Me.Memories.Text = "Operations"
        Me.Memories.UseVisualStyleBackColor = True
        '
        'opStartTriggera
        '
        Me.opStartTriggera.AutoSize = True
        Me.opStartTriggera.Location = New System.Drawing.Point(10, 177)
        Me.opStartTriggera.Name = "opStartTriggera"
        Me.opStartTriggera.Size = New System.Drawing.Size(330, 17)
        Me.opStartTriggera.TabIndex = 22
        Me.opStartTriggera.Text = "The operation selection are made when start input signal go &high"
        Me.opStartTriggera.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.InitialImage = CType(resources.GetObject("PictureBox4.InitialImage"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(9, 6)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 21
        Me.PictureBox4.TabStop = False
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(41, 13)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(310, 13)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "The different stored operations will be selected from digital inputs"
        '
        'opSelectJobs
        '
        Me.opSelectJobs.AutoSize = True
        Me.opSelectJobs.Location = New System.Drawing.Point(9, 91)
        Me.opSelectJobs.Name = "opSelectJobs"
        Me.opSelectJobs.Size = New System.Drawing.Size(228, 17)
        Me.opSelectJobs.TabIndex = 4
        Me.opSelectJobs.TabStop = True
        Me.opSelectJobs.Text = "The selectable operations are different &jobs"
        Me.opSelectJobs.UseVisualStyleBackColor = True
        '
        'opSelectPhases
        '
        Me.opSelectPhases.AutoSize = True
        Me.opSelectPhases.Location = New System.Drawing.Point(9, 68)
        Me.opSelectPhases.Name = "opSelectPhases"
        Me.opSelectPhases.Size = New System.Drawing.Size(277, 17)
        Me.opSelectPhases.TabIndex = 3
        Me.opSelectPhases.TabStop = True
        Me.opSelectPhases.Text = "The selectable operations are &phases of the same job"
        Me.opSelectPhases.UseVisualStyleBackColor = True
        '
        'opNoOpSelect
        '
        Me.opNoOpSelect.AutoSize = True
        Me.opNoOpSelect.Location = New System.Drawing.Point(9, 45)
        Me.opNoOpSelect.Name = "opNoOpSelect"
        Me.opNoOpSelect.Size = New System.Drawing.Size(255, 17)
        Me.opNoOpSelect.TabIndex = 2
        Me.opNoOpSelect.TabStop = True
        Me.opNoOpSelect.Text = "&Multi selectable operation function is not required"
        Me.opNoOpSelect.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(360, 132)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 135)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(307, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "&Number of selectable operations stored in memory of instrument:"
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.InitialImage = CType(resources.GetObject("PictureBox3.InitialImage"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(12, 279)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 19
        Me.PictureBox3.TabStop = False
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(44, 286)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(236, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Move mouse over commands to view a little help"
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.InitialImage = CType(resources.GetObject("PictureBox2.InitialImage"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 20
        Me.PictureBox2.TabStop = False
        '
        'FMisura
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(498, 316)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FMisura"
        Me.Text = "Measures settings"
        Me.Signals.ResumeLayout(False)
        Me.Signals.PerformLayout()
        Me.Transducer1.ResumeLayout(False)
        Me.Transducer1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSetting.ResumeLayout(False)
        Me.MainSetting.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.Memories.ResumeLayout(False)
        Me.Memories.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Signals As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnModifySignal As System.Windows.Forms.Button
    Friend WithEvents btnDeleteSignal As System.Windows.Forms.Button
    Friend WithEvents btnAddSignal As System.Windows.Forms.Button
    Friend WithEvents lstSegnali As System.Windows.Forms.ListView
    Friend WithEvents Transducer2 As System.Windows.Forms.TabPage
    Friend WithEvents Transducer1 As System.Windows.Forms.TabPage
    Friend WithEvents MainSetting As System.Windows.Forms.TabPage
    Friend WithEvents lstTipoMisura As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNomeMisura As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents opAutoOffset As System.Windows.Forms.CheckBox
    Friend WithEvents txtAbsMaxValue As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lbAbsMaxValue As System.Windows.Forms.Label
    Friend WithEvents lstTrasduttore1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents opNoStartStops As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Memories As System.Windows.Forms.TabPage
    Friend WithEvents opNoOpSelect As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents opStartTriggera As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents opSelectJobs As System.Windows.Forms.RadioButton
    Friend WithEvents opSelectPhases As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
End Class
