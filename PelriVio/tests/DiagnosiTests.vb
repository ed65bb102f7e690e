Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms

''' <summary>
''' Diagnosis and update mode through FDiagnosi, ZENRATIA and the instrument stand-in on
''' 127.0.0.1:1001 (over USB through the FTDI stand-in's MR4001).
''' </summary>
<Collection("Instrument")>
Public Class DiagnosiTests

    ''' <summary>
    ''' Both ports must show identical data, so the IP and USB paths have to reach the same
    ''' instrument contents.
    ''' </summary>
    <Theory>
    <InlineData("IP:127.0.0.1:1001")>
    <InlineData("USB:MR4001")>
    Public Sub DiagnosisShowsTheInstrument(Porta As String)
        Using F As New FDiagnosi With {.CommPort = Porta}
            F.Show()
            Assert.Equal("Diagnosis - PRESS LINE 4", F.Text)
            Assert.Equal("4.12", F.lblVersioneCPU.Text)
            Assert.Equal("1.50", F.lblVersioneEnco.Text)
            Assert.Equal("2.00", F.lblVersioneADC.Text)
            ' "25-16" matches the command 1 reply {16, 25}: ReadProtocol keeps 25 as the type and
            ' 16 as the command count.
            Assert.Equal("25-16", F.lblProtocollo.Text)
            ' The split ends in one empty element, so the label text must end with a newline. Trim
            ' removes any padding inside each line.
            Assert.Equal({"Press 1", "0-10V analog input #1", "0-20mA analog input #1A", "Press 2", "Time", "2mV/V analog input (load cell) #2", ""},
                         F.lblMisure.Text.Split({vbNewLine}, StringSplitOptions.None).Select(Function(l) l.Trim()).ToArray())
            Assert.Equal("0-20mA #1A", F.InputAnalog1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NothingAnsweringClosesTheDiagnosis()
        ' Answers with OK the message box that appears when no reply comes from port 1009. Without
        ' it, Show would block.
        Dim T = ProfileTests.Rispondi(DialogResult.OK)
        Using F As New FDiagnosi With {.CommPort = "IP:127.0.0.1:1009"}
            F.Show()
            T.Stop()
            ' The form must have closed itself while Show was still running.
            Assert.False(F.Visible)
            Assert.False(F.Text.StartsWith("Diagnosis - "))
        End Using
    End Sub

    <Fact>
    Public Sub FailedLockClosesTheDiagnosis()
        Dim T = ProfileTests.Rispondi(DialogResult.OK)
        ' Scarta = 18 relays every frame to the instrument on port 1001 except those whose second
        ' byte is 18, which are dropped and so never answered.
        Using Ponte As New StrumentoFinto With {.Scarta = 18}, F As New FDiagnosi With {.CommPort = Ponte.Porta}
            F.Show()
            T.Stop()
            Assert.False(F.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateModeSwitchesThroughARestart()
        Dim Tro As New ZENRATIA
        Assert.True(Tro.ApriComunicazione("IP:127.0.0.1:1001"))
        Try
            Assert.True(Tro.SetUpdateMode(True))
            Assert.True(Tro.UpdateMode)
            Dim Errore As ZENRATIA.ErrorType
            ' In update mode the configuration read must fail.
            Assert.False(Tro.LeggiConfigurazione(Errore))
            Dim Tempo = Diagnostics.Stopwatch.StartNew()
            ' A second request for the mode already set must finish within 500 ms, so no
            ' four-second pause such as ResetDevice's may happen on that path.
            Assert.True(Tro.SetUpdateMode(True))
            Assert.True(Tempo.ElapsedMilliseconds < 500)
            Assert.True(Tro.SetUpdateMode(False))
            ' The mode flags are set only when the protocol reply is read, so ReadProtocol runs
            ' again before UpdateMode is checked.
            Assert.True(Tro.ReadProtocol())
            Assert.False(Tro.UpdateMode)
            Assert.True(Tro.LeggiConfigurazione(Errore))
        Finally
            ' Runs even after a failed assertion, so the instrument shared by the "Instrument"
            ' collection is left out of update mode for the next test.
            Tro.SetUpdateMode(False)
            Tro.ChiudiComunicazione()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one byte of the stand-in's memory, then reads the configuration.
    ''' </summary>
    Private Shared Function LeggiCon(Indirizzo As Integer, Valore As Byte, Tro As ZENRATIA, Optional ByRef Errore As ZENRATIA.ErrorType = 0) As Boolean
        ' Each call opens and closes its own session, so every write is followed by a read on a
        ' fresh connection.
        Assert.True(Tro.ApriComunicazione("IP:127.0.0.1:1001"))
        Try
            Assert.True(Tro.WritePRamBytes(Indirizzo, 1, {Valore}))
            Return Tro.LeggiConfigurazione(Errore)
        Finally
            Tro.ChiudiComunicazione()
        End Try
    End Function

    <Fact>
    Public Sub ConfigurationChecksMarkerVersionTransducersAndBorderPoints()
        Dim Errore As ZENRATIA.ErrorType
        Dim Tro As New ZENRATIA
        Try
            ' 54 at address 3 is refused with badMemType. The next call puts back 53 and ignores
            ' the result.
            Assert.False(LeggiCon(3, 54, Tro, Errore))
            Assert.Equal(ZENRATIA.ErrorType.badMemType, Errore)
            LeggiCon(3, 53, Tro)
            Assert.False(LeggiCon(5, 4, Tro, Errore))
            Assert.Equal(ZENRATIA.ErrorType.badPCMemType, Errore)
            LeggiCon(5, 2, Tro)
            ' Both &H0 and &H99 at address 526 must give the same channels as each other.
            For Each Trasduttori As Byte In {&H0, &H99}
                Assert.True(LeggiCon(500 + 26, Trasduttori, Tro))
                Assert.Equal(ZENRATIA.Transducers.Potentiometer1, Tro.CanalForX(1))
                Assert.Equal(ZENRATIA.Transducers.LoadCell1, Tro.CanalForY(1))
            Next
            LeggiCon(500 + 26, &H56, Tro)
            ' At address 446, 14 fails the read and 15 is accepted.
            Assert.False(LeggiCon(400 + 30 + 16, 14, Tro))
            LeggiCon(400 + 30 + 16, 15, Tro)
            ' A value measure whose transducer code is past the calibrated ones falls back to 1.
            LeggiCon(500 + 24, 9, Tro)
            Assert.True(LeggiCon(500 + 2, MeasureType.PEAKTOPEAK, Tro))
            Assert.Equal(ZENRATIA.Transducers.Potentiometer1, Tro.CanalForY(1))
        Finally
            LeggiCon(500 + 2, MeasureType.PRESS, Tro)
            LeggiCon(500 + 24, 0, Tro)
            LeggiCon(3, 53, Tro)
            LeggiCon(5, 2, Tro)
            LeggiCon(500 + 26, &H56, Tro)
            Assert.True(LeggiCon(400 + 30 + 16, 15, Tro))
        End Try
    End Sub

    ''' <summary>
    ''' An instrument link on a port of its own that answers commands 1 and 12 with the given data,
    ''' with a wrong checksum when Guasta is set. With Scarta set, it carries frames to the
    ''' instrument stand-in and back instead, and drops those of that command.
    ''' </summary>
    Private Class StrumentoFinto
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the system pick a free port, which Porta then reports.
        ''' </summary>
        Private ReadOnly Socket As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Private ReadOnly Strumento As New IPEndPoint(IPAddress.Loopback, 1001)
        Public Guasta As Boolean
        Public Info As Byte()
        Public Scarta As Byte

        Public Sub New()
            ' A background thread cannot keep the test process alive. Dispose closes the socket,
            ' Receive then throws, and the Catch blocks end the loop.
            Dim Risponde As New Threading.Thread(AddressOf Rispondi) With {.IsBackground = True}
            Risponde.Start()
        End Sub

        Public ReadOnly Property Porta As String
            Get
                Return "IP:127.0.0.1:" & CType(Socket.Client.LocalEndPoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Rispondi()
            Dim Programma As IPEndPoint = Nothing
            Try
                Do
                    Dim Da As IPEndPoint = Nothing
                    Dim Dati = Socket.Receive(Da).ToList()
                    ' Relay mode forwards instrument replies to the last sender seen. Other frames
                    ' go to the instrument unless their command byte, Dati(1) as buffTX(1) in
                    ' TRO1protocol, equals Scarta.
                    If Scarta <> 0 Then
                        If Da.Equals(Strumento) Then
                            Socket.Send(Dati.ToArray(), Dati.Count, Programma)
                        ElseIf Dati.Count < 2 OrElse Dati(1) <> Scarta Then
                            Programma = Da
                            Socket.Send(Dati.ToArray(), Dati.Count, Strumento)
                        End If
                        Continue Do
                    End If
                    ' Single bytes are sent back unchanged, so the zero written at connect and
                    ' ResetComm's zeros are read back as zero.
                    If Dati.Count > 1 Then
                        ' Command 1 gets {16, 25}. Any other command gets Info, so Info must be
                        ' set before another command arrives.
                        Dim Risposta As Byte() = If(Dati(1) = 1, {CByte(16), CByte(25)}, Info)
                        Dati.Add(CByte(Risposta.Length + 1))
                        Dati.AddRange(Risposta)
                        ' Same layout as InviaRicevi expects: echo, length, data, checksum. For
                        ' {16, 25} the length is 3 and the checksum is 16 + 25 + 3 = 44. Guasta
                        ' adds 1, so all four attempts fail the comparison.
                        Dati.Add(CByte((Risposta.Sum(Function(b) CInt(b)) + Risposta.Length + 1 + If(Guasta, 1, 0)) And 255))
                    End If
                    Socket.Send(Dati.ToArray(), Dati.Count, Da)
                Loop
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Socket.Close()
        End Sub
    End Class

    <Fact>
    Public Sub OneByteWriteReachesTheMemory()
        Dim Tro As New ZENRATIA
        Assert.True(Tro.ApriComunicazione("IP:127.0.0.1:1001"))
        Try
            ' The one-byte NVRAM write must have the same effect as the memory write used in
            ' LeggiCon. 53 is written back afterwards.
            Assert.True(Tro.WriteNVRam1Byte(3, 54))
            Assert.False(Tro.LeggiConfigurazione(Nothing))
        Finally
            Tro.WriteNVRam1Byte(3, 53)
            Tro.ChiudiComunicazione()
        End Try
    End Sub

    <Fact>
    Public Sub ReplyWithBadChecksumFails()
        Using Finto As New StrumentoFinto With {.Guasta = True}
            Assert.False(New ZENRATIA().ApriComunicazione(Finto.Porta))
        End Using
    End Sub

    <Fact>
    Public Sub InfoBlockWithPlainAdcVersion()
        ' The configuration read must fail on this reply, yet the version fields must still be
        ' filled from it.
        Using Finto As New StrumentoFinto With {.Info = {&H90, &H1, 0, 21}}
            Dim Tro As New ZENRATIA
            Assert.True(Tro.ApriComunicazione(Finto.Porta))
            Assert.False(Tro.LeggiConfigurazione(Nothing))
            Assert.Equal(4.0F, Tro.VersionCPU)
            Assert.Equal(0.0F, Tro.VersionEncoder)
            Assert.Equal(1.2F, Tro.VersionADC)
            Assert.False(Tro.Ingresso20mA(0))
        End Using
    End Sub

End Class
