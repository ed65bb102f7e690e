''' <summary>
''' Main window: keeps the chosen port and the profile being edited, and starts each job.
''' </summary>
Public Class FMain
    ''' <summary>
    ''' Starts empty and is handed unchanged to FSceltaPorta, FDiagnosi and the updater, so all
    ''' three get "" until a port has been chosen with OK.
    ''' </summary>
    Private Porta As String = ""
    Private Profilo As C_TROconfig
    ''' <summary>
    ''' The handlers at the end of the class receive this object's StartTransfer, UpdateTransfer and
    ''' EndTransfer events and use them to drive ProgressBar1 and lblFirmware.
    ''' </summary>
    Private WithEvents Updater As New TRO1updater

    Private Sub FMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must be set before NuovoProfilo, because NuovoProfilo derives the profile type from
        ' SelectedIndex: here 0 + 1 gives type 1.
        lstTipo.SelectedIndex = 0
        NuovoProfilo()
    End Sub

    ''' <summary>
    ''' List index 0 is TRO AUTOMATION (typeZENRATIA), 1 is TRO 2 (typeTRO2OP).
    ''' </summary>
    Private Sub NuovoProfilo()
        ' The list order must follow TROType. Index 1 becomes 1 + 1 = 2, and with no selection -1
        ' + 1 gives 0.
        Profilo = New C_TROconfig(CType(lstTipo.SelectedIndex + 1, TROType))
        lblProfilo.Text = Profilo.Name
    End Sub

    Private Sub cmdPorta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPorta.Click
        ' All three port kinds are enabled, and the current port is passed in as the starting
        ' choice.
        FSceltaPorta.PortaSeriale = True
        FSceltaPorta.PortaUSB = True
        FSceltaPorta.PortaEthernet = True
        FSceltaPorta.Porta = Porta
        If FSceltaPorta.ShowDialog() = DialogResult.OK Then
            Porta = FSceltaPorta.PortaLegacy
            lblPorta.Text = "Port: " & Porta
        End If
    End Sub

    Private Sub cmdDiagnosi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDiagnosi.Click
        FDiagnosi.CommPort = Porta
        FDiagnosi.ShowDialog()
    End Sub

    Private Sub cmdEthernet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEthernet.Click
        ' Only these flags are set here; Porta is cleared so that no earlier port is passed in.
        FSceltaPorta.PortaEthernet = True
        FSceltaPorta.ReturnMacAddress = True
        FSceltaPorta.Porta = ""
        ' AndAlso keeps Mid from running on Cancel. Only a "MAC:" choice goes on, and
        ' FSetupEthernet gets the text after those four characters.
        If FSceltaPorta.ShowDialog() = DialogResult.OK AndAlso Mid(FSceltaPorta.PortaScelta, 1, 4) = "MAC:" Then
            FSetupEthernet.MAC = Mid(FSceltaPorta.PortaScelta, 5)
            ' List rows are keyed by the full choice string. An unknown key yields Nothing, which
            ' the next line turns into an empty device name instead of reading Tag.
            Dim Riga = FSceltaPorta.ElencoPorte.Items(FSceltaPorta.PortaScelta)
            FSetupEthernet.DeviceName = If(Riga Is Nothing, "", Riga.Tag.Device)
            FSetupEthernet.ShowDialog()
        End If
    End Sub

    Private Sub cmdNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuovo.Click
        NuovoProfilo()
    End Sub

    Private Sub cmdApri_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApri.Click
        ' The filter is copied back each time because cmdFirmware_Click leaves the shared open
        ' dialog set to all files.
        OpenFileDialog1.Filter = SaveFileDialog1.Filter
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Loads into a fresh profile of the listed type. If loading fails, that fresh profile
            ' stays and its name is still shown.
            NuovoProfilo()
            If Not Profilo.CaricaFile(OpenFileDialog1.FileName) Then MsgBox("Cannot open " & OpenFileDialog1.FileName, MsgBoxStyle.Exclamation)
            lblProfilo.Text = Profilo.Name
        End If
    End Sub

    Private Sub cmdModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModifica.Click
        FProfile.Profilo = Profilo
        FProfile.ShowDialog()
        ' The name is read again after the dialog because FProfile may have changed it.
        lblProfilo.Text = Profilo.Name
    End Sub

    Private Sub cmdSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSalva.Click
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            If Not Profilo.SalvaFile(SaveFileDialog1.FileName) Then MsgBox("Cannot save " & SaveFileDialog1.FileName, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub cmdFirmware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFirmware.Click
        OpenFileDialog1.Filter = "All files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Refresh paints the label at once, since the update runs on this thread before the
            ' click returns.
            lblFirmware.Text = "Updating on " & Porta & "..."
            lblFirmware.Refresh()
            ' Tests show that an empty file or an unknown port returns False without raising any
            ' event. In those cases this direct call is the only thing that shows the failure.
            ' Where the updater already raised EndTransfer(False), the same text is simply set
            ' again.
            If Not Updater.ScriviFirmwareCPU(Porta, OpenFileDialog1.FileName) Then Updater_EndTransfer(False)
        End If
    End Sub

    Private Sub Updater_StartTransfer(ByVal Size As Integer) Handles Updater.StartTransfer
        ' Max keeps Maximum at 1 or more when Size is 0.
        ProgressBar1.Maximum = Math.Max(Size, 1)
        ProgressBar1.Value = 0
    End Sub

    Private Sub Updater_UpdateTransfer(ByVal Trasfered As Integer, ByRef Annulla As Boolean) Handles Updater.UpdateTransfer
        ' Clamps because setting Value above Maximum throws ArgumentOutOfRangeException. Annulla
        ' is left as it came, so this window never cancels a transfer.
        ProgressBar1.Value = Math.Min(Trasfered, ProgressBar1.Maximum)
        ProgressBar1.Refresh()
    End Sub

    Private Sub Updater_EndTransfer(ByVal Eseguito As Boolean) Handles Updater.EndTransfer
        lblFirmware.Text = IIf(Eseguito, "Firmware update completed.", "Firmware update failed.")
    End Sub
End Class
