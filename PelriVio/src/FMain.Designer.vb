<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPorta = New System.Windows.Forms.Label()
        Me.cmdPorta = New System.Windows.Forms.Button()
        Me.cmdDiagnosi = New System.Windows.Forms.Button()
        Me.cmdEthernet = New System.Windows.Forms.Button()
        Me.grpProfilo = New System.Windows.Forms.GroupBox()
        Me.lblProfilo = New System.Windows.Forms.Label()
        Me.lstTipo = New System.Windows.Forms.ComboBox()
        Me.cmdNuovo = New System.Windows.Forms.Button()
        Me.cmdApri = New System.Windows.Forms.Button()
        Me.cmdModifica = New System.Windows.Forms.Button()
        Me.cmdSalva = New System.Windows.Forms.Button()
        Me.cmdFirmware = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblFirmware = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.grpProfilo.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPorta
        '
        Me.lblPorta.Location = New System.Drawing.Point(12, 15)
        Me.lblPorta.Name = "lblPorta"
        Me.lblPorta.Size = New System.Drawing.Size(280, 20)
        Me.lblPorta.Text = "Port: none"
        '
        'cmdPorta
        '
        Me.cmdPorta.Location = New System.Drawing.Point(300, 10)
        Me.cmdPorta.Name = "cmdPorta"
        Me.cmdPorta.Size = New System.Drawing.Size(130, 25)
        Me.cmdPorta.Text = "Choose port..."
        '
        'cmdDiagnosi
        '
        Me.cmdDiagnosi.Location = New System.Drawing.Point(12, 45)
        Me.cmdDiagnosi.Name = "cmdDiagnosi"
        Me.cmdDiagnosi.Size = New System.Drawing.Size(130, 25)
        Me.cmdDiagnosi.Text = "Diagnosis..."
        '
        'cmdEthernet
        '
        Me.cmdEthernet.Location = New System.Drawing.Point(156, 45)
        Me.cmdEthernet.Name = "cmdEthernet"
        Me.cmdEthernet.Size = New System.Drawing.Size(130, 25)
        Me.cmdEthernet.Text = "Ethernet setup..."
        '
        'grpProfilo
        '
        Me.grpProfilo.Controls.Add(Me.lblProfilo)
        Me.grpProfilo.Controls.Add(Me.lstTipo)
        Me.grpProfilo.Controls.Add(Me.cmdNuovo)
        Me.grpProfilo.Controls.Add(Me.cmdApri)
        Me.grpProfilo.Controls.Add(Me.cmdModifica)
        Me.grpProfilo.Controls.Add(Me.cmdSalva)
        Me.grpProfilo.Location = New System.Drawing.Point(12, 80)
        Me.grpProfilo.Name = "grpProfilo"
        Me.grpProfilo.Size = New System.Drawing.Size(418, 90)
        Me.grpProfilo.Text = "Profile"
        '
        'lstTipo
        '
        Me.lstTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstTipo.Items.AddRange(New Object() {"TRO AUTOMATION", "TRO 2"})
        Me.lstTipo.Location = New System.Drawing.Point(10, 22)
        Me.lstTipo.Name = "lstTipo"
        Me.lstTipo.Size = New System.Drawing.Size(150, 21)
        '
        'lblProfilo
        '
        Me.lblProfilo.Location = New System.Drawing.Point(170, 25)
        Me.lblProfilo.Name = "lblProfilo"
        Me.lblProfilo.Size = New System.Drawing.Size(240, 20)
        '
        'cmdNuovo
        '
        Me.cmdNuovo.Location = New System.Drawing.Point(10, 55)
        Me.cmdNuovo.Name = "cmdNuovo"
        Me.cmdNuovo.Size = New System.Drawing.Size(90, 25)
        Me.cmdNuovo.Text = "New"
        '
        'cmdApri
        '
        Me.cmdApri.Location = New System.Drawing.Point(110, 55)
        Me.cmdApri.Name = "cmdApri"
        Me.cmdApri.Size = New System.Drawing.Size(90, 25)
        Me.cmdApri.Text = "Open..."
        '
        'cmdModifica
        '
        Me.cmdModifica.Location = New System.Drawing.Point(210, 55)
        Me.cmdModifica.Name = "cmdModifica"
        Me.cmdModifica.Size = New System.Drawing.Size(90, 25)
        Me.cmdModifica.Text = "Edit..."
        '
        'cmdSalva
        '
        Me.cmdSalva.Location = New System.Drawing.Point(310, 55)
        Me.cmdSalva.Name = "cmdSalva"
        Me.cmdSalva.Size = New System.Drawing.Size(90, 25)
        Me.cmdSalva.Text = "Save..."
        '
        'cmdFirmware
        '
        Me.cmdFirmware.Location = New System.Drawing.Point(12, 180)
        Me.cmdFirmware.Name = "cmdFirmware"
        Me.cmdFirmware.Size = New System.Drawing.Size(130, 25)
        Me.cmdFirmware.Text = "Update firmware..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(156, 182)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(274, 21)
        '
        'lblFirmware
        '
        Me.lblFirmware.Location = New System.Drawing.Point(12, 212)
        Me.lblFirmware.Name = "lblFirmware"
        Me.lblFirmware.Size = New System.Drawing.Size(418, 20)
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "ini"
        Me.SaveFileDialog1.Filter = "Profile (*.ini)|*.ini|All files (*.*)|*.*"
        '
        'FMain
        '
        Me.ClientSize = New System.Drawing.Size(442, 242)
        Me.Controls.Add(Me.lblPorta)
        Me.Controls.Add(Me.cmdPorta)
        Me.Controls.Add(Me.cmdDiagnosi)
        Me.Controls.Add(Me.cmdEthernet)
        Me.Controls.Add(Me.grpProfilo)
        Me.Controls.Add(Me.cmdFirmware)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblFirmware)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FMain"
        Me.Text = "PelriVio"
        Me.grpProfilo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPorta As System.Windows.Forms.Label
    Friend WithEvents cmdPorta As System.Windows.Forms.Button
    Friend WithEvents cmdDiagnosi As System.Windows.Forms.Button
    Friend WithEvents cmdEthernet As System.Windows.Forms.Button
    Friend WithEvents grpProfilo As System.Windows.Forms.GroupBox
    Friend WithEvents lblProfilo As System.Windows.Forms.Label
    Friend WithEvents lstTipo As System.Windows.Forms.ComboBox
    Friend WithEvents cmdNuovo As System.Windows.Forms.Button
    Friend WithEvents cmdApri As System.Windows.Forms.Button
    Friend WithEvents cmdModifica As System.Windows.Forms.Button
    Friend WithEvents cmdSalva As System.Windows.Forms.Button
    Friend WithEvents cmdFirmware As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblFirmware As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
