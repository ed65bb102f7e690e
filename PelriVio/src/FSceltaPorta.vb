Public Class FSceltaPorta
    Inherits System.Windows.Forms.Form
    Public PortaSeriale As Boolean = False
    Public PortaUSB As Boolean = False
    Public FiltroUSB As String = "MR"
    Public PortaEthernet As Boolean = False
    Public ReturnMacAddress As Boolean = False
    Public ColumnName As String = "Name"
    Public ColumnPort As String = "Port"
    Public ColumnInfo As String = "Info"
    Private WithEvents Ethernet As New CommLibrary2.GenericComm.LanvotroNetPort


    Private Sub FSceltaPorta_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F5 rebuilds the list only when no network scan is running, because the rebuild calls
        ' StartList.
        If e.KeyCode = Windows.Forms.Keys.F5 Then
            ' aggiorno la lista
            If Not Ethernet.Running Then
                CreaListaStrumenti()
            End If
        End If
    End Sub
    Private Sub FSceltaPorta_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmdCancel.Enabled = True
        Me.KeyPreview = True
        txtPort.Text = _Porta
        Timer1.Enabled = False
        CreaListaStrumenti()

    End Sub
    Private Sub FSceltaPorta_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' l'utente può anche fare chiudere il form mentre sta eseguendo lo scan
        ' In questo caso va fermato lo scan
        Timer1.Enabled = False
        ' NewDevice and Completed reach the form through Invoke, so the loop keeps pumping
        ' messages until the scan has stopped. The buttons are disabled so the user cannot act
        ' meanwhile.
        If PortaEthernet Then
            ' qui c'e' lo scan della rete che sta scaricandoci addosso roba
            If Ethernet.Running Then
                cmdCancel.Enabled = False
                cmdOK.Enabled = False
                Ethernet.StopList()
                Do While Ethernet.Running
                    Windows.Forms.Application.DoEvents()
                Loop
            End If
        End If
        ' Resets the caller options to their defaults, so a reused instance needs them set again
        ' before each showing.
        ReturnMacAddress = False
        PortaSeriale = False
        PortaUSB = False
        FiltroUSB = "MR"
        PortaEthernet = False
        Me.Text = "Select"

    End Sub
    ''' <summary>
    ''' Items are keyed as "COM:", "USB:" or "MAC:" plus an id. The removal passes rely on that
    ''' four-character prefix, and the timer fills the list.
    ''' </summary>
    Private Sub CreaListaStrumenti()
        ' crea la lista delle porte dove possono esserci degli strumenti connesso
        ElencoPorte.MultiSelect = False
        ElencoPorte.View = View.Details
        ElencoPorte.FullRowSelect = True
        ElencoPorte.GridLines = True
        ElencoPorte.Columns.Clear()
        ElencoPorte.Columns.Add(ColumnName, 160)
        ElencoPorte.Columns.Add(ColumnPort, 150)
        ElencoPorte.Columns.Add(ColumnInfo, 150)
        ElencoPorte.Items.Clear()

        If PortaEthernet Then
            Ethernet.StartList()
        End If

        ' Zero is not greater than 1, so the first tick after a rebuild scans USB and network at
        ' once.
        AttesaScanUSB = 0
        AttesaScanETH = 0

        ' imposto il timer perche' si disconnette dopo uno scan effettuato e durante la selezione 
        Timer1.Interval = 400
        Timer1.Enabled = True
    End Sub
    ' attesa tra i due scan 10 sec
    ' servono per non intasare usb
    Private AttesaScanETH As Integer
    Private AttesaScanUSB As Integer
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If PortaEthernet Then
            If Not Ethernet.Running Then
                ' Counts down in timer ticks. After each StartList it is reset to 10 * (1000 /
                ' 400) = 25 ticks, about 10 seconds, and a new scan starts only once the previous
                ' one has stopped running.
                If AttesaScanETH > 1 Then
                    AttesaScanETH -= 1
                Else
                    ' se non sta scannerizzando faccio un nuovo scan
                    Ethernet.StartList()
                    ' faccio uno scan ogni 10 sec
                    AttesaScanETH = 10 * (1000 / Timer1.Interval)
                End If
            End If
        End If
        If PortaSeriale Then
            Dim x() As String = System.IO.Ports.SerialPort.GetPortNames
            For Each Porta As String In x
                ' aggiunge alle porte fisiche eventualmente presenti sul coumputer
                If Not ElencoPorte.Items.ContainsKey("COM:" & Porta) Then
                    Dim j = ElencoPorte.Items.Add("COM:" & Porta, "Instrument on port " & Porta, 1)
                    j.SubItems.Add(Porta)
                    j.SubItems.Add("")
                    j.SubItems.Add("")
                End If
            Next
            ' controllo se tutte quelle che già sono nella lista sono ancora presenti
            ' se qualcuna non è più presente la rimuovo
            For Each ListItem As ListViewItem In ElencoPorte.Items
                If InStr(ListItem.Name, "COM:") = 1 Then
                    Dim Porta As String = Mid(ListItem.Name, 5)
                    If Not System.IO.Ports.SerialPort.GetPortNames.Contains(Porta) Then
                        ListItem.Remove()
                    End If
                End If
            Next
        End If
        If PortaUSB Then
            ' controllo perche' l'USb ormai e' sense l'interruzione e reinserimento di fisico
            If AttesaScanUSB > 1 Then
                AttesaScanUSB -= 1
            Else
                ' faccio uno scan delle porte USB ogni 5 sec perche il p arallelo presenta problemi
                If CommLibrary.GenericComm.UsbPort.Scan Then
                    ' aggiunge alle porte USB eventualmente presenti sul computer
                    For Each Porta As String In CommLibrary.GenericComm.UsbPort.Devices
                        ' aggiunge se esiste ed e' nel filtro o addirittura e' qiello richiesto
                        If Not ElencoPorte.Items.ContainsKey("USB:" & Porta) Then
                            ' Case-insensitive prefix test, so with the default "MR" a serial
                            ' starting "mr" also matches.
                            If InStr(Porta, FiltroUSB, CompareMethod.Text) = 1 Then
                                ' se era connesso alla partensa ma l'operatore ha deciso di scollegarlo
                                ' deve essere rimosso
                                ' se non e' ancora stato connesso nessun problema e' la stessa cosa
                                ' lo aggiunge alla lista
                                AddUsbPort(Porta)
                            End If
                        End If
                    Next
                    ' controllo se tutte quelle che già sono nella lista sono ancora presenti
                    ' se qualcuna non è più presente la rimuovo
                    For Each ListItem As ListViewItem In ElencoPorte.Items
                        If InStr(ListItem.Name, "USB:") = 1 Then
                            Dim Porta As String = Mid(ListItem.Name, 5)
                            If Not CommLibrary.GenericComm.UsbPort.Devices.Contains(Porta) Then
                                ListItem.Remove()
                            End If
                        End If
                    Next
                End If
                ' VB converts 5 * (1000 / 400) = 12.5 to Integer with banker's rounding, giving 12
                ' ticks, about 4.8 seconds between USB scans.
                AttesaScanUSB = 5 * (1000 / Timer1.Interval)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The getter rewrites _Porta. "IP:host" has one part after the prefix and becomes
    ''' "IP:host:1001", and PortaScelta returns that value afterwards too.
    ''' </summary>
    Public Property PortaLegacy() As String
        Get
            If Mid$(_Porta, 1, 3) = "IP:" Then
                Dim X() As String = Split(Mid$(_Porta, 4), ":")
                ' retrocompatibilita con vp2
                ' se manca il numero della porta deve essere automaticamente 
                ' aggiunta la porta legacy
                If X.Count = 1 Then _Porta = _Porta & ":1001"
            End If
            Return _Porta
        End Get
        Set(ByVal Value As String)

            _Porta = Value

        End Set
    End Property
    Public ReadOnly Property PortaScelta() As String

        Get
            Return _Porta
        End Get

    End Property

    Public WriteOnly Property Porta() As String
        Set(ByVal Value As String)
            _Porta = Value
        End Set
    End Property

    Private _Porta As String
#Region "GESTIONE DELLE VARIE PROTE POSSIBILI"
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The typed text is returned even when it matches no listed item.
        _Porta = txtPort.Text
        ' chiude il form come se fosse un dialog
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ElencoPorte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElencoPorte.Click
        ' A control-click can deselect the only selected row.
        If ElencoPorte.SelectedItems.Count = 0 Then Exit Sub
        If ReturnMacAddress Then
            ' With ReturnMacAddress the item key, prefix included, is returned. Otherwise the text
            ' of the second column is.
            txtPort.Text = ElencoPorte.SelectedItems.Item(0).Name
        Else
            txtPort.Text = ElencoPorte.SelectedItems.Item(0).SubItems.Item(1).Text
        End If
        ' non attivo il pulsante ok si non c'è almeno un carattere
        cmdOK.Enabled = Trim(txtPort.Text) <> ""
    End Sub

    ''' <summary>
    ''' Uses the text that the preceding Click put into txtPort.
    ''' </summary>
    Private Sub ElencoPorte_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElencoPorte.DoubleClick
        _Porta = txtPort.Text
        ' chiude il form come se fosse un dialog
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub txtPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.TextChanged
        ' non attivo il pulsante ok si non c'è almeno un carattere
        cmdOK.Enabled = Trim(txtPort.Text) <> ""
    End Sub


    Private Sub AddUsbPort(ByVal SerialNumber As String)
        Dim Testo As String = ""
        Dim Icona As Integer = 0
        ' The first three characters of the serial choose the label. Other prefixes get an empty
        ' label.
        Dim SubTipo As String = Mid(SerialNumber, 1, 3)
        If SubTipo = "MR3" Then
            Testo = "CSQ-Visual"
            Icona = 0
        End If
        If SubTipo = "MR4" Then
            Testo = "TRO AUTOMATION"
            Icona = 0
        End If
        If SubTipo = "MR5" Then
            Testo = "Visual Point"
            Icona = 0
        End If
        If SubTipo = "MR6" Then
            Testo = "Press-Right"
            Icona = 0
        End If

        Dim x = ElencoPorte.Items.Add("USB:" & SerialNumber, Testo, Icona)
        x.SubItems.Add("USB:" & SerialNumber)
        x.SubItems.Add("")
        x.SubItems.Add("")

    End Sub
#End Region


    Private Sub FSceltaPorta_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        cmdOK.Enabled = True
    End Sub
#Region "ETHERNET"
    Private Sub Ethernet_NewError(sender As Object, e As CommLibrary2.GenericComm.NewErrorEventArgs) Handles Ethernet.NewError
        ' The reply code is shown as a character, not as a number.
        MsgBox(e.Descr & vbCrLf & "Reply code: " & Chr(e.Code), MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Invoke runs the list update on the form's thread.
    ''' </summary>
    Private Sub Ethernet_NewDevice(sender As Object, e As CommLibrary2.GenericComm.LanvotroNetPort.DeviceInfo) Handles Ethernet.NewDevice
        Invoke(New Action(Of CommLibrary2.GenericComm.LanvotroNetPort.DeviceInfo)(AddressOf NewDevice), e)
    End Sub

    Private Sub Ethernet_Completed(sender As Object, e As EventArgs) Handles Ethernet.Completed
        Invoke(New Action(AddressOf Completed))
    End Sub
    Private Sub NewDevice(dato As CommLibrary2.GenericComm.LanvotroNetPort.DeviceInfo)
        ' segnalo che e' arrivato un nuovo item
        If Not ElencoPorte.Items.ContainsKey("MAC:" & dato.mac) Then
            Dim Testo As String = ""
            ' -1 marks a device type with no known label. The raw Device string is then shown
            ' instead.
            Dim Icona As Integer = -1
            If dato.Device = "VP2" Then
                Testo = "Visual Point"
                Icona = 0
            End If
            If dato.Device = "TROA" Then
                Testo = "TRO AUTOMATION"
                Icona = 0
            End If
            If dato.Device = "TRO2" Then
                Testo = "TRO 2"
                Icona = 0
            End If
            If dato.Device = "CSQV" Then
                Testo = "CSQ-Visual"
                Icona = 0
            End If
            If dato.Device = "PR" Then
                Testo = "Press-Right"
                Icona = 0
            End If
            If Icona = -1 Then
                Testo = dato.Device
                Icona = 0
            End If


            ' The "MAC:" key is what Completed later uses to find the item.
            Dim x = ElencoPorte.Items.Add("MAC:" & dato.mac, Testo, Icona)
            x.Tag = dato
            If ReturnMacAddress Then
                x.SubItems.Add("MAC:" & dato.mac)
                x.SubItems.Add(dato.IP)
            Else
                x.SubItems.Add("IP:" & dato.IP)
                x.SubItems.Add("MAC:" & dato.mac)
            End If

            x.SubItems.Add("1001")

        End If


    End Sub
    Private Sub Completed()
        ' Only filled by GetDeviceInfo, whose return value alone decides whether the item stays.
        Dim ConnessioniATTIVE As CommLibrary2.GenericComm.LanvotroNetPort.DeviceInfo = Nothing
        ' Completed serve a rimuovere ciò che non esiste più dopo il 
        For Each ListItem In ElencoPorte.Items
            If InStr(ListItem.name, "MAC:") = 1 Then
                Dim MAC As String = Mid(ListItem.name, 5)
                ' ottiene informazioni su un item nello storico
                If Not Ethernet.GetDeviceInfo(MAC, ConnessioniATTIVE) Then
                    ' non è piu presente nella lista quindi lo cancello
                    ListItem.Remove()
                End If
            End If
        Next

    End Sub
#End Region
End Class
