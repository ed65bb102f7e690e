Public Class TRO1updater

    Event Errore(ByVal Tipo As Integer)
    Event StartTransfer(ByVal Size As Integer)
    ''' <summary>
    ''' Handlers may set Annulla to True to cancel the transfer.
    ''' </summary>
    Event UpdateTransfer(ByVal Trasfered As Integer, ByRef Annulla As Boolean)
    Event EndTransfer(ByVal Eseguito As Boolean)

    Dim WithEvents Comm1 As New CommLibrary.GenericComm
    Dim ByteTrasferiti As Integer
    Dim Versione As Int16

    Dim Esegui As Boolean
    ''' <summary>
    ''' Holds 513 bytes. The largest packet built is 64 encoded data bytes.
    ''' </summary>
    Dim Pacchetto(512) As Byte
    Dim dimPacchetto As Integer

    Public Function ApriComunicazione(ByVal Porta As String) As Boolean
        Dim Parametri() As String

        ' Porta must start with "COM" or "IP:"; anything else returns False.
        If Mid(Porta, 1, 3) = "COM" Then
            Try
                'apro la porta seriale a 115200 Baud senza controllo di flusso
                Comm1.ReadTimeout = 50
                Comm1.Open(Porta, 115200, 8, IO.Ports.StopBits.One, IO.Ports.Parity.None)
            Catch ex As Exception
                ApriComunicazione = False
                Exit Function
            End Try
        ElseIf Mid(Porta, 1, 3) = "IP:" Then
            ' Expects "IP:<address>:<port>". A missing port makes Parametri(1) throw inside the
            ' Try, so the call returns False.
            Parametri = Split(Mid(Porta, 4), ":")
            Try
                Comm1.ReadTimeout = 500
                Comm1.Connect(Net.IPAddress.Parse(Parametri(0)), Val(Parametri(1)))
            Catch ex As Exception
                ApriComunicazione = False
                Exit Function
            End Try
        Else
            ApriComunicazione = False
            Exit Function
        End If

        'ok, sono collegato, svuoto il buffer di input
        Try
            Comm1.DiscardInBuffer()
            ApriComunicazione = True
        Catch ex As Exception
            ApriComunicazione = False
        End Try
    End Function

    'metodo per chiudere la comunicazione
    Public Function ChiudiComunicazione() As Boolean
        Try
            Comm1.Close()
            ChiudiComunicazione = True
        Catch ex As Exception
            ChiudiComunicazione = False
        End Try
    End Function

    Private Sub FirstByte(ByVal First As Byte)
        Pacchetto(0) = First
        dimPacchetto = 1
    End Sub

    Private Sub AddByte(ByVal NewByte As Byte)
        Pacchetto(dimPacchetto) = NewByte
        dimPacchetto += 1
    End Sub

    ''' <summary>
    ''' Only the three low bytes are sent, least significant first on a little-endian host. Higher
    ''' bits are dropped.
    ''' </summary>
    Private Sub AddAddress(ByRef Indirizzo As Integer)
        Dim Appo() As Byte = BitConverter.GetBytes(Indirizzo)

        AddByte(Appo(0))
        AddByte(Appo(1))
        AddByte(Appo(2))
    End Sub

    ''' <summary>
    ''' dimPacchetto is cleared whether or not the write succeeds, so no stale bytes are sent again.
    ''' </summary>
    Private Function InviaPacchetto() As Boolean
        Try
            Comm1.WriteBytes(Pacchetto, dimPacchetto)
            dimPacchetto = 0
            InviaPacchetto = True
        Catch ex As Exception
            dimPacchetto = 0
            InviaPacchetto = False
        End Try
    End Function

    '----------------------- Metodi Privati per comunicazione banale  -----------------------
    Private Function InviaByte(ByVal Valore As Byte, Optional ByVal IgnoraErrori As Boolean = False) As Boolean
        Try
            Comm1.WriteByte(Valore)
            InviaByte = True
        Catch ex As Exception
            If Not (IgnoraErrori) Then
                RaiseEvent Errore(1)
            End If
            InviaByte = False
        End Try
    End Function

    Private Function RiceviByte(ByRef Valore As Byte) As Boolean
        Try
            Valore = Comm1.ReadByte
            RiceviByte = True
        Catch ex As Exception
            RiceviByte = False
        End Try
    End Function

    Private Function RiceviOK() As Boolean
        Dim Valore As Byte

        If RiceviByte(Valore) Then
            ' Any reply other than 1, or no reply at all, counts as failure.
            Return Valore = 1
        Else
            Return False
        End If
    End Function

    Private Function SvuotaBuffer() As Boolean
        Try
            Comm1.DiscardInBuffer()
        Catch ex As Exception

        End Try
        Return True
    End Function
    '----------------------- fine parte privata comunicazione -----------------------

    'funzioni di supporto 

    Private Function GetVersione() As Byte
        ' Sends 123 and takes the first byte back as the code. After 5 failed tries it raises
        ' Errore(2) and returns 0.
        Dim CodeVersione As Byte

        'tento per 5 volte il collegamento con lo strumento
        For Tentativi As Byte = 1 To 5

            If InviaByte(123) Then
                'se inviato, aspetto che mi mandi la versione
                If RiceviByte(CodeVersione) Then
                    Return CodeVersione
                End If
            End If

            'altrimenti riprovo, dopo aver svuotato il buffer
            SvuotaBuffer()
        Next

        RaiseEvent Errore(2)

        'nessuna risposta
        Return 0
    End Function

    ''' <summary>
    ''' Appends the address to the command already started in Pacchetto, sends it and requires a
    ''' reply of 1.
    ''' </summary>
    Private Function SendIndirizzo(ByRef Indirizzo As Integer) As Boolean
        AddAddress(Indirizzo)
        If InviaPacchetto() Then
            If RiceviOK() Then Return True
        End If
        Return False
    End Function

    Private Function Decodifica(ByRef Linea As String) As String

        ' Lines of these seven lengths have their characters reordered at fixed positions. Any
        ' other length is returned unchanged.
        If Len(Linea) = 8 Then
            'IntelHex32
            Return Mid(Linea, 8, 1) + Mid(Linea, 1, 2) + Mid(Linea, 3, 5)
        ElseIf Len(Linea) = 7 Then
            'IntelHex8R
            Return Mid(Linea, 3, 5) + Mid(Linea, 1, 2)
        ElseIf Len(Linea) = 11 Then
            'IntelHex16Rw 
            Return Mid(Linea, 3, 4) + Mid(Linea, 1, 2) + Mid(Linea, 7, 5)
        ElseIf Len(Linea) = 12 Then
            'IntelHex24R
            Return Mid(Linea, 4, 1) + Mid(Linea, 1, 3) + Mid(Linea, 10, 3) + Mid(Linea, 5, 5)
        ElseIf Len(Linea) = 13 Then
            'IntelHex32RW
            Return Mid(Linea, 4, 4) + Mid(Linea, 8, 5) + Mid(Linea, 1, 3) + Mid(Linea, 13, 1)
        ElseIf Len(Linea) = 15 Then
            'IntelHex64RW 
            Return Mid(Linea, 9, 7) + Mid(Linea, 1, 7) + Mid(Linea, 8, 1)
        ElseIf Len(Linea) = 16 Then
            'IntelHex64R
            Return Mid(Linea, 10, 7) + Mid(Linea, 1, 7) + Mid(Linea, 8, 2)
        End If

        Return Linea
    End Function

    ''' <summary>
    ''' Erases from Indirizzo with command 14, which must be answered with 1, then verifies each
    ''' CheckSize chunk with command 18.
    ''' </summary>
    Private Function EraseBanco(ByRef Indirizzo As Integer, ByVal EraseSize As Int16, ByVal CheckSize As Int16) As Boolean
        Dim Valore(0) As Byte
        Dim Check As Integer
        Dim Risposta As Boolean

        Try
            ' Stale input is dropped so that it cannot be read as the reply to command 14.
            Comm1.DiscardInBuffer()
        Catch ex As Exception

        End Try

        'eseguo 14 solo "admin"
        FirstByte(14)

        If SendIndirizzo(Indirizzo) = False Then
            Return False
        End If

        Risposta = False
        Try
            For i As Byte = 0 To Valore.Length - 1 Step 1
                Valore(i) = Comm1.ReadByte
            Next
            Risposta = Valore(0) = 1
        Catch ex As Exception

        End Try

        If Risposta = False Then
            Return False
        End If


        ' There is one check per CheckSize addresses. With the sizes WriteCode passes, that is 8
        ' checks (512 / 64 or 64 / 8).
        For Appo As Integer = 0 To (EraseSize / CheckSize) - 1 Step 1

            ' Every check must return the low byte of CheckSize * 255: 0xC0 for 64 (16320) and
            ' 0xF8 for 8 (2040).
            Check = ((CheckSize * 255)) And 255

            FirstByte(18)
            If SendIndirizzo(Indirizzo + (CheckSize * Appo)) = False Then
                Return False
            End If

            Try
                For i As Byte = 0 To Valore.Length - 1 Step 1
                    Valore(i) = Comm1.ReadByte
                Next
                If Valore(0) <> Check Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        Next

        EraseBanco = True
    End Function

    'funzioni per WriteCode

    Private Sub AddByteCodificato(ByRef Valore As Byte, ByRef Indice As Int16)
        ' Encodes one data byte: the 64 bit is flipped when Indice mod 4 is 0 or 3, the byte is
        ' rotated right by one bit, then the 4 bit is flipped. Example: 0x41 at Indice 0 becomes
        ' 0x01, rotates to 0x80 and is sent as 0x84.
        Dim Static_Byte As Int16

        Static_Byte = Valore

        'in base alla posizione del byte nella trama inverto il bit 64
        If ((8 - Indice) And 2) = 0 Then

            Static_Byte = Static_Byte Xor 64

        End If

        'se il risultato dell'operazione precedente e' dispari, aggiungo 255
        If ((Static_Byte And 1) <> 0) Then

            ' Adding 255 to an odd value makes it even, so the halving below is exact and the low
            ' bit comes back as the 128 bit: 0x03 gives 258 / 2 = 0x81.
            Static_Byte += 256
            Static_Byte -= 1
        End If

        'lo divido per due
        Static_Byte = Static_Byte / 2

        'lo inverto per non confondere i dati da "Transfer data" con i dati dei parametri di
        'iniziallizazione
        Static_Byte = Static_Byte Xor 4

        'infine aggiungo il contenuto da mandare al buffer complessivo

        AddByte(Static_Byte)


    End Sub

    ''' <summary>
    ''' Writes the file in one of two passes: False writes the lines from &amp;H800 + TBufferSize
    ''' upward, True writes the block starting at &amp;H800. Returns False on a version mismatch, a
    ''' cancel, a gap inside a write group or any failed reply. File number 1 is closed on return.
    ''' </summary>
    Private Function WriteCode(ByVal NomeFile As String, ByVal UltimoBanco As Boolean) As Boolean
        Dim Line As String = ""
        Dim TrovatoI As Int16
        Dim TrovatoF As Int16
        Dim Indirizzo As Integer
        Dim IndiceWord As Integer = 0
        Dim LoByte As Int16
        Dim HiBytes As Int16
        Dim IndirizzoInit As Integer
        Dim Checksum As Integer
        Dim appo As Boolean = True
        Dim DaPassare As Boolean
        Dim TBufferSize As Int16 = 1024
        Dim TEraseSize As Int16 = 64
        Dim TCheckSize As Int16 = 64
        Dim ByteIn(0) As Byte
        Dim YieldEnd As ULong = 0
        Dim Annulla As Boolean = False

        'svuoto il buffer di input
        SvuotaBuffer()

        'vedo la versione del TRO2
        Versione = GetVersione()

        ' Each call, and so each pass, queries the version again and re-reads the header from the
        ' start of the file. A version of 0 means no reply.
        If Versione > 0 Then

            'apro il file
            ' It is closed first, in case an update that stopped on an exception left it open.
            FileClose(1)
            FileOpen(1, NomeFile, OpenMode.Input)

            'prendo la prima linea
            Line = LineInput(1)

            'se trovo 151 sono compatibile con i TRO2 versione 140 e 141
            If Line = "151" Then

                appo = Versione = 140 Or Versione = 141

                ' 151 and 152 use a 64-byte buffer with 8-byte erase and check groups. The other
                ' headers use 512 and 64.
                TBufferSize = 64
                TEraseSize = 8
                TCheckSize = 8


                'se trovo 152 sono compatibile con i nuovi TRO2 versione 143, ma non compatibili con resto del mondo
            ElseIf Line = "152" Then

                appo = Versione = 143

                TBufferSize = 64
                TEraseSize = 8
                TCheckSize = 8


            ElseIf Line = "153" Then
                'versione di TRO3
                appo = Versione = 144

                TBufferSize = 512
                TEraseSize = 64
                TCheckSize = 64

            ElseIf Line = "174" Then
                appo = Versione = 145

                TBufferSize = 512
                TEraseSize = 64
                TCheckSize = 64

            ElseIf Line = "175" Then
                appo = Versione = 146

                TBufferSize = 512
                TEraseSize = 64
                TCheckSize = 64

            ElseIf Line = "176" Then
                appo = Versione = 147

                TBufferSize = 512
                TEraseSize = 64
                TCheckSize = 64

            Else
                'se qualunque altra stringa, errore
                appo = False
            End If

            'se non e' corretto avviso l'utente
            If appo = False Then
                ' Versione keeps bit 7, so the tested codes 140 to 147 include it. Only the low
                ' seven bits are shown here, so 140 appears as 12.
                MsgBox("The update file was not created for this instrument." & Chr(13) & Chr(10) & "The code of the instrument is " & (Versione And 127), MsgBoxStyle.Exclamation, My.Application.Info.AssemblyName)
            End If

        Else
            'nessuna risposta dallo strumento
            appo = False
            If appo = False Then
                MsgBox("Communication error", MsgBoxStyle.Exclamation, My.Application.Info.AssemblyName)
            End If
        End If

        'se file corretto inizio il programma
        If appo = True Then

            ' The first pass erases the block at &H800 before anything else, and only the second
            ' pass writes it. If the first pass fails, that block stays erased.
            If Not (UltimoBanco) Then
                appo = EraseBanco(&H800, TBufferSize, TCheckSize)
            End If

            If appo = True Then

                'ok ho passato la fase preliminare,
                'inizio a programmare

                Do
                    If EOF(1) Then
                        'se finito file scrivo il buffer nel caso sia incompleto
                        If IndiceWord = 0 Then
                            'esco e trasferisco il file
                            Exit Do
                        Else
                            'scrivo per sicurezza due linee dopo
                            ' The padding goes two addresses past the last word written, which in
                            ' the second pass need not be the last line read.
                            Indirizzo = IndirizzoInit + (((IndiceWord - 1) And ((TEraseSize / 2) - 1)) * 2) + 2
                            ' TrovatoI = -1 marks a padding word, since InStr never returns a
                            ' negative value. Each time round, one 0xFF, 0xFF word is added two
                            ' addresses on, which fills the buffer until IndiceWord wraps to 0.
                            TrovatoI = -1
                            DaPassare = True
                        End If
                    Else
                        'leggo la linea se non ho finito
                        Line = LineInput(1)
                        'Riformatto la stringa lunga!!!
                        Line = Decodifica(Line)

                        TrovatoI = InStr(1, Line, ":")
                        ' A blank line, or one without an address, is skipped.
                        If TrovatoI = 0 Then Continue Do

                        'spezzo la linea dei due punti
                        Indirizzo = Val(Mid(Line, 1, TrovatoI - 1))

                        'se sono nel settore desiderato lo incremento
                        'quindi questo controllo viene effettuato dopo l'assegnamento
                        'del prossimo indirizzo
                        DaPassare = Indirizzo >= (&H800 + TBufferSize)

                        'se e' l'ultimo banco
                        If (UltimoBanco) Then
                            DaPassare = Not (DaPassare)
                        End If

                        If DaPassare Then

                            'salvo lo stato
                            ByteTrasferiti += Len(Line) + 2
                            ' Progress is reported in hundreds of bytes, the same unit as
                            ' StartTransfer. Setting Annulla in the handler stops the loop and
                            ' WriteCode returns False.
                            RaiseEvent UpdateTransfer(ByteTrasferiti / 100, Annulla)

                            If Annulla Then
                                appo = False
                                Exit Do
                            End If
                        End If

                        If UltimoBanco Then
                            ' The second pass writes only lines inside [&H800, &H800 +
                            ' TBufferSize). Lines below &H800 were counted above but are never
                            ' sent.
                            DaPassare = (Indirizzo < (&H800 + TBufferSize)) And (Indirizzo >= &H800)
                        Else

                            'ignorare le righe da YieldEnd in poi
                            If YieldEnd > 0 Then
                                If Not (Indirizzo < YieldEnd) Then
                                    DaPassare = False
                                End If
                            End If
                        End If
                    End If

                    If (DaPassare) Then

                        ' A new erase group starts here with its first word's address and a zeroed
                        ' checksum. Later words of the group are taken to lie at IndirizzoInit + 2
                        ' per word, because groups are counted in words, not by the address read.
                        If (IndiceWord And ((TEraseSize / 2) - 1)) = 0 Then
                            IndirizzoInit = Indirizzo
                            Checksum = 0
                        End If

                        'All'inizio cancello qualunque cosa capiti
                        If IndiceWord = 0 Then
                            If appo Then

                                appo = False

                                For i = 1 To 4 Step 1
                                    If EraseBanco(Indirizzo, TBufferSize, TCheckSize) Then
                                        appo = True
                                        Exit For
                                    Else
                                        appo = appo
                                    End If
                                Next

                            End If
                        End If

                        ' A group is written from its first address on, so a gap inside it fails
                        ' the update rather than shifting the words after it.
                        If Indirizzo <> (IndirizzoInit + ((IndiceWord And ((TEraseSize / 2) - 1)) * 2)) Then
                            appo = False
                        End If

                        'se e' il primo byte mando l'indirizzo dove scrivere
                        If (IndiceWord And ((TCheckSize / 2) - 1)) = 0 Then

                            ' Command 16 and the 3-byte address go out as their own write and must
                            ' be answered with 1. InviaPacchetto then empties Pacchetto, so the
                            ' encoded data bytes that follow start at index 0 and go out as a
                            ' second write at the end of the group.
                            FirstByte(16)
                            'inserisco l'indirizzo per la scrittura
                            If appo = True Then appo = SendIndirizzo(Indirizzo)

                        End If

                        If TrovatoI = -1 Then
                            'se finite le linee
                            LoByte = &HFF
                            HiBytes = &HFF
                        Else
                            'razionalizzo la stringa
                            TrovatoF = InStr(TrovatoI + 1, Line, ":")

                            ' The length includes the second colon; Val stops reading there.
                            LoByte = Val(Mid(Line, TrovatoI + 1, TrovatoF - TrovatoI))
                            HiBytes = Val(Mid(Line, TrovatoF + 1))

                        End If

                        'sposto la word del tro2 che ha due byte sovrapposti

                        'mando la prima word
                        AddByteCodificato(LoByte And 255, IndiceWord * 2 + 0)

                        'e la seconda
                        AddByteCodificato(HiBytes And 255, IndiceWord * 2 + 1)

                        'parita' del pacchetto

                        LoByte *= 2

                        'se supera il byte riporto il bit alto in fondo
                        If LoByte And &H100 Then
                            LoByte += 1
                            LoByte -= 256
                        End If

                        'inverto il bit 32
                        LoByte = LoByte Xor &H20

                        'stesso codice del byte prima

                        HiBytes *= 2

                        If HiBytes And &H100 Then HiBytes += 1 : HiBytes -= 256

                        HiBytes = HiBytes Xor &H20

                        ' Only the low byte of this sum is compared with the reply to command 18.
                        Checksum += LoByte And 255
                        Checksum += HiBytes And 255

                        IndiceWord += 1

                        ' After TCheckSize / 2 words, which is TCheckSize encoded bytes, the data
                        ' write is sent and the device must answer 1.
                        If (IndiceWord And ((TCheckSize / 2) - 1)) = 0 Then
                            'finito calcolo checksum
                            'mando il pacchetto se e' il caso
                            If appo Then appo = InviaPacchetto()

                            If appo Then
                                appo = False

                                'aspetto il Ok del comando
                                Try
                                    For i As Byte = 0 To ByteIn.Length - 1 Step 1
                                        ByteIn(i) = Comm1.ReadByte
                                    Next
                                    appo = (ByteIn(0) = 1)

                                    If appo = False Then
                                        appo = False
                                    End If

                                Catch ex As Exception

                                End Try

                            End If

                            If appo = False Then
                                appo = False
                            End If

                        End If

                        ' After TEraseSize / 2 words, command 18 asks for the checksum of the
                        ' block at IndirizzoInit. With the sizes set from the header, TCheckSize
                        ' equals TEraseSize, so the data has already been sent above.
                        If (IndiceWord And ((TEraseSize / 2) - 1)) = 0 Then

                            'vedo se devo rimandare l'indirizzo iniziale
                            'lo faccio solo se il banco tocca i bordi finali del buffer di processazione
                            If (IndiceWord And ((TBufferSize / 2) - 1)) = 0 Then IndiceWord = 0

                            'risistemo il "checksum" per il zenratia
                            Checksum = Checksum And &HFF
                            If appo Then
                                FirstByte(18)
                                appo = SendIndirizzo(IndirizzoInit)
                            End If

                            If appo = False Then appo = False

                            If appo Then
                                appo = False
                                'aspetto il Ok del check dato da Admin
                                Try
                                    For i As Byte = 0 To ByteIn.Length - 1 Step 1
                                        ByteIn(i) = Comm1.ReadByte
                                    Next
                                    appo = (ByteIn(0) = Checksum)

                                    If appo = False Then appo = False

                                Catch ex As Exception
                                End Try
                            End If

                        End If


                        If appo = False Then
                            'se qualche errore esco
                            Exit Do
                        End If


                    End If
                Loop
            End If
        End If
        FileClose(1)
        Return appo
    End Function

    ''' <summary>
    ''' Resets through TRO1protocol, then repeats until the version has bit 7 set, prompting the
    ''' user while it is clear, including when there is no reply (0). Cancel returns False with no
    ''' message and no events. Once bit 7 is set, both WriteCode passes run in order and byte 12 is
    ''' sent last.
    ''' </summary>
    Function ScriviFirmwareCPU(ByVal Porta As String, ByVal NomeFile As String, Optional ByVal TieniSetup As Boolean = False) As Boolean
        Dim Flunghezza As Integer
        Dim Ver As Int16
        Dim Risultato As Boolean = False
        Dim Ricevuto(0) As Byte

        If NomeFile <> "" Then
            'controllo i bytes
            Flunghezza = FileLen(NomeFile)
            If Flunghezza = 0 Then
                MsgBox("Wrong or empty file", MsgBoxStyle.Exclamation, My.Application.Info.AssemblyName)
            Else

                'svuoto il Trofiltro
                Dim TC As New TRO1protocol
                If TC.ApriComunicazione(Porta) Then
                    TC.ResetDevice()
                    TC.ChiudiComunicazione()
                End If

                'apro la comunicazione con lo strumento
                Do

                    ScriviFirmwareCPU = ApriComunicazione(Porta)

                    If ScriviFirmwareCPU Then
                        'verifico la versione
                        Ver = GetVersione()
                    End If


                    If ScriviFirmwareCPU Then
                        'se apre la porta
                        'se versione del programmatore
                        If (Ver And 128) = 0 Then
                            'chiedo l'ok per far partire il programmatore
                            ChiudiComunicazione()
                            If vbOK = MsgBox("Turn on the instrument and connect within five seconds", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, My.Application.Info.AssemblyName) Then
                            Else
                                Risultato = True
                                ScriviFirmwareCPU = False
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

                If Risultato = False Then
                    If ScriviFirmwareCPU Then

                        'avvio trasferimento
                        RaiseEvent StartTransfer(Flunghezza / 100)

                        'versione setup corretta
                        If (Ver And 128) <> 0 Then
                            ScriviFirmwareCPU = True
                            Esegui = True
                            ByteTrasferiti = 0
                            If ScriviFirmwareCPU = True Then ScriviFirmwareCPU = WriteCode(NomeFile, False)
                            If ScriviFirmwareCPU = True Then ScriviFirmwareCPU = WriteCode(NomeFile, True)
                            If ScriviFirmwareCPU = True Then ScriviFirmwareCPU = InviaByte(12)

                            If ScriviFirmwareCPU = False Then
                                RaiseEvent Errore(4)
                                MsgBox("Failled", MsgBoxStyle.Exclamation, My.Application.Info.AssemblyName)
                            End If
                            'versione setup troppo vecchia
                        ElseIf Ver > 0 Then
                            RaiseEvent Errore(5)
                            MsgBox("Communication error", MsgBoxStyle.Exclamation, My.Application.Info.AssemblyName)
                        End If

                        'chiudere la comunicazione
                        ChiudiComunicazione()

                        RaiseEvent EndTransfer(ScriviFirmwareCPU)
                    Else
                        'chiudo la comunicazione
                        ChiudiComunicazione()

                        'stampo errore sulle due condizioni
                        MsgBox("Communication error", MsgBoxStyle.Exclamation, My.Application.Info.AssemblyName)

                    End If
                End If
            End If
        End If
    End Function


End Class
