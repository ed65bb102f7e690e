Imports System.Windows.Forms

''' <summary>
''' Port choice and device-server set-up through FSceltaPorta, FSetupEthernet and the stand-ins
''' (device servers on 127.0.0.1:65535, FTDI devices MR4001, MR6001 and XX0001).
''' </summary>
<Collection("Instrument")>
Public Class PortaTests

    Private Shared Sub Attendi(Condizione As Func(Of Boolean))
        Dim Tempo = Diagnostics.Stopwatch.StartNew()
        Do Until Condizione() OrElse Tempo.ElapsedMilliseconds > 15000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Voci(F As FSceltaPorta) As String()
        Return F.ElencoPorte.Items.Cast(Of ListViewItem).Select(Function(i) i.Name & "|" & i.Text & "|" & i.SubItems(1).Text).OrderBy(Function(v) v).ToArray()
    End Function

    <Fact>
    Public Sub PortListShowsEthernetAndUsbInstruments()
        Using F As New FSceltaPorta With {.PortaEthernet = True, .PortaUSB = True}
            F.Show()
            Attendi(Function() F.ElencoPorte.Items.Count >= 4)
            Assert.Equal({"MAC:0.36.119.16.32.48|TRO AUTOMATION|IP:127.0.0.1", "MAC:0.36.119.16.32.49|TRO 2|IP:127.0.0.1",
                          "USB:MR4001|TRO AUTOMATION|USB:MR4001", "USB:MR6001|Press-Right|USB:MR6001"}, Voci(F))
            F.ElencoPorte.Items("MAC:0.36.119.16.32.48").Selected = True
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
            F.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PortaLegacyAddsTheLegacyPortOnlyWhenMissing()
        Using F As New FSceltaPorta
            For Each Caso In {({"IP:127.0.0.1", "IP:127.0.0.1:1001"}), ({"IP:127.0.0.1:2000", "IP:127.0.0.1:2000"}), ({"COM1", "COM1"}), ({"USB:MR4001", "USB:MR4001"})}
                F.Porta = Caso(0)
                Assert.Equal(Caso(1), F.PortaLegacy)
            Next
        End Using
    End Sub

    Private Shared Function Leggi(Mac As String) As FSetupEthernet
        Dim F As New FSetupEthernet With {.MAC = Mac, .DeviceName = "TRO2"}
        F.Show()
        Attendi(Function() F.txtGatewayNuovo.Text <> "")
        Return F
    End Function

    <Fact>
    Public Sub DeviceServerSettingsAreReadChangedAndReadAgain()
        Dim F = Leggi("0.36.119.16.32.49")
        Assert.Equal({"127.0.0.1", "255.0.0.0", "127.0.0.254"}, {F.txtIPoriginale.Text, F.txtMaskNuova.Text, F.txtGatewayNuovo.Text})
        F.txtMaskNuova.Text = "255.255.255.0"
        F.cmdOK.PerformClick()
        Attendi(Function() F.IsDisposed)
        F = Leggi("0.36.119.16.32.49")
        Try
            Assert.Equal({"127.0.0.1", "255.255.255.0", "127.0.0.254"}, {F.txtIPoriginale.Text, F.txtMaskNuova.Text, F.txtGatewayNuovo.Text})
        Finally
            F.txtMaskNuova.Text = "255.0.0.0"
            F.cmdOK.PerformClick()
        End Try
    End Sub

End Class
