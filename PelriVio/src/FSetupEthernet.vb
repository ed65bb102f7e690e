''' <summary>
''' Reads and edits the network settings of the one device named by MAC. Load starts a read on the
''' port. The port's events store the IP, subnet mask and gateway in string fields, and a 100 ms
''' timer copies each non-empty field into the text boxes and then clears it. OK stops the read,
''' waits until the port is idle, then sends the edited values with DeviceOwner and DeviceName,
''' while Cancel only stops the read. Closing blocks, pumping messages, until the port stops
''' running.
''' </summary>
Public Class FSetupEthernet

    Public MAC As String
    Public DeviceOwner As String = "Z.Q.K."
    Public DeviceName As String = ""

    Dim Cliccato As Boolean
    Dim IPletto As String = ""
    Dim SubnetMaskLetto As String = ""
    Dim GatewayIPLetto As String = ""

    Private WithEvents Ethernet As New CommLibrary.GenericComm.TibboPort

    ''' <summary>
    ''' MAC holds the dotted-decimal form that discovery replies carry, for example "0.36.119.1.2.3".
    ''' </summary>
    Private Function MacAddress() As Net.NetworkInformation.PhysicalAddress
        ' Each dot-separated part becomes one byte, so "0.36.119.1.2.3" gives 00-24-77-01-02-03; a
        ' part above 255 or a part that is not a number makes CByte throw.
        Return New Net.NetworkInformation.PhysicalAddress(Array.ConvertAll(Split(MAC, "."), Function(b) CByte(b)))
    End Function

    Private Sub FSetupEthernet_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Application.DoEvents keeps messages and port events flowing while waiting, so a setup
        ' started by cmdOK, or a read still in progress, can end before the form is gone.
        While Ethernet.Running = True
            Application.DoEvents()
        End While

    End Sub

    Private Sub FSetupEthernet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        IPletto = ""
        SubnetMaskLetto = ""
        GatewayIPLetto = ""

        cmdCancel.Enabled = True
        ' OK stays off until a value has been read or typed, so setup cannot be sent from the
        ' untouched form.
        cmdOK.Enabled = False

        txtIPoriginale.Text = ""
        txtIPnuovo.Text = ""
        txtMaskNuova.Text = ""
        txtGatewayNuovo.Text = ""

        ' The mask and gateway boxes stay disabled until the device reports those values in
        ' Timer1_Tick.
        txtMaskNuova.Enabled = False
        txtGatewayNuovo.Enabled = False

        lbMaskNuova.Enabled = False
        lbGatewayNuovo.Enabled = False

        Cliccato = False

        ' The read reports through the NewIP, NewSubnetMask and NewGatewayIP handlers below, and
        ' the timer polls what they store.
        Ethernet.StartReadIP(MacAddress())

        Timer1.Interval = 100
        Timer1.Enabled = True

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Me.Timer1.Enabled = False

        cmdOK.Enabled = False
        cmdCancel.Enabled = False

        Ethernet.StopList()

        ' Waits for the read to stop before starting the setup, so the two port operations do not
        ' overlap.
        While Ethernet.Running = True
            Application.DoEvents()
        End While

        Ethernet.StartSetupPort(MacAddress(), _
                                Me.txtIPnuovo.Text, Me.txtMaskNuova.Text, Me.txtGatewayNuovo.Text, _
                                DeviceOwner, DeviceName)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Timer1.Enabled = False

        Ethernet.StopList()

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub txtIPnuovo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIPnuovo.GotFocus

    End Sub

    Private Sub txtIPnuovo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIPnuovo.TextChanged

        ' This also fires when Timer1_Tick fills the box, so a reading alone enables OK.
        Cliccato = True
        cmdOK.Enabled = True

    End Sub

    Private Sub txtMaskNuova_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaskNuova.TextChanged

        Cliccato = True
        cmdOK.Enabled = True

    End Sub

    Private Sub txtGatewayNuovo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGatewayNuovo.TextChanged

        Cliccato = True
        cmdOK.Enabled = True

    End Sub

    Private Sub Ethernet_NewIP(ByVal sender As Object, ByVal e As CommLibrary.GenericComm.NewIPEventArgs) Handles Ethernet.NewIP
        ' Only stores the value; Timer1_Tick puts it on screen and clears it.
        IPletto = e.IP
    End Sub

    Private Sub Ethernet_NewSubnetMask(ByVal sender As Object, ByVal e As CommLibrary.GenericComm.NewSubnetMaskEventArgs) Handles Ethernet.NewSubnetMask
        SubnetMaskLetto = e.SubnetMask
    End Sub

    Private Sub Ethernet_NewGatewayIP(ByVal sender As Object, ByVal e As CommLibrary.GenericComm.NewGatewayIPEventArgs) Handles Ethernet.NewGatewayIP
        GatewayIPLetto = e.GatewayIP
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Me.Timer1.Enabled = False

        ' Each field is cleared after it is copied, so a value is shown once per report, and a
        ' later report overwrites the box, including any edit the user made.
        If IPletto <> "" Then
            txtIPoriginale.Text = IPletto
            IPletto = ""

            ' The new-IP box starts as a copy of the read IP, and this assignment raises
            ' txtIPnuovo_TextChanged.
            txtIPnuovo.Text = txtIPoriginale.Text

            cmdOK.Enabled = True
        End If

        If SubnetMaskLetto <> "" Then
            txtMaskNuova.Text = SubnetMaskLetto
            txtMaskNuova.Enabled = True
            lbMaskNuova.Enabled = True
            SubnetMaskLetto = ""
        End If

        If GatewayIPLetto <> "" Then
            txtGatewayNuovo.Text = GatewayIPLetto
            txtGatewayNuovo.Enabled = True
            lbGatewayNuovo.Enabled = True
            GatewayIPLetto = ""
        End If

        Me.Timer1.Enabled = True

    End Sub

End Class
