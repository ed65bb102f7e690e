' Drives a UDP broadcast exchange with network devices as a state machine paced by a Windows Forms
' timer, and reports progress through events. StartList, StartReadIP and StartSetupPort each open
' a fresh UdpClient, set Request and the starting FaseElenco, and send the first command through
' StartComm. Interroga builds and broadcasts the command for whatever phase FaseElenco holds.
' Timer1_Tick reads at most one datagram per tick, treats a first byte of 65 as acceptance,
' advances FaseElenco and sends the next command. It also counts silent ticks in Attesa to move on
' or give up, and operations finish in StopComm, which raises Completed.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Runtime.InteropServices

Imports System.ComponentModel
Imports System.Windows.Forms

Public Class TibboPort

    ''' <summary>
    ''' FaseElenco holds the current phase, which decides both which command Interroga sends and how
    ''' Timer1_Tick reads the next reply; idle stops the silence count.
    ''' </summary>
    Private Enum FaseComm
        idle
        cmdX
        cmdW
        cmdL
        cmdGIP
        cmdGNM
        cmdGPN
        cmdO
        cmdA
        cmdSON
        cmdSDN
        cmdSBR
        cmdSSI
        cmdSFC
        cmdSRC
        cmdSDS
    End Enum

    ''' <summary>
    ''' Records which public call started the operation; Timer1_Tick checks it after login and after
    ''' logout to choose between the setup chain, the next listed address or stopping.
    ''' </summary>
    Private Enum TipoRichiesta
        List
        GetIP
        SetupIP
        Close
    End Enum

    ''' <summary>
    ''' Counts timer ticks that find no datagram waiting; reset when an operation starts, when a
    ''' scan reply arrives and when the next address is queried.
    ''' </summary>
    Private Attesa As Integer
    ''' <summary>
    ''' Position in ListaMAC of the next address to query during a list scan.
    ''' </summary>
    Private Indice As Integer
    Private SelectedMAC As String
    ''' <summary>
    ''' Addresses collected from scan replies, starting empty with upper bound -1 and grown by one
    ''' per accepted reply; the scan command empties it again.
    ''' </summary>
    Private ListaMAC(-1) As String
    Public Event NewPort(IndirizzoMAC As String, Owner As String, Device As String)
    Public Event LetIPaddress(IndirizzoMAC As String, Indirizzo As String)
    Public Event LetPortNumber(IndirizzoMAC As String, Port As String)
    Public Event LetPortNumberPLC(IndirizzoMAC As String, Port As String)
    Public Event WrongData(IndirizzoMAC As String, Codice As Integer, Descr As String)
    Public Event NewError(Codice As Integer, Descr As String)
    Public Event Completed()
    Public Event StartScanning()

    ''' <summary>
    ''' A Windows Forms timer, so Tick runs on the UI thread and every event below is raised there.
    ''' </summary>
    Dim WithEvents Timer1 As New Timer
    Private Socket1 As New UdpClient
    Private Request As TipoRichiesta
    Private FaseElenco As FaseComm
    Private MACsetup As String
    Private OWNERsetup As String
    Private DEVICEsetup As String
    Private FlowControl As String

    Public Sub New()
        Timer1.Enabled = False
        FaseElenco = FaseComm.idle
    End Sub

    ''' <summary>
    ''' Broadcasts the scan command, then, once replies go quiet, logs in to each collected address
    ''' in turn to read its IP address and port number.
    ''' </summary>
    Public Sub StartList()
        RaiseEvent StartScanning()
        ' StopComm closes the socket, and a closed UdpClient cannot send again, so each operation
        ' needs a new one.
        Socket1 = New UdpClient()
        Request = TipoRichiesta.List
        FaseElenco = FaseComm.cmdX
        StartComm()
    End Sub

    Public ReadOnly Property Running As Boolean
        Get
            Running = Timer1.Enabled
        End Get
    End Property

    ''' <summary>
    ''' Only changes Request: the timer keeps running, but the next accepted logout reply ends the
    ''' scan through StopComm instead of querying the next address, and Scanning turns False at
    ''' once.
    ''' </summary>
    Public Sub StopList()
        Request = TipoRichiesta.Close
    End Sub

    ''' <summary>
    ''' Assigns IndirizzoIP to the device at IndirizzoMAC, then logs in, writes owner, device, fixed
    ''' values and flow control, and logs out; FlowControlMode is stored as its string form, e.g. 2
    ''' becomes "2".
    ''' </summary>
    Public Sub StartSetupPort(IndirizzoMAC As String, IndirizzoIP As String, Owner As String, Device As String, FlowControlMode As Integer)
        MACsetup = IndirizzoMAC
        OWNERsetup = Owner
        DEVICEsetup = Device
        FlowControl = FlowControlMode
        Socket1 = New UdpClient()
        Request = TipoRichiesta.SetupIP
        FaseElenco = FaseComm.cmdA
        StartComm(MACsetup & "//" & IndirizzoIP)
    End Sub

    ''' <summary>
    ''' Runs select, login, get IP, get port and logout for one address, then stops because Request
    ''' is not List.
    ''' </summary>
    Public Sub StartReadIP(IndirizzoMAC As String)
        Socket1 = New UdpClient()
        Request = TipoRichiesta.GetIP
        FaseElenco = FaseComm.cmdW
        StartComm(IndirizzoMAC)
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Available is a byte count, nonzero meaning a datagram waits; only one is handled per
        ' tick, so a burst of scan replies drains at one per 400 ms.
        If Socket1.Available Then
            Dim UDPiep As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim receiveBytes() As Byte = Socket1.Receive(UDPiep)
            If receiveBytes Is Nothing OrElse receiveBytes.Length = 0 Then
                Return
            End If

            ' Outside cmdX and cmdW, a first byte other than 65 raises WrongData or NewError with
            ' that byte as the code and leaves the phase unchanged, so the operation then ends
            ' through the silence timeout.
            Select Case FaseElenco
                Case FaseComm.cmdX
                    If receiveBytes(0) = 65 Then
                        Dim ricevuto As String = System.Text.Encoding.ASCII.GetString(receiveBytes)
                        ' Drops the status byte and splits on slashes; a reply needs at least six
                        ' fields, e.g. m/f1/f2/f3/o/d gives NewPort the values m, o and d.
                        Dim v() As String = Split(Mid(ricevuto, 2), "/")
                        If v.GetUpperBound(0) >= 5 Then
                            ReDim Preserve ListaMAC(ListaMAC.GetUpperBound(0) + 1)
                            ListaMAC(ListaMAC.GetUpperBound(0)) = v(0)
                            RaiseEvent NewPort(v(0), v(4), v(5))
                        End If
                    End If
                    ' Any scan reply, accepted or not, restarts the quiet period that ends the
                    ' scan phase.
                    Attesa = 0
                    Indice = 0
                Case FaseComm.cmdW
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdL
                        Interroga()
                    End If
                Case FaseComm.cmdL
                    If receiveBytes(0) = 65 Then
                        ' After login the path splits: setup writes its settings, the other
                        ' requests read IP and port.
                        If Request = TipoRichiesta.SetupIP Then
                            FaseElenco = FaseComm.cmdSON
                            Interroga(OWNERsetup)
                        Else
                            FaseElenco = FaseComm.cmdGIP
                            Interroga()
                        End If
                    Else
                        RaiseEvent WrongData(SelectedMAC, receiveBytes(0), "Login rejected.")
                    End If
                Case FaseComm.cmdGIP
                    If receiveBytes(0) = 65 Then
                        Dim Indirizzo As String = System.Text.Encoding.ASCII.GetString(receiveBytes)
                        ' Mid from position 2 strips the status byte, leaving the rest of the
                        ' reply as the address text.
                        RaiseEvent LetIPaddress(SelectedMAC, Mid(Indirizzo, 2))
                        FaseElenco = FaseComm.cmdGPN
                        Interroga()
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Get IP-address rejected.")
                    End If
                Case FaseComm.cmdGPN
                    If receiveBytes(0) = 65 Then
                        Dim Indirizzo As String = System.Text.Encoding.ASCII.GetString(receiveBytes)
                        RaiseEvent LetPortNumber(SelectedMAC, Mid(Indirizzo, 2))
                        ' Indice advances before logout so that the logout reply can query the
                        ' next address.
                        Indice = Indice + 1
                        FaseElenco = FaseComm.cmdO
                        Interroga()
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Get port number rejected.")
                    End If
                Case FaseComm.cmdO
                    If receiveBytes(0) = 65 Then
                        ' Only a running list scan continues; read and setup requests, and a scan
                        ' cancelled by StopList, stop here.
                        If Request = TipoRichiesta.List Then
                            InterrogaNextTibbo()
                        Else
                            StopComm()
                        End If
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Logout rejected.")
                    End If
                Case FaseComm.cmdA
                    If receiveBytes(0) = 65 Then
                        ' Once the address is assigned, the device is selected and logged in like
                        ' a read, and the login reply then routes to the setup chain.
                        FaseElenco = FaseComm.cmdW
                        Interroga(MACsetup)
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Assign IP-address rejected.")
                    End If
                Case FaseComm.cmdSON
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdSDN
                        Interroga(DEVICEsetup)
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
                Case FaseComm.cmdSDN
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdSBR
                        ' Fixed values go out in order: SBR gets 7, SSI gets 0, SFC the caller's
                        ' flow control, SDS 0.
                        Interroga("7")
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
                Case FaseComm.cmdSBR
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdSSI
                        Interroga("0")
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
                Case FaseComm.cmdSSI
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdSFC
                        Interroga(FlowControl)
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
                Case FaseComm.cmdSFC
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdSDS
                        Interroga("0")
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
                Case FaseComm.cmdSRC
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdSDS
                        Interroga("1")
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
                Case FaseComm.cmdSDS
                    If receiveBytes(0) = 65 Then
                        FaseElenco = FaseComm.cmdO
                        Interroga()
                    Else
                        RaiseEvent NewError(receiveBytes(0), "Setup rejected.")
                    End If
            End Select
        Else
            ' A silent tick is counted only while an operation is active.
            If FaseElenco <> FaseComm.idle Then
                Attesa = Attesa + 1
                If FaseElenco = FaseComm.cmdX Then
                    ' With the 400 ms interval the limit is 1000/400 = 2.5, so the scan phase ends
                    ' on the third silent tick in a row, about 1.2 s.
                    If Attesa > (1000 / Timer1.Interval) Then
                        Indice = 0
                        InterrogaNextTibbo()
                    End If
                Else
                    ' The limit is 3000/400 = 7.5, so the eighth counted tick stops; Attesa is
                    ' reset only when an operation starts or an address is queried, so silent
                    ' ticks between replies for one address add up toward it.
                    If Attesa > (3000 / Timer1.Interval) Then
                        StopComm()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Queries the address at Indice and returns True, or ends the operation and returns False once
    ''' the list is exhausted, which also covers a scan that found nothing.
    ''' </summary>
    Private Function InterrogaNextTibbo() As Boolean
        If Indice <= ListaMAC.GetUpperBound(0) Then
            FaseElenco = FaseComm.cmdW
            Interroga(ListaMAC(Indice))
            Attesa = 0
            InterrogaNextTibbo = True
        Else
            StopComm()
            InterrogaNextTibbo = False
        End If
    End Function

    ''' <summary>
    ''' Broadcasts the command for the current FaseElenco to port 65535, appending Opzione where the
    ''' command carries a value; the other phases ignore it.
    ''' </summary>
    Private Sub Interroga(Optional Opzione As String = "")
        Select Case FaseElenco
            Case FaseComm.cmdX
                Dim ByteSend() As Byte = {88}
                ' Only this send swallows exceptions, so a failed broadcast still lets the silence
                ' count run out and end the scan with an empty list.
                ReDim ListaMAC(-1)
                Try
                    Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
                Catch ex As Exception
                End Try

            Case FaseComm.cmdW
                ' Kept so events raised on later replies can name the address.
                SelectedMAC = Opzione 'numero MAC
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("W" & SelectedMAC)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdL
                Dim ByteSend() As Byte = {76}
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdGIP
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("GIP")
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdGPN
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("GPN")
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdO
                Dim ByteSend() As Byte = {79}
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))

            Case FaseComm.cmdA
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("A" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdSON
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("SON" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdSDN
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("SDN" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdSBR
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("SBR" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdSSI
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("SSI" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdSFC
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("SFC" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
            Case FaseComm.cmdSDS
                Dim ByteSend() As Byte = System.Text.Encoding.ASCII.GetBytes("SDS" & Opzione)
                Socket1.Send(ByteSend, ByteSend.Length, New IPEndPoint(IPAddress.Broadcast, 65535))
        End Select
    End Sub
    ''' <summary>
    ''' True only while Request is List, which StopList, StopComm and each Start call change.
    ''' </summary>
    ReadOnly Property Scanning()
        Get
            Scanning = (Request = TipoRichiesta.List)
        End Get
    End Property

    ''' <summary>
    ''' Sends the first command before the timer starts; the timeouts in Timer1_Tick are computed
    ''' from this 400 ms interval.
    ''' </summary>
    Private Sub StartComm(Optional Opzione As String = "")
        Interroga(Opzione)
        Attesa = 0
        Timer1.Interval = 400
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The timer goes off and the socket and request are released first, so Running is False inside
    ''' Completed handlers, and a handler can start the next operation.
    ''' </summary>
    Private Sub StopComm()
        ' Reached on an accepted logout for read and setup requests, on an exhausted address list
        ' and on the silence timeout.
        Timer1.Enabled = False
        FaseElenco = FaseComm.idle
        Socket1.Close()
        Request = TipoRichiesta.Close
        RaiseEvent Completed()
    End Sub

End Class
