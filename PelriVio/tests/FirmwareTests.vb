Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms

''' <summary>
''' Firmware update through TRO1updater and the instrument stand-in's programmer.
''' </summary>
<Collection("Instrument")>
Public Class FirmwareTests
    Private WithEvents Updater As New TRO1updater
    Private Eventi As New List(Of String)
    Private AnnullaAlPrimo As Boolean

    Private Sub Updater_Errore(Tipo As Integer) Handles Updater.Errore
        Eventi.Add("Errore " & Tipo)
    End Sub
    Private Sub Updater_StartTransfer(Size As Integer) Handles Updater.StartTransfer
        Eventi.Add("Start")
    End Sub
    Private Sub Updater_UpdateTransfer(Trasfered As Integer, ByRef Annulla As Boolean) Handles Updater.UpdateTransfer
        Annulla = AnnullaAlPrimo
    End Sub
    Private Sub Updater_EndTransfer(Eseguito As Boolean) Handles Updater.EndTransfer
        Eventi.Add("End " & Eseguito)
    End Sub

    ''' <summary>
    ''' Runs the update with every message box answered, and returns its result.
    ''' </summary>
    Private Function Aggiorna(Porta As String, File As String) As Boolean
        Dim T = ProfileTests.Rispondi(DialogResult.Yes)
        Try
            Return Updater.ScriviFirmwareCPU(Porta, File)
        Finally
            T.Stop()
        End Try
    End Function

    ''' <summary>
    ''' stubs/Instrument/update-174.txt holds word i at &amp;H800 + 2i, low byte (37i + 11) mod 256 and
    ''' high byte (91i + 5) mod 256, for i from 0 to 295, some lines in Decodifica's reordered forms.
    ''' </summary>
    Private Shared Function FileCampione() As String
        Dim Cartella As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(Cartella.FullName, "stubs"))
            Cartella = Cartella.Parent
        Loop
        Return Path.Combine(Cartella.FullName, "stubs", "Instrument", "update-174.txt")
    End Function

    <Fact>
    Public Sub UpdateWritesEveryWordOfTheFile()
        Dim Dump = Environment.GetEnvironmentVariable("INSTRUMENT_FLASH_DUMP")
        IO.File.WriteAllText(Dump, "")
        Assert.True(Aggiorna("IP:127.0.0.1:1001", FileCampione()))
        Assert.Equal({"Start", "End True"}, Eventi)
        ' The stand-in writes what it holds once it has the final 12, after the update returns.
        Threading.SpinWait.SpinUntil(Function() New FileInfo(Dump).Length > 0, 3000)
        Dim Attese = Enumerable.Range(0, 296).Select(Function(i) (&H800 + 2 * i) & ":" & (i * 37 + 11) Mod 256 & ":" & (i * 91 + 5) Mod 256)
        Assert.Equal(Attese, IO.File.ReadAllLines(Dump))
    End Sub

    ''' <summary>
    ''' An update file for the stand-in with word a holding the bytes a mod 256 and a \ 256, ending in
    ''' a blank line. Six-digit addresses and three-digit bytes give lines that Decodifica leaves as
    ''' they are.
    ''' </summary>
    Private Shared Function FileDi(Indirizzi As IEnumerable(Of Integer)) As String
        Dim File = Path.GetTempFileName()
        IO.File.WriteAllLines(File, {"174"}.Concat(Indirizzi.Select(Function(a) a.ToString("000000") & ":" & (a Mod 256).ToString("000") & ":" & (a \ 256).ToString("000"))).Concat({""}))
        Return File
    End Function

    <Fact>
    Public Sub ShortFirstBlockIsPaddedAndWritten()
        ' 100 words in the block at &H800, then ten above it: the second pass reads past the block
        ' and pads it at the end of the file.
        Dim Indirizzi = Enumerable.Range(0, 100).Select(Function(i) &H800 + 2 * i).Concat(Enumerable.Range(0, 10).Select(Function(i) &HA00 + 2 * i)).ToList()
        Dim File = FileDi(Indirizzi), Dump = Environment.GetEnvironmentVariable("INSTRUMENT_FLASH_DUMP")
        IO.File.WriteAllText(Dump, "")
        Dim Fatto As Boolean, Errore As Exception = Nothing
        ' On a thread of its own, so that an update that never ends fails the test.
        Dim Lavoro As New Threading.Thread(Sub()
                                               Try
                                                   Fatto = Updater.ScriviFirmwareCPU("IP:127.0.0.1:1001", File)
                                               Catch ex As Exception
                                                   Errore = ex
                                               End Try
                                           End Sub)
        Lavoro.Start()
        Dim Finito = Lavoro.Join(60000)
        If Not Finito Then Lavoro.Abort()
        IO.File.Delete(File)
        Assert.True(Finito)
        Assert.Null(Errore)
        Assert.True(Fatto)
        Threading.SpinWait.SpinUntil(Function() New FileInfo(Dump).Length > 0, 3000)
        Assert.Equal(Indirizzi.Select(Function(a) a & ":" & a Mod 256 & ":" & a \ 256), IO.File.ReadAllLines(Dump))
    End Sub

    <Fact>
    Public Sub FileForAnotherInstrumentOrWithAGapIsRefused()
        Dim File = Path.GetTempFileName()
        IO.File.WriteAllLines(File, {"151", "2048:1:2"})
        ' A word missing inside a write group.
        Dim Buco = FileDi(Enumerable.Range(0, 40).Where(Function(i) i <> 5).Select(Function(i) &HA00 + 2 * i))
        Try
            Assert.False(Aggiorna("IP:127.0.0.1:1001", File))
            Assert.False(Aggiorna("IP:127.0.0.1:1001", Buco))
            Assert.Equal({"Start", "Errore 4", "End False", "Start", "Errore 4", "End False"}, Eventi)
        Finally
            IO.File.Delete(File)
            IO.File.Delete(Buco)
        End Try
    End Sub

    <Fact>
    Public Sub EmptyFileOrNoPortStopsBeforeTransfer()
        Dim File = Path.GetTempFileName()
        Try
            Assert.False(Aggiorna("IP:127.0.0.1:1001", File))
            Assert.False(Aggiorna("COM99", FileCampione()))
            Assert.Empty(Eventi)
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub CancellingStopsTheUpdate()
        AnnullaAlPrimo = True
        Assert.False(Aggiorna("IP:127.0.0.1:1001", FileCampione()))
        Assert.Equal({"Start", "Errore 4", "End False"}, Eventi)
    End Sub

    <Fact>
    Public Sub WrongCheckByteStopsTheUpdate()
        ' A programmer that answers every check with 0 instead of the erased block's 0xC0.
        Dim Programmatore As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim Porta = CType(Programmatore.Client.LocalEndPoint, IPEndPoint).Port
        Dim Comandi As New List(Of Byte)
        Dim Risponde As New Threading.Thread(Sub()
                                                  Try
                                                      Do
                                                          Dim Da As IPEndPoint = Nothing
                                                          Dim Dati = Programmatore.Receive(Da)
                                                          Comandi.Add(Dati(0))
                                                          Dim Risposta As Byte() = If(Dati(0) = 123, {CByte(145)}, If(Dati(0) = 14, {1, 1}, If(Dati(0) = 18, {1, 0}, New Byte() {1})))
                                                          Programmatore.Send(Risposta, Risposta.Length, Da)
                                                      Loop
                                                  Catch ex As SocketException
                                                  Catch ex As ObjectDisposedException
                                                  End Try
                                              End Sub) With {.IsBackground = True}
        Risponde.Start()
        Try
            Assert.False(Aggiorna("IP:127.0.0.1:" & Porta, FileCampione()))
            Assert.Equal({"Start", "Errore 4", "End False"}, Eventi)
            Assert.DoesNotContain(CByte(16), Comandi)
        Finally
            Programmatore.Close()
        End Try
    End Sub

End Class
