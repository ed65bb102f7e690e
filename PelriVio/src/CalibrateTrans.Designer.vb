<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibrateTrans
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
        Me.boxCell1 = New System.Windows.Forms.GroupBox()
        Me.lstDecimalsInpAnalog1 = New System.Windows.Forms.ComboBox()
        Me.lstUnitInpAnalog1 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnAutoOffsetDac1 = New System.Windows.Forms.Button()
        Me.txtValueInAnalog1 = New System.Windows.Forms.TextBox()
        Me.txtGainDac1 = New System.Windows.Forms.TextBox()
        Me.txtOffsetDac1 = New System.Windows.Forms.TextBox()
        Me.txtValueDac1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.boxCell1.SuspendLayout()
        Me.SuspendLayout()
        '
        'boxCell1
        '
        Me.boxCell1.Controls.Add(Me.lstDecimalsInpAnalog1)
        Me.boxCell1.Controls.Add(Me.lstUnitInpAnalog1)
        Me.boxCell1.Controls.Add(Me.Label6)
        Me.boxCell1.Controls.Add(Me.Label5)
        Me.boxCell1.Controls.Add(Me.btnAutoOffsetDac1)
        Me.boxCell1.Controls.Add(Me.txtValueInAnalog1)
        Me.boxCell1.Controls.Add(Me.txtGainDac1)
        Me.boxCell1.Controls.Add(Me.txtOffsetDac1)
        Me.boxCell1.Controls.Add(Me.txtValueDac1)
        Me.boxCell1.Controls.Add(Me.Label4)
        Me.boxCell1.Controls.Add(Me.Label3)
        Me.boxCell1.Controls.Add(Me.Label2)
        Me.boxCell1.Controls.Add(Me.Label1)
        Me.boxCell1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.boxCell1.Location = New System.Drawing.Point(0, 0)
        Me.boxCell1.Name = "boxCell1"
        Me.boxCell1.Size = New System.Drawing.Size(601, 222)
        Me.boxCell1.TabIndex = 1
        Me.boxCell1.TabStop = False
        Me.boxCell1.Text = "2mV/V analog input (load cell) #1"
        '
        'lstDecimalsInpAnalog1
        '
        Me.lstDecimalsInpAnalog1.FormattingEnabled = True
        Me.lstDecimalsInpAnalog1.Location = New System.Drawing.Point(458, 116)
        Me.lstDecimalsInpAnalog1.Name = "lstDecimalsInpAnalog1"
        Me.lstDecimalsInpAnalog1.Size = New System.Drawing.Size(50, 21)
        Me.lstDecimalsInpAnalog1.TabIndex = 12
        '
        'lstUnitInpAnalog1
        '
        Me.lstUnitInpAnalog1.FormattingEnabled = True
        Me.lstUnitInpAnalog1.Location = New System.Drawing.Point(379, 116)
        Me.lstUnitInpAnalog1.Name = "lstUnitInpAnalog1"
        Me.lstUnitInpAnalog1.Size = New System.Drawing.Size(69, 21)
        Me.lstUnitInpAnalog1.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(455, 100)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "&Decimals:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(376, 100)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "&Unit:"
        '
        'btnAutoOffsetDac1
        '
        Me.btnAutoOffsetDac1.Location = New System.Drawing.Point(377, 55)
        Me.btnAutoOffsetDac1.Name = "btnAutoOffsetDac1"
        Me.btnAutoOffsetDac1.Size = New System.Drawing.Size(100, 21)
        Me.btnAutoOffsetDac1.TabIndex = 8
        Me.btnAutoOffsetDac1.Text = "Auto offset"
        Me.btnAutoOffsetDac1.UseVisualStyleBackColor = True
        '
        'txtValueInAnalog1
        '
        Me.txtValueInAnalog1.Font = New System.Drawing.Font("Courier New", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValueInAnalog1.Location = New System.Drawing.Point(271, 110)
        Me.txtValueInAnalog1.Name = "txtValueInAnalog1"
        Me.txtValueInAnalog1.Size = New System.Drawing.Size(100, 31)
        Me.txtValueInAnalog1.TabIndex = 7
        Me.txtValueInAnalog1.Text = "4095"
        Me.txtValueInAnalog1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtGainDac1
        '
        Me.txtGainDac1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGainDac1.Location = New System.Drawing.Point(271, 80)
        Me.txtGainDac1.Name = "txtGainDac1"
        Me.txtGainDac1.Size = New System.Drawing.Size(100, 21)
        Me.txtGainDac1.TabIndex = 6
        Me.txtGainDac1.Text = "4095"
        Me.txtGainDac1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtOffsetDac1
        '
        Me.txtOffsetDac1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOffsetDac1.Location = New System.Drawing.Point(271, 55)
        Me.txtOffsetDac1.Name = "txtOffsetDac1"
        Me.txtOffsetDac1.Size = New System.Drawing.Size(100, 21)
        Me.txtOffsetDac1.TabIndex = 5
        Me.txtOffsetDac1.Text = "4095"
        Me.txtOffsetDac1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtValueDac1
        '
        Me.txtValueDac1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValueDac1.Location = New System.Drawing.Point(271, 28)
        Me.txtValueDac1.Name = "txtValueDac1"
        Me.txtValueDac1.Size = New System.Drawing.Size(100, 21)
        Me.txtValueDac1.TabIndex = 4
        Me.txtValueDac1.Text = "4095"
        Me.txtValueDac1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Result value used:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Gain (multiplies the value):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(218, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Offset value (is subtracted from digital value):"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Digital value read from analog to digital converter:"
        '
        'CalibrateTrans
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.boxCell1)
        Me.Name = "CalibrateTrans"
        Me.Size = New System.Drawing.Size(601, 222)
        Me.boxCell1.ResumeLayout(False)
        Me.boxCell1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents boxCell1 As Windows.Forms.GroupBox
    Friend WithEvents lstDecimalsInpAnalog1 As Windows.Forms.ComboBox
    Friend WithEvents lstUnitInpAnalog1 As Windows.Forms.ComboBox
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents btnAutoOffsetDac1 As Windows.Forms.Button
    Friend WithEvents txtValueInAnalog1 As Windows.Forms.TextBox
    Friend WithEvents txtGainDac1 As Windows.Forms.TextBox
    Friend WithEvents txtOffsetDac1 As Windows.Forms.TextBox
    Friend WithEvents txtValueDac1 As Windows.Forms.TextBox
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents Label1 As Windows.Forms.Label
End Class
