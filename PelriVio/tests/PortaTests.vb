Imports System.Windows.Forms

''' <summary>
''' Port choice and device-server set-up through FSceltaPorta, FSetupEthernet and the stand-ins
''' (device servers on 127.0.0.1:65535, FTDI devices MR4001, MR6001 and XX0001).
''' </summary>
<Collection("Instrument")>
Public Class PortaTests

    Private Shared Sub Attendi(Condizione As Func(Of Boolean))
        Dim Tempo = Diagnostics.Stopwatch.StartNew()
        ' Pumps messages so the form's scan can add rows. After 15 s it returns without failing,
        ' and the assertion after it reports the problem.
        Do Until Condizione() OrElse Tempo.ElapsedMilliseconds > 15000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Voci(F As FSceltaPorta) As String()
        ' Each row becomes key|text|second column, sorted so that the order in which the scan adds
        ' rows does not matter.
        Return F.ElencoPorte.Items.Cast(Of ListViewItem).Select(Function(i) i.Name & "|" & i.Text & "|" & i.SubItems(1).Text).OrderBy(Function(v) v).ToArray()
    End Function

    <Fact>
    Public Sub PortListShowsEthernetAndUsbInstruments()
        Using F As New FSceltaPorta With {.PortaEthernet = True, .PortaUSB = True}
            F.Show()
            Attendi(Function() F.ElencoPorte.Items.Count >= 4)
            ' Without ReturnMacAddress, Ethernet rows show their IP address in the second column,
            ' while USB rows show their port.
            Assert.Equal({"MAC:0.36.119.16.32.48|TRO AUTOMATION|IP:127.0.0.1", "MAC:0.36.119.16.32.49|TRO 2|IP:127.0.0.1",
                          "USB:MR4001|TRO AUTOMATION|USB:MR4001", "USB:MR6001|Press-Right|USB:MR6001"}, Voci(F))
            F.ElencoPorte.Items("MAC:0.36.119.16.32.48").Selected = True
            ' Copies the column into txtPort the way a click on the row would.
            F.txtPort.Text = F.ElencoPorte.SelectedItems(0).SubItems(1).Text
            F.cmdOK.PerformClick()
            Assert.Equal("IP:127.0.0.1:1001", F.PortaLegacy)
        End Using
    End Sub

    <Fact>
    Public Sub WithReturnMacAddressTheKeyComesBack()
        Using F As New FSceltaPorta With {.PortaEthernet = True, .ReturnMacAddress = True}
            F.Show()
            Attendi(Function() F.ElencoPorte.Items.Count >= 2)
            Assert.Equal({"MAC:0.36.119.16.32.48|TRO AUTOMATION|MAC:0.36.119.16.32.48", "MAC:0.36.119.16.32.49|TRO 2|MAC:0.36.119.16.32.49"}, Voci(F))
            ' OnClick is not public, so reflection raises Click without a mouse.
            Dim Clicca = Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.ElencoPorte, {EventArgs.Empty})
            F.ElencoPorte.Items("MAC:0.36.119.16.32.49").Selected = True
            Clicca()
            Assert.Equal("MAC:0.36.119.16.32.49", F.txtPort.Text)
            ' A control-click on the selected row leaves no row selected.
            F.ElencoPorte.Items("MAC:0.36.119.16.32.49").Selected = False
            Clicca()
            ' With no row selected, Click must leave the previous text as it was.
            Assert.Equal("MAC:0.36.119.16.32.49", F.txtPort.Text)
            F.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PortaLegacyAddsTheLegacyPortOnlyWhenMissing()
        Using F As New FSceltaPorta
            ' Each pair is the input and the expected result. Only a bare IP address gains :1001.
            For Each Caso In {({"IP:127.0.0.1", "IP:127.0.0.1:1001"}), ({"IP:127.0.0.1:2000", "IP:127.0.0.1:2000"}), ({"COM1", "COM1"}), ({"USB:MR4001", "USB:MR4001"})}
                F.Porta = Caso(0)
                Assert.Equal(Caso(1), F.PortaLegacy)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Ethernet setup... from the main window on TRO 2's device server: picks it in the scan, reads
    ''' its settings and sends them with the new gateway. Returns the scan's name for it and the
    ''' IP, mask and gateway read.
    ''' </summary>
    Private Shared Function ImpostaGateway(Gateway As String) As String()
        ' These are the default instances FMain.cmdEthernet_Click opens, so the callback sees the
        ' same forms.
        Dim Scelta = PelriVio.My.MyProject.Forms.FSceltaPorta, Setup = PelriVio.My.MyProject.Forms.FSetupEthernet
        Dim Letti As String() = Nothing, Tempo = Diagnostics.Stopwatch.StartNew()
        ' The callback is polled while the modal dialogs block the click below, and moves through
        ' them in order.
        Dim T = ProfileTests.Rispondi(DialogResult.None, Sub()
                                                             If Scelta.Visible AndAlso Scelta.ElencoPorte.Items.ContainsKey("MAC:0.36.119.16.32.49") Then
                                                                 Letti = {Scelta.ElencoPorte.Items("MAC:0.36.119.16.32.49").Text}
                                                                 Scelta.txtPort.Text = "MAC:0.36.119.16.32.49"
                                                                 Scelta.cmdOK.PerformClick()
                                                             ElseIf Setup.Visible AndAlso Setup.txtGatewayNuovo.Text <> "" AndAlso Letti.Length = 1 Then
                                                                 Letti = {Letti(0), Setup.txtIPoriginale.Text, Setup.txtMaskNuova.Text, Setup.txtGatewayNuovo.Text}
                                                                 Setup.txtGatewayNuovo.Text = Gateway
                                                                 Setup.cmdOK.PerformClick()
                                                             ElseIf Tempo.ElapsedMilliseconds > 15000 Then
                                                                 If Scelta.Visible Then Scelta.cmdCancel.PerformClick() Else Setup.cmdCancel.PerformClick()
                                                             End If
                                                         End Sub)
        Using F As New FMain
            F.Show()
            ' Returns only after both modal dialogs have closed.
            F.cmdEthernet.PerformClick()
        End Using
        T.Stop()
        Return Letti
    End Function

    <Fact>
    Public Sub DeviceServerSettingsAreReadChangedAndReadAgain()
        Assert.Equal({"TRO 2", "127.0.0.1", "255.0.0.0", "127.0.0.254"}, ImpostaGateway("127.0.0.253"))
        Assert.Equal({"TRO 2", "127.0.0.1", "255.0.0.0", "127.0.0.253"}, ImpostaGateway("127.0.0.254"))
    End Sub

End Class
