' Talks to an instrument over a USB serial link or TCP, using request and reply frames that carry
' a checksum, are echoed back and are retried on failure. ApriComunicazione opens the link and
' then calls ReadProtocol, whose reply fills the status properties. Every other exchange goes
' through the shared buffTX and buffRX arrays: RiceviDati, Comando or the caller fill buffTX, and
' InviaRicevi frames, sends and checks it. After a successful exchange buffRX(0) holds the
' data-byte count and the data follow from buffRX(1). Failed attempts raise Noise and
' resynchronise the line before retrying.
Imports CommLibrary.GenericComm

Public Class TRO1protocol
    ''' <summary>
    ''' buffTX(0) holds the payload count before InviaRicevi and the frame length after it; buffRX
    ''' comes back in the same count-then-data layout.
    ''' </summary>
    Public buffTX(256), buffRX(256) As Byte
    Public Event Noise()
    Dim WithEvents Comm1 As New CommLibrary.GenericComm
    Dim _UpdateMode As Boolean = False
    Dim _MemoryError As Boolean = False
    Dim _SenzaNVRAM As Boolean = False
    Dim _Protocol As Integer = 0
    Dim _Extensions As Integer = 0
    ''' <summary>
    ''' Porta is "USB:" plus a device name, or "IP:" plus an address and a port separated by a
    ''' colon. The link counts as open only if the protocol query also gets a valid answer.
    ''' </summary>
    Public Function ApriComunicazione(Porta As String) As Boolean
        Dim myret As Boolean = True
        If Porta.Substring(0, 4) = "USB:" Then
            Try
                Comm1.ReadTimeout = 50
                Comm1.OpenUSB(Porta.Substring(4), 115200, 8, IO.Ports.StopBits.One, IO.Ports.Parity.None)
            Catch ex As Exception
                myret = False
            End Try
        ElseIf Porta.Substring(0, 3) = "IP:" Then
            Dim addvect() As String = Split(Porta.Substring(3), ":")
            Try
                Comm1.ReadTimeout = 500
                Comm1.Connect(System.Net.IPAddress.Parse(addvect(0)), Val(addvect(1)))
                Comm1.WriteByte(0)
            Catch ex As Exception
                myret = False
            End Try
        Else
            myret = False
        End If
        If myret Then
            Try
                Comm1.DiscardInBuffer()
            Catch ex As Exception
                myret = False
            End Try
        End If
        If myret Then
            myret = ReadProtocol()
        End If
        Return myret
    End Function

    Public Function ChiudiComunicazione() As Boolean
        Try
            Comm1.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ReadProtocol() As Boolean
        If RiceviDati(troCOMMANDS.cmd01) Then
            'TESTO: IR = 2,PP = 86,NV = 1,CMD = 16
            If buffRX(0) = 2 Then
                ' Status byte: bit 7 is update mode, bit 6 is memory error and bits 0-4 are the
                ' extension count. Bit 5 is read as the no-NVRAM flag only when that count exceeds
                ' 10; otherwise the flag is treated as clear.
                _UpdateMode = (buffRX(1) And 128) <> 0
                _MemoryError = (buffRX(1) And 64) <> 0
                _Extensions = buffRX(1) And 31
                _Protocol = buffRX(2)
                If _Extensions > 10 Then
                    _SenzaNVRAM = (buffRX(1) And 32) <> 0
                Else
                    _SenzaNVRAM = False
                End If
                Return True
            End If
        End If
        Return False
    End Function

    Public Function ResetDevice() As Boolean
        Dim Buff(2) As Byte
        Buff(0) = 2
        Buff(1) = troCOMMANDS.cmd13
        ' Uses the same checksum rule as InviaRicevi, so 2 + 13 = 15. The frame is written
        ' directly, no reply is read, and the loop below spins for four seconds.
        Buff(2) = Buff(0) + Buff(1)
        Try
            Comm1.WriteBytes(Buff, 3)
        Catch ex As Exception
            Return False
        End Try
        Dim myt As Date = Now.AddSeconds(4)
        Do Until Now > myt
        Loop
        Return True
    End Function

    Private Function ResetComm() As Boolean
        Dim myret As Boolean = True
        ' Writes 256 zero bytes; the line counts as resynchronised only if the device then answers
        ' with a zero byte.
        RaiseEvent Noise()
        If myret Then
            Dim i As Integer
            For i = 0 To 255
                Try
                    Comm1.WriteByte(0)
                Catch ex As Exception
                    myret = False
                End Try
            Next i
        End If
        If myret Then
            Try
                If Comm1.ReadByte() <> 0 Then myret = False
            Catch ex As Exception
                myret = False
            End Try
        End If
        Return myret
    End Function

    Public Function RiceviDati(CodiceComando As troCOMMANDS) As Boolean
        buffTX(0) = 1
        buffTX(1) = CodiceComando
        Return InviaRicevi()
    End Function

    Public Function InviaDati() As Boolean
        Dim myret As Boolean = InviaRicevi()
        ' The caller must put the payload count in buffTX(0) and the payload from buffTX(1).
        ' Success needs a reply of exactly one data byte equal to 1.
        Return myret And (buffRX(0) = 1) And (buffRX(1) = 1)
    End Function

    Public Function Comando(CodiceComando As troCOMMANDS) As Boolean
        buffTX(0) = 1
        buffTX(1) = CodiceComando
        Dim myret As Boolean = InviaRicevi()
        ' Same success rule as InviaDati: one data byte equal to 1.
        Return myret And (buffRX(0) = 1) And (buffRX(1) = 1)
    End Function

    Public Function InviaRicevi() As Boolean
        Dim myret As Boolean
        Dim i As Integer, uChk As Long, uIC As Byte, tentativo As Integer
        buffRX(0) = 0
        uChk = 0
        ' For cmd01, [1,1] becomes length 2 with checksum (2+1) And 255 = 3, so 2,1,3 is sent. A
        ' sum of 0 mod 256 is sent as 1.
        buffTX(0) = buffTX(0) + 1
        For i = 0 To (buffTX(0) - 1)
            uChk = uChk + buffTX(i)
        Next i
        uChk = uChk And 255
        If uChk = 0 Then uChk = 1
        buffTX(buffTX(0)) = uChk
        For tentativo = 1 To 4
            myret = True
            If myret Then
                Try
                    Comm1.WriteBytes(buffTX, (buffTX(0) + 1))
                Catch ex As Exception
                    myret = False
                End Try
            End If
            If myret Then
                Try
                    ' Reads the echoed frame plus one byte, uIC, giving how many bytes still
                    ' follow (data plus checksum); uIC must be 1-50.
                    Comm1.ReadBytes(buffRX, (buffTX(0) + 1 + 1))
                Catch ex As Exception
                    myret = False
                End Try
            End If
            If myret Then
                For i = 0 To buffTX(0)
                    If buffTX(i) <> buffRX(i) Then myret = False
                Next i
            End If
            If myret Then
                uIC = buffRX(buffTX(0) + 1)
                If uIC < 1 Or uIC > 50 Then myret = False
            End If
            If myret Then
                Try
                    Comm1.ReadBytes(buffRX, uIC)
                Catch ex As Exception
                    myret = False
                End Try
            End If
            If myret Then
                uChk = uIC
                ' The second read filled buffRX from index 0, so every byte is shifted up by one.
                ' The data then start at buffRX(1) and the checksum lands at buffRX(uIC). The
                ' expected checksum is uIC plus all the data bytes, for example uIC = 3 for two
                ' data bytes.
                buffRX(uIC) = buffRX(uIC - 1)
                For i = (uIC - 1) To 1 Step -1
                    buffRX(i) = buffRX(i - 1)
                    uChk = uChk + buffRX(i - 1)
                Next
                buffRX(0) = uIC
                uChk = uChk And 255
                If uChk = 0 Then uChk = 1
                If uChk <> buffRX(uIC) Then myret = False
            End If
            'Verifiche complete. Adesso che sono riuscito a ricevere il messaggio lo imposto all'interno
            If myret Then
                ' Leaves buffRX(0) as the number of data bytes, not counting the checksum.
                buffRX(0) = buffRX(0) - 1
                Exit For
            Else
                ' A failed resynchronisation ends the retries; otherwise up to four attempts are
                ' made.
                If ResetComm() = False Then Exit For
            End If
            Try
                ' Reached only after a failed attempt, since success exits the loop first. It
                ' drains leftover bytes, and a timeout here is ignored.
                Comm1.ReadBytes(buffRX, 250)
            Catch ex As Exception
            End Try
        Next
        Return myret
    End Function
    Public ReadOnly Property UpdateMode As Boolean
        Get
            Return _UpdateMode
        End Get
    End Property
    Public ReadOnly Property MemoryError() As Boolean
        Get
            Return _MemoryError
        End Get
    End Property
    Public ReadOnly Property NoNVRam() As Boolean
        Get
            Return _SenzaNVRAM
        End Get
    End Property
    Public ReadOnly Property InstrumentType As Integer
        Get
            Return _Protocol
        End Get
    End Property
    Public ReadOnly Property SupportedCommands As Integer
        Get
            Return _Extensions
        End Get
    End Property
    ''' <summary>
    ''' Each member's value equals the decimal number in its name, e.g. cmd20 = &amp;H14 = 20.
    ''' </summary>
    Public Enum troCOMMANDS
        cmd01 = 1
        cmd12 = &HC
        cmd13 = &HD
        cmd14 = &HE
        cmd15 = &HF
        cmd18 = &H12
        cmd20 = &H14
        cmd24 = &H18
        cmd25 = &H19
        cmd26 = &H1A
        cmd34 = &H22
    End Enum
End Class
