' Talks to an instrument through the inherited protocol members: it identifies the device from an
' info reply, loads its configuration image and calibration into the private Setup tree, and
' exposes that tree through read-only properties. Setup is only created by ReadInfo, which
' LeggiConfigurazione calls, so every property that reads Setup needs a prior LeggiConfigurazione,
' and InitOnlineMode allocates StatoMisura after that. Configuration bytes are read and written
' through one of three paths chosen by ConfigurazioneInFlash and ConfigurazioneInPRAM: per-byte
' flash frames, direct PRAM frames, or a request header staged in the device buffer followed by a
' memory-access command. All exchanges share the buffTX and buffRX frames, and flash writes share
' the WriteBuffer, WriteAddress and WriteBufferEmpty staging state.
Option Explicit On

Imports Ricambi

''' <summary>
''' Every exchange here fills buffTX, with the count of the bytes that follow in buffTX(0) and the
''' command in buffTX(1). It then sends the frame with InviaDati, after which no reply is read, or
''' with InviaRicevi, after which buffRX(0) is checked as the count of payload bytes starting at
''' buffRX(1).
''' </summary>
Public Class ZENRATIA
    Inherits TRO1protocol
    ''' <summary>
    ''' Raised again by TRO1protocol_Noise each time the base class raises its own Noise, so callers
    ''' can subscribe on this class.
    ''' </summary>
    Public Event Noise()
    ''' <summary>
    ''' Only the Enabled state of these timers is read here: while TimerAquireUSB or TimerAquireETH
    ''' is enabled, BloccaMisura skips the lock request for TESTCYLINDER measures.
    ''' </summary>
    Private WithEvents TimerAquireUSB As New System.Windows.Forms.Timer
    Private WithEvents TimerAquireETH As New System.Windows.Forms.Timer
    Public Sub New()
    End Sub

#Region "Diagnostica"

    ''' <summary>
    ''' Eight-byte staging block for the non-flash branch of WriteFlash1; CloseWriteFlash sends it
    ''' and reads it back, and positions not written since the block was opened hold &amp;HFF.
    ''' </summary>
    Private WriteBuffer(7) As Byte
    ''' <summary>
    ''' Base address of the block being staged: 8-byte aligned in the non-flash branch of
    ''' WriteFlash1, aligned to FlashEraseBytes when set by CopyFlash.
    ''' </summary>
    Private WriteAddress As UInt32
    ''' <summary>
    ''' True when WriteBuffer holds nothing to send; WriteFlash1 clears it when it opens a block,
    ''' and CloseWriteFlash sets it when it sends one.
    ''' </summary>
    Private WriteBufferEmpty As Boolean
    ''' <summary>
    ''' Per-measure runtime state, Nothing until InitOnlineMode sizes it to NumberMeasureMax
    ''' entries.
    ''' </summary>
    Private StatoMisura As DatiStatoMisura()

#End Region

#Region "TRODati"

    Public Enum TROType
        typeUnknow = 0
        typeZENRATIA = 1
        typeTRO2OP = 2
    End Enum

    ''' <summary>
    ''' Chosen only from the hardware version that ReadInfo takes from reply byte 13 when the reply
    ''' is long enough. Below 7, including the default 0 of a short reply, the result is ZENRATIA,
    ''' so version 7 gives TRO2OP. Throws if Setup has not been created yet.
    ''' </summary>
    Public ReadOnly Property TipoStrumento As TROType
        Get
            If Setup.VersioneHardware < 7 Then
                Return TROType.typeZENRATIA
            ElseIf Setup.VersioneHardware >= 7 Then
                Return TROType.typeTRO2OP
            Else
                Return TROType.typeUnknow
            End If
        End Get
    End Property

    ''' <summary>
    ''' Eight or sixteen channels by instrument type; the MemoryType 0 branch of LeggiConfigurazione
    ''' uses it to decide how many input function bytes to copy.
    ''' </summary>
    Public ReadOnly Property InputsCount As Integer

        Get
            If TipoStrumento = TROType.typeZENRATIA Then Return 8
            If TipoStrumento = TROType.typeTRO2OP Then Return 16
            Return 0
        End Get

    End Property
    ''' <summary>
    ''' Used by the MemoryType 0 branch of LeggiConfigurazione as the number of output function
    ''' bytes to copy.
    ''' </summary>
    Public ReadOnly Property OutputsCount As Integer

        Get
            If TipoStrumento = TROType.typeZENRATIA Then Return 8
            If TipoStrumento = TROType.typeTRO2OP Then Return 16
            Return 0
        End Get

    End Property

    Public Enum MeasureType
        NOT_USED = 0
        PRESS = 1
        PEAKTOPEAK = 2
        BASIC = 3
        TESTCYLINDER = 4
        GENERIC_XY = 5
        SPEEDTEST = 6
        ELECTRICAL = 7
    End Enum

    ''' <summary>
    ''' Counts the slots whose type is not NOT_USED across all NumberMeasureMax slots, so used slots
    ''' that come after an empty one still count.
    ''' </summary>
    Public ReadOnly Property NumberMeasureEnabled As Integer
        Get
            Dim cnt As Integer
            For I = 0 To NumberMeasureMax(TipoStrumento) - 1
                If Setup.Misura(I).Tipo <> MeasureType.NOT_USED Then cnt += 1
            Next
            Return cnt
        End Get
    End Property

    ''' <summary>
    ''' Returns 6 for every instrument type, which matches the six-element Misura and Taratura
    ''' arrays of DatiSetup. Raising it without enlarging those arrays would make the loops that use
    ''' it as a bound index past their ends.
    ''' </summary>
    Public Shared Function NumberMeasureMax(InstrumentType As TROType) As Integer
        Return 6
    End Function

    ''' <summary>
    ''' Values 1 to 16 are inputs and 17 to 30 are outputs; SignalValid decides which of them a
    ''' measure type can use.
    ''' </summary>
    Public Enum Signals
        NOT_USED = 0
        'INPUTS
        InputSTART = 1
        InputENABLE = 2
        InputSELECT_A = 3
        InputSELECT_B = 4
        InputSELECT_C = 5
        InputSELECT_D = 6
        InputTDC = 7
        InputIDLE = 8
        InputReset = 9
        InputBasket = 10
        InputDIRECTION = 11
        InputHold = 12
        InputIncSN = 13
        InputPRESET = 14
        InputREMOTE = 15
        InputAux1 = 16

        'OUTPUTS
        OutputGO = 17
        OutputProtection = 18
        OutputGOOD = 19
        OutputREJECTED = 20
        OutputCONCTACT = 21
        OutputRETRACTED = 22
        OutputSETPOINT_F = 23
        OutputSETPOINT_Q = 24
        OutputCHECK1 = 25
        OutputCHECK2 = 26
        OutputCHECK3 = 27
        OutputCHECK4 = 28
        OutputMAIN_VALVE = 29
        OutputAux1 = 30
    End Enum

    ''' <summary>
    ''' For PRESS, Aux1 input and output exist only on ZENRATIA. Measure types not listed return False
    ''' for every signal.
    ''' </summary>
    Public Shared Function SignalValid(InstrumentType As TROType, MeasureType As MeasureType, Signal As Signals) As Boolean

        ' Only the Aux1 input and output depend on InstrumentType. For example, TESTCYLINDER with
        ' InputDIRECTION gives True, while PEAKTOPEAK with InputTDC falls to its inner Case Else
        ' and gives False.
        Select Case MeasureType
            Case ZENRATIA.MeasureType.PRESS
                Select Case Signal
                    'INPUTS
                    Case Signals.InputSTART : Return True
                    Case Signals.InputTDC : Return True
                    Case Signals.InputENABLE : Return True
                    Case Signals.InputSELECT_A : Return True
                    Case Signals.InputSELECT_B : Return True
                    Case Signals.InputSELECT_C : Return True
                    Case Signals.InputSELECT_D : Return True
                    Case Signals.InputIDLE : Return True
                    Case Signals.InputPRESET : Return True
                    Case Signals.InputREMOTE : Return True
                    Case Signals.InputAux1
                        If InstrumentType = TROType.typeZENRATIA Then Return True
                        Return False
                    'OUTPUTS
                    Case Signals.OutputGO : Return True
                    Case Signals.OutputGOOD : Return True
                    Case Signals.OutputREJECTED : Return True
                    Case Signals.OutputRETRACTED : Return True
                    Case Signals.OutputCONCTACT : Return True
                    Case Signals.OutputCHECK1 : Return True
                    Case Signals.OutputCHECK2 : Return True
                    Case Signals.OutputCHECK3 : Return True
                    Case Signals.OutputCHECK4 : Return True
                    Case Signals.OutputSETPOINT_F : Return True
                    Case Signals.OutputSETPOINT_Q : Return True
                    Case Signals.OutputAux1
                        If InstrumentType = TROType.typeZENRATIA Then Return True
                        Return False

                    Case Else : Return False
                End Select
            Case ZENRATIA.MeasureType.TESTCYLINDER
                Select Case Signal
                    'INPUTS
                    Case Signals.InputSTART : Return True
                    Case Signals.InputTDC : Return True
                    Case Signals.InputENABLE : Return True
                    Case Signals.InputSELECT_A : Return True
                    Case Signals.InputSELECT_B : Return True
                    Case Signals.InputSELECT_C : Return True
                    Case Signals.InputSELECT_D : Return True
                    Case Signals.InputDIRECTION : Return True
                    Case Signals.InputIDLE : Return True
                    Case Signals.InputPRESET : Return True
                    Case Signals.InputREMOTE : Return True
                    'OUTPUTS
                    Case Signals.OutputGO : Return True
                    Case Signals.OutputGOOD : Return True
                    Case Signals.OutputREJECTED : Return True
                    Case Signals.OutputCONCTACT : Return True
                    Case Signals.OutputMAIN_VALVE : Return True
                    Case Else : Return False
                End Select
            Case ZENRATIA.MeasureType.PEAKTOPEAK
                Select Case Signal
                    'INPUTS
                    Case Signals.InputSTART : Return True
                    Case Signals.InputSELECT_A : Return True
                    Case Signals.InputSELECT_B : Return True
                    Case Signals.InputSELECT_C : Return True
                    Case Signals.InputSELECT_D : Return True
                    Case Signals.InputIDLE : Return True
                    'OUTPUTS
                    Case Signals.OutputGO : Return True
                    Case Signals.OutputGOOD : Return True
                    Case Signals.OutputREJECTED : Return True
                    Case Else : Return False
                End Select
            Case ZENRATIA.MeasureType.BASIC
                Select Case Signal
                    'INPUTS
                    Case Signals.InputSTART : Return True
                    Case Signals.InputSELECT_A : Return True
                    Case Signals.InputSELECT_B : Return True
                    Case Signals.InputSELECT_C : Return True
                    Case Signals.InputSELECT_D : Return True
                    Case Signals.InputIDLE : Return True
                    'OUTPUTS
                    Case Signals.OutputGO : Return True
                    Case Signals.OutputGOOD : Return True
                    Case Signals.OutputREJECTED : Return True
                    Case Else : Return False
                End Select
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Ordinal values matter. LeggiValoriDiTaratura casts a raw configuration byte to this type
    ''' and, when MemoryType is above 0, accepts it only when it is below the member count, which is
    ''' 13 with troUM_TOTALE included. Reordering or inserting members therefore changes how stored
    ''' units are read.
    ''' </summary>
    Public Enum troUM
        troUM_DecaNewton
        troUM_Millimetri
        troUM_Secondi
        troUM_ChiloNewton
        troUM_Bar
        troUM_Newton
        troUM_Pollici
        troUM_null
        troUM_Nm
        troUM_Nmm
        troUM_Gradi
        troUM_DeltaXasSecondo
        troUM_TOTALE
    End Enum
    ''' <summary>
    ''' TrasdX and TrasdY are stored as plain integers and cast to this type. Values 0 to 5 index
    ''' Setup.Taratura, and Time (6) is the value that LeggiConfigurazione handles without
    ''' calibration, giving it gain 1, seconds and 2 decimals.
    ''' </summary>
    Public Enum Transducers
        Encoder1
        Potentiometer1
        LoadCell1
        Encoder2
        Potentiometer2
        LoadCell2
        Time
        Analog1
        Analog2
        Analog3
        Analog4
    End Enum


    ''' <summary>
    ''' Reported through the ByRef ConfigError. umUnknow, tooDecimals and memErrr2 are set without
    ''' failing the read at that point, while badMemType and badPCMemType always come with a failed
    ''' result.
    ''' </summary>
    Public Enum ErrorType
        memOK
        umUnknow
        tooDecimals
        badPCMemType
        badMemType
        memErrr2
    End Enum

    ''' <summary>
    ''' Calibration of one transducer slot. Six instances live in DatiSetup.Taratura;
    ''' LeggiValoriDiTaratura fills them, and LeggiConfigurazione then copies them into the gain,
    ''' unit and decimal fields of each measure.
    ''' </summary>
    Private Class DatiSetupTrasduttore
        Public Gain As Single
        Public Reverse As Boolean
        Public Offset As Integer
        Public Decim As Integer
        Public UM As troUM
    End Class
    ''' <summary>
    ''' Per-measure setup decoded by LeggiConfigurazione; the Address fields are offsets into the
    ''' configuration memory read through ReadConfigBytes.
    ''' </summary>
    Private Class DatiSetupMisura

        Public Nome As String
        Public Tipo As MeasureType

        Public AddressOpzioni As UInt16
        Public AddressPCinfo As Long 'UInt16
        Public OffsetFascia As Integer
        Public ConIngressoFinePezzo As Boolean
        Public ConIngressoRemote As Boolean
        Public ConIngressiAux As Boolean
        Public Selezionabili As Integer
        Public OpzioniStd As Integer
        Public OpzioniSpec As Integer
        Public TrasdX As Integer
        Public TrasdY As Integer
        Public ForzaGain As Single
        Public decimaliForza As Integer
        Public umForza As troUM
        Public QuotaGain As Single
        Public decimaliQuota As Integer
        Public umQuota As troUM
        Public decimaliTempo As Integer
        Public umTempo As troUM
        Public ValoreGain As Single

        Public DecimaliValore As Integer
        Public umValore As troUM
        Public NomeValore As String

        Public AddressOperazioni As Long 'UInt16
        Public DimOperazione As Long 'UInt16
        Public MaxPuntiBordo As Integer

    End Class
    ''' <summary>
    ''' In-memory copy of what ReadInfo and LeggiConfigurazione read from the device; every ReadInfo
    ''' call replaces the previous instance with a new one.
    ''' </summary>
    Private Class DatiSetup

        Public NomeMacchina As String
        Public VersioneCPU As Single
        Public VersioneENCO As Single
        Public VersioneIO As Integer
        Public VersioneADC As Single
        Public VersioneHardware As Integer
        Public VersioneBridge As Integer
        Public TipoBridge As Integer
        Public FormatoRichiesto As Integer

        Public AddressFlash As UInt32 'UInt24
        Public FlashWriteBytes As UInt16
        Public FlashEraseBytes As UInt16
        Public AddressPuntaCurve As UInt16
        Public AddressBuffer As UInt32 'UInt24
        Public SizeBuffer As UInt16
        Public SizePRAM As UInt32

        Public FormulaSpeedComm As Integer
        Public MemoryType As Integer
        Public PCMemoryVer As Integer ' indica il formato della memoria PC (se MemoryType = 1) Pre 2014 = 01, dal 2014 = 02
        Public AddressConfigurazione As Long 'UInt16 Solo fino al 35 per formato in EPROM
        Public NumeroMisure As Integer

        ''' <summary>
        ''' Indexed by measure number 0 to 5, the same index that BloccaMisura sends to the device
        ''' and that the Measure properties take.
        ''' </summary>
        Public Misura(5) As DatiSetupMisura
        Public Taratura(5) As DatiSetupTrasduttore
        Public TipoSinottico As Integer
        Public freqACQ As Integer
        Public AddressTipiUM As Long 'UInt16
        Public AddressProgrammaPLC As Long 'UInt16

        Public OpzioniStrumentoL As Integer
        Public OpzioniStrumentoH As Integer

        Public OpzioniSceltaLavori As Integer

        Public MascheraADCinput As Integer

        ''' <summary>
        ''' Sized for 16 channels, the TRO2OP count. ZENRATIA uses the first 8.
        ''' </summary>
        Public FunzioneUscita(15) As Integer
        Public FunzioneIngresso(15) As Integer
        Public MascheraUscita(15) As Integer
        Public MascheraIngresso(15) As Integer
        ''' <summary>
        ''' Creating all six Misura and Taratura entries up front lets the parsing code assign
        ''' fields by index without Nothing checks, even for slots the device leaves unused.
        ''' </summary>
        Public Sub New()

            VersioneCPU = 0.0#
            VersioneENCO = 0.0#
            VersioneADC = 0.0#
            FormulaSpeedComm = 0
            VersioneHardware = 0
            TipoBridge = 0
            VersioneBridge = 0
            FormatoRichiesto = 0
            NumeroMisure = 0

            Dim i As Integer
            For i = 0 To 5
                Misura(i) = New DatiSetupMisura
            Next i

            For i = 0 To 5
                Taratura(i) = New DatiSetupTrasduttore
            Next i

        End Sub
    End Class
    ''' <summary>
    ''' Runtime flags for one measure, created fresh by InitOnlineMode; only Attiva is set by the
    ''' constructor, and the other fields start at their type defaults.
    ''' </summary>
    Private Class DatiStatoMisura
        Public Attiva As Boolean
        Public Remote As Boolean
        Public DaArrestare As Boolean
        Public DaInterrogare As Boolean
        Public Start As Boolean
        Public ControllaIngressoPezzoFinito As Boolean
        Public TrasduttoreX As Long
        Public TrasduttoreY As Long
        Public AutoOffset As Integer
        Public Sub New()
            Attiva = False
        End Sub
    End Class
    ''' <summary>
    ''' Nothing until ReadInfo runs; every property that reads it throws NullReferenceException
    ''' before then.
    ''' </summary>
    Private Setup As DatiSetup

#End Region

    Public ReadOnly Property InstrumentNameLenMax As Integer
        Get
            Return 20
        End Get
    End Property
    Public ReadOnly Property MeasureNameLenMax As Integer
        Get
            Return 23
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property that reports True for every pair of instrument and measure type, so
    ''' callers get no filtering from it; the per-type signal rules are in SignalValid.
    ''' </summary>
    Default Public ReadOnly Property MeasureSupported(InstrumentType As TROType, MeasureType As MeasureType) As Object
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Hundredths taken from bytes 1 and 2 of the ReadInfo reply; 0 if the reply was too short to
    ''' carry them.
    ''' </summary>
    Public ReadOnly Property VersionCPU As Single
        Get
            Return Setup.VersioneCPU
        End Get
    End Property
    Public ReadOnly Property VersionADC As Single
        Get
            Return Setup.VersioneADC
        End Get
    End Property
    Public ReadOnly Property VersionEncoder As Single
        Get
            Return Setup.VersioneENCO
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Setup.NomeMacchina
        End Get
    End Property
    Public ReadOnly Property Ingresso20mA(AnalogInput As Integer) As Boolean
        Get
            ' Bit AnalogInput of VersioneIO flags a 20 mA input, so input 0 (load cell #1) is bit 0.
            ' For example, VersioneIO = 37 (100101b) flags inputs 0, 2 and 5.
            Return (Setup.VersioneIO And CLng(Math.Pow(2, AnalogInput))) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Measure is an index from 0 to 5, and the array access throws outside that range. The name
    ''' was read as a length-prefixed string capped at 15 characters.
    ''' </summary>
    Public ReadOnly Property MeasureName(Measure As Integer) As String
        Get
            Return Setup.Misura(Measure).Nome
        End Get
    End Property
    Public ReadOnly Property MeasureType1(Measure As Integer) As MeasureType
        Get
            Return Setup.Misura(Measure).Tipo
        End Get
    End Property


    ''' <summary>
    ''' Casts the raw index without a range check. LeggiConfigurazione clamps X to 1 through 6 only
    ''' for PRESS and TESTCYLINDER, so other types return whatever the field holds, 0 if it was
    ''' never set.
    ''' </summary>
    Public ReadOnly Property CanalForX(Measure As Integer) As Transducers
        Get
            Return CType(Setup.Misura(Measure).TrasdX, Transducers)
        End Get
    End Property
    ''' <summary>
    ''' LeggiConfigurazione clamps the Y index to 1 through 5 for PEAKTOPEAK and BASIC, and to 1
    ''' through 6 for PRESS and TESTCYLINDER.
    ''' </summary>
    Public ReadOnly Property CanalForY(Measure As Integer) As Transducers
        Get
            Return CType(Setup.Misura(Measure).TrasdY, Transducers)
        End Get
    End Property


    ''' <summary>
    ''' When SupportedCommands is above 13, the restart is a cmd13 frame with argument 1 followed by
    ''' a one-second wait. Otherwise ResetDevice is used, followed by a four-second wait. Both waits
    ''' spin on Now and block the calling thread for the whole delay. The result reflects only the
    ''' send or reset call.
    ''' </summary>
    Public Function RestartDevice() As Boolean
        Dim Est As Date
        If SupportedCommands > 13 Then
            AspettaPerRicezioneInCorso()
            buffTX(0) = 2
            buffTX(1) = troCOMMANDS.cmd13
            buffTX(2) = 1
            If InviaDati() Then
                Est = Now.AddSeconds(1)
                While Now <= Est
                End While
                Return True
            Else
                Return False
            End If
        Else
            If ResetDevice() Then
                Est = Now.AddSeconds(4)
                While Now <= Est
                End While
                Return True
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Sends cmd20 with 1 to turn the mode on and 0 to turn it off; no reply is checked here, so
    ''' the result is whatever InviaDati returns.
    ''' </summary>
    Public Function SetDiagnosticMode(attiva As Boolean) As Boolean
        buffTX(0) = 2
        buffTX(1) = troCOMMANDS.cmd20
        buffTX(2) = CType(IIf(attiva, 1, 0), Byte)

        Return InviaDati()
    End Function

#Region "READ CONFIGURATION"

    ''' <summary>
    ''' Returns True at once; frame builders still call it before filling buffTX, and ReadInfo uses
    ''' its result as the starting value of ok.
    ''' </summary>
    Private Function AspettaPerRicezioneInCorso() As Boolean

        Return True

    End Function
    ''' <summary>
    ''' Requests the info block with cmd12 and decodes buffRX, whose byte 0 tells how many fields
    ''' follow. Each group of fields is read only when that count reaches it; otherwise the defaults
    ''' set first stay in place. A one-byte reply is accepted only in update mode, and any other
    ''' reply shorter than 4 bytes fails.
    ''' </summary>
    Private Function ReadInfo() As Boolean

        Dim ok As Boolean = AspettaPerRicezioneInCorso()
        Dim Buf32b(3) As Byte
        ' Created before the request, so even a failed call leaves a fresh, empty Setup in place
        ' of the previous one.
        Setup = New DatiSetup()
        If ok Then ok = RiceviDati(troCOMMANDS.cmd12)
        If ok Then
            ' Defaults for replies too short to carry a layout: curve pointer 360, 512 KiB of
            ' PRAM, buffer and flash addresses 0, and flash write and erase sizes of 8 and 64
            ' bytes.
            Setup.AddressPuntaCurve = 360
            Setup.SizePRAM = 512 * 1024
            Setup.AddressBuffer = 0
            Setup.AddressFlash = 0
            Setup.FlashWriteBytes = 8
            Setup.FlashEraseBytes = 64
            Setup.FormulaSpeedComm = 0
            If buffRX(0) >= 4 Then
                ' Little-endian hundredths: bytes &H90, &H01 give 400, so VersioneCPU becomes 4.0.
                Setup.VersioneCPU = BitConverter.ToUInt16(buffRX, 1) / 100
                ' Byte b maps to (b + 99) / 100, so 1 gives 1.0 and 26 gives 1.25; a 0 byte leaves
                ' the version at 0.
                If buffRX(3) > 0 Then Setup.VersioneENCO = (buffRX(3) + 99) / 100
                If buffRX(4) > 0 Then
                    ' The low two bits of byte 4 select the encoding. When they are 2 or 3,
                    ' VersioneADC takes that number, and VersioneIO packs bits 4 to 7 into its
                    ' bits 0 to 3 and bits 2 and 3 into its bits 4 and 5: &H5E gives 5 + 12 × 4 =
                    ' 53. Otherwise byte 4 is a version coded like the encoder byte, and
                    ' VersioneIO is 0.
                    Dim bitTest As Integer = buffRX(4) And 3
                    If bitTest >= 2 Then
                        Setup.VersioneADC = bitTest
                        Setup.VersioneIO = CInt(((buffRX(4) And &HF0) / 16) + ((buffRX(4) And &HC) * 4))
                    Else
                        Setup.VersioneADC = (buffRX(4) + 99) / 100
                        Setup.VersioneIO = 0
                    End If
                End If
                ' From 11 bytes on, the reply carries the memory layout, and three-byte addresses
                ' are widened to UInt32 by copying them into Buf32b with a zero high byte. In the
                ' non-flash layout, bytes 5 and 6 give the curve pointer, 7 to 9 the buffer
                ' address and 10 and 11 the buffer size. SizePRAM is set equal to the buffer
                ' address.
                If buffRX(0) >= 11 Then
                    If ConfigurazioneInFlash Then
                        Buf32b(0) = buffRX(5)
                        Buf32b(1) = buffRX(6)
                        Buf32b(2) = buffRX(7)
                        Buf32b(3) = 0
                        Setup.AddressFlash = BitConverter.ToUInt32(Buf32b, 0)
                        Setup.FlashWriteBytes = BitConverter.ToUInt16(buffRX, 8)
                        Setup.FlashEraseBytes = BitConverter.ToUInt16(buffRX, 10)
                    Else
                        Setup.AddressPuntaCurve = BitConverter.ToUInt16(buffRX, 5)
                        Buf32b(0) = buffRX(7)
                        Buf32b(1) = buffRX(8)
                        Buf32b(2) = buffRX(9)
                        Buf32b(3) = 0
                        Setup.AddressBuffer = BitConverter.ToUInt32(Buf32b, 0)
                        Setup.SizeBuffer = BitConverter.ToUInt16(buffRX, 10)
                        Setup.SizePRAM = Setup.AddressBuffer

                    End If
                End If
                ' Only bit 0 of byte 12 is kept. Bytes 13 to 16 then add the hardware version, the
                ' bridge type and version, and the format that LeggiConfigurazione must find in
                ' the header.
                If buffRX(0) >= 12 Then Setup.FormulaSpeedComm = (buffRX(12) And 1)
                If buffRX(0) >= 13 Then Setup.VersioneHardware = buffRX(13)
                If buffRX(0) >= 15 Then
                    Setup.TipoBridge = buffRX(14)
                    Setup.VersioneBridge = buffRX(15)
                End If
                If buffRX(0) >= 16 Then Setup.FormatoRichiesto = buffRX(16)

            ElseIf buffRX(0) = 1 Then
                ' A bare one-byte reply is accepted only while UpdateMode is set, and it leaves
                ' every Setup field at its default.
                If Not UpdateMode Then ok = False
            Else
                ok = False
            End If
        End If

        Return ok

    End Function

#End Region

    ''' <summary>
    ''' Needs Setup for TipoStrumento, so it must follow a successful ReadInfo; each call replaces
    ''' all previous runtime state with new entries.
    ''' </summary>
    Public Function InitOnlineMode() As Boolean
        ReDim StatoMisura(NumberMeasureMax(TipoStrumento) - 1)
        For I As Integer = 0 To StatoMisura.Count - 1
            StatoMisura(I) = New DatiStatoMisura()
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads the header image from address 0, checks its format markers, loads the calibration,
    ''' then walks every measure's option block. ConfigError starts as memOK and is overwritten with
    ''' the specific failure. Each header stage runs only while Valido is still True, so a failure
    ''' leaves Setup partly filled.
    ''' </summary>
    Public Function LeggiConfigurazione(ByRef ConfigError As ErrorType) As Boolean

        ' Either flag stops the read before any device traffic. Setup is then neither recreated
        ' nor parsed, and the call returns False with ConfigError at memOK.
        Dim Valido As Boolean = Not UpdateMode And Not MemoryError
        ' Holds the header image. The first read fills Buffer(0) through Buffer(AddressPuntaCurve
        ' - 1), which is 360 bytes unless ReadInfo read another pointer, and every fixed offset
        ' used below is read from this array.
        Dim Buffer(500) As Byte

        ConfigError = ErrorType.memOK
        If Valido Then Valido = ReadInfo()

        If Not UpdateMode Then
            If Not MemoryError Then
                If Valido Then

                    Valido = ReadConfigBytes(0, Setup.AddressPuntaCurve, Buffer)

                    If Valido Then
                        ' Byte 3 is a format marker. 52 sets MemoryType 0, which is parsed in the
                        ' Else branch further down. 53 takes the format number from the low seven
                        ' bits of byte 4. Any other value fails with badMemType.
                        If Buffer(3) = 52 Then
                            'dal 2014
                            Setup.MemoryType = 0
                        ElseIf Buffer(3) = 53 Then
                            'pre 2014
                            Setup.MemoryType = Buffer(4) And &H7F
                        Else
                            ConfigError = ErrorType.badMemType
                            Valido = False
                        End If
                    End If

                    If Valido Then
                        ' Byte 5 selects where the names and I/O tables sit; only versions 1, 2
                        ' and 3 have offsets below.
                        Setup.PCMemoryVer = Buffer(5)
                        Valido = Setup.PCMemoryVer >= 1 And Setup.PCMemoryVer <= 3
                        If Not Valido Then
                            ConfigError = ErrorType.badPCMemType
                        End If

                    End If

                    If Valido Then
                        ' FormatoRichiesto, from ReadInfo byte 16, is enforced only when it is
                        ' nonzero: if 2 is requested and MemoryType 0 is found, the read fails
                        ' with badMemType.
                        If Setup.FormatoRichiesto > 0 Then
                            If Setup.MemoryType <> Setup.FormatoRichiesto Then
                                ConfigError = ErrorType.badMemType
                                Valido = False
                            End If
                        End If
                    End If

                End If

                If Valido Then
                    If Setup.PCMemoryVer = 1 Then
                        ' Names are length-prefixed and capped at 15 characters, at offset 6 in
                        ' version 1 and at offset 88 in versions 2 and 3.
                        Setup.NomeMacchina = ConvBufferToString(6, Buffer, 15)
                    ElseIf Setup.PCMemoryVer = 2 Or Setup.PCMemoryVer = 3 Then
                        Setup.NomeMacchina = ConvBufferToString(88, Buffer, 15)
                    Else
                        Valido = False
                    End If
                End If

                ' Calibration must come before the measure walk, because the PRESS, TESTCYLINDER,
                ' PEAKTOPEAK and BASIC branches copy gain, unit and decimals out of
                ' Setup.Taratura.
                If Valido Then Valido = LeggiValoriDiTaratura(ConfigError)
            End If
        End If

        If Valido Then

            ' The ADC input mask comes from header byte 61 in every format.
            Setup.MascheraADCinput = Buffer(61)

            Dim i As Integer
            ' Every slot is reset first, so any slot the following branches do not assign keeps
            ' NOT_USED and a zero options address, and the measure walk then skips it.
            For i = 0 To NumberMeasureMax(TipoStrumento) - 1
                Setup.Misura(i).Tipo = MeasureType.NOT_USED
                Setup.Misura(i).AddressOpzioni = 0
            Next

            ' When MemoryType is above 0, the four I/O tables come from the header. Versions 1 and
            ' 2 have eight entries each at 184, 192, 200 and 208; version 3 has sixteen each at
            ' 112, 128, 144 and 160. For example, the function of input 5 in version 3 is
            ' Buffer(117).
            If Setup.MemoryType > 0 Then
                If Setup.PCMemoryVer = 1 Or Setup.PCMemoryVer = 2 Then
                    For i = 0 To 7
                        Setup.FunzioneIngresso(i) = Buffer(184 + i)
                        Setup.FunzioneUscita(i) = Buffer(192 + i)
                        Setup.MascheraIngresso(i) = Buffer(200 + i)
                        Setup.MascheraUscita(i) = Buffer(208 + i)
                    Next i
                ElseIf Setup.PCMemoryVer = 3 Then
                    For i = 0 To 15
                        Setup.FunzioneIngresso(i) = Buffer(112 + i)
                        Setup.FunzioneUscita(i) = Buffer(128 + i)
                        Setup.MascheraIngresso(i) = Buffer(144 + i)
                        Setup.MascheraUscita(i) = Buffer(160 + i)
                    Next i
                Else
                    ConfigError = ErrorType.badPCMemType
                    Valido = False
                End If
                If Valido Then
                    Setup.TipoSinottico = Buffer(77)
                    Setup.freqACQ = Buffer(60)

                    For i = 0 To NumberMeasureMax(TipoStrumento) - 1
                        ' Each option block address is a little-endian UInt16 starting at byte 22,
                        ' two bytes per measure, so measure 2 reads bytes 26 and 27; a zero
                        ' address leaves the slot out of the walk.
                        Setup.Misura(i).AddressOpzioni = BitConverter.ToUInt16(Buffer, (22 + i * 2))
                    Next


                End If

            Else
                ' For MemoryType 0, header bytes 54 and 55 hold a little-endian pointer into the
                ' same Buffer. The pointed block holds the measure count, input functions from
                ' offset 1, output functions from offset 9 and the acquisition frequency at offset
                ' 17. For example, bytes &H20, &H01 point to 288.
                Setup.AddressConfigurazione = CLng(Buffer(54)) + CLng(Buffer(55)) * 256&
                Setup.NumeroMisure = Buffer(Setup.AddressConfigurazione)

                For i = 0 To InputsCount - 1
                    Setup.FunzioneIngresso(i) = Buffer(Setup.AddressConfigurazione + 1 + i)
                Next i
                For i = 0 To OutputsCount - 1
                    Setup.FunzioneUscita(i) = Buffer(Setup.AddressConfigurazione + 9 + i)
                Next i

                Setup.freqACQ = Buffer(Setup.AddressConfigurazione + 17)

                ' This layout supports at most two measures, both PRESS. The first option block is
                ' at the address in bytes 56 and 57, and the second lies as many bytes further as
                ' byte 58 says, so &H0140 with offset &H30 puts the second at &H0170.
                Dim AddressOpzioni1 As UInt16 = CUShort(CLng(Buffer(56)) + CLng(Buffer(57)) * 256&)
                Dim Offset As Byte = Buffer(58)

                If Setup.NumeroMisure >= 1 Then
                    Setup.Misura(0).Tipo = MeasureType.PRESS
                    Setup.Misura(0).AddressOpzioni = AddressOpzioni1
                End If
                If Setup.NumeroMisure >= 2 Then
                    Setup.Misura(1).Tipo = MeasureType.PRESS
                    Setup.Misura(1).AddressOpzioni = CUShort(AddressOpzioni1 + Offset)
                End If

            End If

            ' Walks the slots in order and reads each one that has an options address; both
            ' per-measure buffers start zeroed for every slot.
            For i = 0 To NumberMeasureMax(TipoStrumento) - 1
                If Setup.Misura(i).AddressOpzioni > 0 Then
                    Dim Buffer1(500) As Byte
                    Dim Buffer2(500) As Byte

                    If Setup.MemoryType > 0 Then

                        ' When MemoryType is above 0, the first 27 bytes of the option block come
                        ' first. Byte 0 is the distance to the PC info block, so an options
                        ' address of &H200 with byte 0 = &H1B gives &H21B. When SupportedCommands
                        ' is 11 or more, byte 1 gives that block's length, with 0 meaning 35;
                        ' otherwise 27 is used.
                        Valido = ReadConfigBytes(Setup.Misura(i).AddressOpzioni, 27, Buffer1)

                        If Valido Then
                            Setup.Misura(i).AddressPCinfo = CUShort(Setup.Misura(i).AddressOpzioni + Buffer1(0))
                            Dim LenghtPCInfo As Byte
                            If SupportedCommands >= 11 Then
                                LenghtPCInfo = Buffer1(1)
                                If LenghtPCInfo = 0 Then LenghtPCInfo = 35
                            Else
                                LenghtPCInfo = 27
                            End If
                            Valido = ReadConfigBytes(Setup.Misura(i).AddressPCinfo, LenghtPCInfo, Buffer2)
                        End If

                        If Valido Then
                            ' Only type bytes up to 4 (TESTCYLINDER) are taken; a larger byte
                            ' leaves the slot at the NOT_USED set earlier. The first slot that
                            ' ends up NOT_USED stops the walk, so measures after it are not
                            ' parsed, and each parsed measure adds one to NumeroMisure.
                            If Buffer1(2) <= 4 Then Setup.Misura(i).Tipo = CType(Buffer1(2), MeasureType)
                            If Setup.Misura(i).Tipo = MeasureType.NOT_USED Then
                                Exit For
                            Else
                                Setup.NumeroMisure += 1
                            End If
                        End If
                    Else
                        ' For MemoryType 0, a 46-byte option block is read, and the slot keeps the
                        ' PRESS type assigned above.
                        Valido = ReadConfigBytes(Setup.Misura(i).AddressOpzioni, 46, Buffer1)
                    End If

                    ' A failed read stops the walk, and the whole call returns False.
                    If Valido = False Then Exit For

                    If Setup.MemoryType > 0 Then

                        If Setup.PCMemoryVer = 1 Then
                            ' Measure names sit in the header at 88 + 16 × i for version 1 and at
                            ' 216 + 24 × i for versions 2 and 3, so measure 2 in version 2 starts
                            ' at 264.
                            Setup.Misura(i).Nome = ConvBufferToString(CType((88 + i * 16), UInt32), Buffer, 15)
                        ElseIf Setup.PCMemoryVer = 2 Or Setup.PCMemoryVer = 3 Then
                            Setup.Misura(i).Nome = ConvBufferToString(CType((216 + i * 24), UInt32), Buffer, 15)
                        Else
                            Valido = False
                        End If

                        ' Option block layout when MemoryType is above 0: byte 4 holds the
                        ' standard options and bytes 5 to 8 the operations address and size as
                        ' little-endian UInt16s. Byte 9 holds Selezionabili, and nibbles of bytes
                        ' 11 and 13 hold the input flags, each of which is on if any bit of its
                        ' nibble is set.
                        Setup.Misura(i).OpzioniStd = Buffer1(4)
                        Setup.Misura(i).AddressOperazioni = BitConverter.ToUInt16(Buffer1, 5)
                        Setup.Misura(i).DimOperazione = BitConverter.ToUInt16(Buffer1, 7)
                        Setup.Misura(i).Selezionabili = Buffer1(9)
                        Setup.Misura(i).ConIngressoFinePezzo = (Buffer1(11) And &HF) <> 0
                        Setup.Misura(i).ConIngressoRemote = (Buffer1(11) And &HF0) <> 0
                        Setup.Misura(i).ConIngressiAux = (Buffer1(13) And &HF0) <> 0
                        Setup.Misura(i).OffsetFascia = 25

                    Else
                        ' In the MemoryType 0 layout, names sit at 22 + 16 × i and the standard
                        ' options are the low nibble of byte 6. The operations address and size
                        ' are bytes 0 to 3. ConIngressoFinePezzo is always True, while
                        ' ConIngressoRemote and ConIngressiAux are always False.
                        Setup.Misura(i).Nome = ConvBufferToString(CType((22 + i * 16), UInt32), Buffer, 15)
                        Setup.Misura(i).OpzioniStd = Buffer1(6) And &HF
                        Setup.Misura(i).AddressOperazioni = CLng(Buffer1(0)) + CLng(Buffer1(1)) * 256&
                        Setup.Misura(i).DimOperazione = CLng(Buffer1(2)) + CLng(Buffer1(3)) * 256&
                        Setup.Misura(i).Selezionabili = Buffer1(5)
                        Setup.Misura(i).ConIngressoFinePezzo = True
                        Setup.Misura(i).ConIngressoRemote = False

                        Setup.Misura(i).ConIngressiAux = False
                        Setup.Misura(i).OffsetFascia = 24
                    End If

                    If Setup.Misura(i).Tipo = MeasureType.NOT_USED Then Setup.Misura(i).Nome = ""
                    ' When MemoryType is above 0, byte 26 holds X in its low nibble and Y in its
                    ' high nibble, so &H21 gives X 1 and Y 2. MaxPuntiBordo comes from byte 16 of
                    ' the PC info block.
                    If Setup.Misura(i).Tipo = MeasureType.PRESS Or Setup.Misura(i).Tipo = MeasureType.TESTCYLINDER Then

                        If Setup.MemoryType > 0 Then
                            Setup.Misura(i).OpzioniSpec = Buffer1(25)
                            Setup.Misura(i).TrasdX = Buffer1(26) And &HF
                            Setup.Misura(i).TrasdY = (Buffer1(26) And &HF0) / 16
                            Setup.Misura(i).MaxPuntiBordo = Buffer2(16)
                        Else
                            ' In the MemoryType 0 layout, each measure owns three consecutive
                            ' transducer slots starting at 3 × i. X is the first or second of them
                            ' when the low nibble of byte 13 is 0 or 1, and Y is the third. So
                            ' measure 1 uses slot 3 or 4 for X and slot 5 for Y, the slots
                            ' LeggiValoriDiTaratura fills from that measure's block. For measure 0
                            ' with nibble 0, X is 0, which the clamp below turns into 1.
                            Setup.Misura(i).OpzioniSpec = CInt(IIf((Buffer1(6) And 16) <> 0, 1, 0))

                            If (Buffer1(13) And 15) = 0 Then Setup.Misura(i).TrasdX = (0 + 3 * i)
                            If (Buffer1(13) And 15) = 1 Then Setup.Misura(i).TrasdX = (1 + 3 * i)
                            Setup.Misura(i).TrasdY = (2 + 3 * i)
                            Setup.Misura(i).MaxPuntiBordo = 15

                        End If
                        ' The clamps keep X and Y within 1 to 6 by replacing 0 or anything above 6
                        ' with the defaults, 1 for X and 2 for Y. As a result, Taratura is indexed
                        ' only with 1 to 5, and 6 takes the Time branch.
                        If Setup.Misura(i).TrasdX = 0 Then Setup.Misura(i).TrasdX = 1
                        If Setup.Misura(i).TrasdY = 0 Then Setup.Misura(i).TrasdY = 2
                        If Setup.Misura(i).TrasdX > 6 Then Setup.Misura(i).TrasdX = 1
                        If Setup.Misura(i).TrasdY > 6 Then Setup.Misura(i).TrasdY = 2
                        ' Any MaxPuntiBordo other than 15 aborts the walk and resets NumeroMisure
                        ' to 0; the MemoryType 0 layout always sets 15.
                        If Setup.Misura(i).MaxPuntiBordo <> 15 Then
                            Setup.NumeroMisure = 0
                            Valido = False
                            Exit For
                        End If
                        ' A Time axis needs no calibration, so it gets gain 1, seconds and two
                        ' decimals; any other slot copies its gain, unit and decimals from the
                        ' calibration read earlier.
                        If Setup.Misura(i).TrasdX = Transducers.Time Then
                            Setup.Misura(i).QuotaGain = 1
                            Setup.Misura(i).umQuota = troUM.troUM_Secondi
                            Setup.Misura(i).decimaliQuota = 2
                        Else
                            Setup.Misura(i).QuotaGain = Setup.Taratura(Setup.Misura(i).TrasdX).Gain
                            Setup.Misura(i).umQuota = Setup.Taratura(Setup.Misura(i).TrasdX).UM
                            Setup.Misura(i).decimaliQuota = Setup.Taratura(Setup.Misura(i).TrasdX).Decim
                        End If
                        If Setup.Misura(i).TrasdY = Transducers.Time Then
                            Setup.Misura(i).ForzaGain = 1.0!
                            Setup.Misura(i).umForza = troUM.troUM_Secondi
                            Setup.Misura(i).decimaliForza = 2
                        Else
                            Setup.Misura(i).ForzaGain = Setup.Taratura(Setup.Misura(i).TrasdY).Gain
                            Setup.Misura(i).umForza = Setup.Taratura(Setup.Misura(i).TrasdY).UM
                            Setup.Misura(i).decimaliForza = Setup.Taratura(Setup.Misura(i).TrasdY).Decim
                        End If
                    ElseIf Setup.Misura(i).Tipo = MeasureType.PEAKTOPEAK Then
                        ' PEAKTOPEAK and BASIC use only a Y transducer, taken from byte 24 of the
                        ' option block, with 0 or values above 5 replaced by 1. The time unit, the
                        ' decimals and a value name of up to 15 characters come from bytes 17, 18
                        ' and 19 onward of the PC info block.
                        Setup.Misura(i).OpzioniSpec = Buffer1(23)
                        Setup.Misura(i).TrasdY = Buffer1(24)
                        If Setup.Misura(i).TrasdY = 0 Or Setup.Misura(i).TrasdY > 5 Then Setup.Misura(i).TrasdY = 1
                        Setup.Misura(i).umTempo = CType(Buffer2(17), troUM)
                        Setup.Misura(i).decimaliTempo = Buffer2(18)
                        Setup.Misura(i).NomeValore = ConvBufferToString(19, Buffer2, 15)
                        Setup.Misura(i).ValoreGain = Setup.Taratura(Setup.Misura(i).TrasdY).Gain
                        Setup.Misura(i).umValore = Setup.Taratura(Setup.Misura(i).TrasdY).UM
                        Setup.Misura(i).DecimaliValore = Setup.Taratura(Setup.Misura(i).TrasdY).Decim

                    ElseIf Setup.Misura(i).Tipo = MeasureType.BASIC Then
                        Setup.Misura(i).OpzioniSpec = Buffer1(23)
                        Setup.Misura(i).TrasdY = Buffer1(24)
                        If Setup.Misura(i).TrasdY = 0 Or Setup.Misura(i).TrasdY > 5 Then Setup.Misura(i).TrasdY = 1
                        Setup.Misura(i).umTempo = CType(Buffer2(17), troUM)
                        Setup.Misura(i).decimaliTempo = Buffer2(18)
                        Setup.Misura(i).NomeValore = ConvBufferToString(19, Buffer2, 15)
                        Setup.Misura(i).ValoreGain = Setup.Taratura(Setup.Misura(i).TrasdY).Gain
                        Setup.Misura(i).umValore = Setup.Taratura(Setup.Misura(i).TrasdY).UM
                        Setup.Misura(i).DecimaliValore = Setup.Taratura(Setup.Misura(i).TrasdY).Decim

                    End If

                End If
            Next

        End If

        Return Valido

    End Function
    ''' <summary>
    ''' Reads and checks the same header as LeggiConfigurazione, but for marker 53 it takes
    ''' MemoryType from byte 5. An unknown marker fails without touching ConfigError. A version
    ''' outside 1 to 3 sets memErrr2 and then fails at the name step, which has no offset for it.
    ''' </summary>
    Private Function ReadConfigurationMemory(ByRef ConfigError As ErrorType, ByRef Buffer1() As Byte) As Boolean

        Dim Valido As Boolean = ReadConfigBytes(0, Setup.AddressPuntaCurve, Buffer1)
        If Valido Then

            Setup.PCMemoryVer = Buffer1(5)
            Dim ok As Boolean = Setup.PCMemoryVer >= 1 And Setup.PCMemoryVer <= 3

            If Buffer1(3) = 52 Then
                Setup.MemoryType = 0
            ElseIf Buffer1(3) = 53 Then
                Setup.MemoryType = Buffer1(5)
            Else
                Valido = False
            End If

            If Valido Then
                If Not ok Then
                    ConfigError = ErrorType.memErrr2
                End If
            End If

        End If

        If Valido Then
            If Setup.PCMemoryVer = 1 Then
                Setup.NomeMacchina = ConvBufferToString(6, Buffer1, 15)
            ElseIf Setup.PCMemoryVer = 2 Or Setup.PCMemoryVer = 3 Then
                Setup.NomeMacchina = ConvBufferToString(88, Buffer1, 15)
            Else
                Valido = False
            End If
        End If

        Return Valido

    End Function

    ''' <summary>
    ''' Returns False, so ReadConfigBytes and WriteConfigBytes choose between direct PRAM and the
    ''' buffered window according to ConfigurazioneInPRAM.
    ''' </summary>
    Private ReadOnly Property ConfigurazioneInFlash As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Direct PRAM access is used whenever NoNVRam is False; otherwise the buffered window at
    ''' AddressBuffer is used.
    ''' </summary>
    Private ReadOnly Property ConfigurazioneInPRAM As Boolean
        Get
            Return Not NoNVRam
        End Get
    End Property
    ''' <summary>
    ''' Reads the format marker and the memory version straight from NVRAM at addresses 3 and 5,
    ''' accepting only versions 1 and 2. For marker 52 it also reads the configuration pointer at
    ''' 54; for marker 53 it reads MemoryType again from address 5. Instrument types of 37 or above
    ''' are refused before any traffic.
    ''' </summary>
    Private Function ReadPuntatori() As Boolean

        If InstrumentType >= 37 Then Return False

        Dim ok As Boolean
        ok = ReadNVRam1Byte((&H3), Setup.MemoryType)
        If ok Then ok = ReadNVRam1Byte((&H5), Setup.PCMemoryVer)
        If ok Then ok = (Setup.PCMemoryVer >= 1 And Setup.PCMemoryVer <= 2)

        If ok Then
            If Setup.MemoryType = 52 Then

                Setup.MemoryType = 0
                If ok Then ok = ReadNVRam2Byte((54), Setup.AddressConfigurazione)

            ElseIf Setup.MemoryType = 53 Then

                ok = ReadNVRam1Byte((&H5), Setup.MemoryType)

            Else
                ok = False
            End If

        End If
        Return ok

    End Function
    ''' <summary>
    ''' Reads the names straight from NVRAM with ReadStringa, using the same offsets as
    ''' LeggiConfigurazione. A failed measure name sets ok to False, but the other names are still
    ''' read. Slots with type 0 get an empty name, and instrument types of 37 or above are refused.
    ''' </summary>
    Private Function ReadNomi() As Boolean
        If InstrumentType >= 37 Then Return False

        Dim i As Integer, ok As Boolean

        If Setup.PCMemoryVer = 1 Then
            ok = ReadStringa(6, Setup.NomeMacchina)
        Else
            ok = ReadStringa(88, Setup.NomeMacchina)
        End If

        For i = 1 To 6
            If Setup.Misura(i - 1).Tipo > 0 Then

                If Setup.MemoryType > 0 Then
                    If Setup.PCMemoryVer = 1 Then
                        If Not ReadStringa((CUInt(88 + (i - 1) * 16)), Setup.Misura(i - 1).Nome) Then ok = False
                    Else
                        If Not ReadStringa((CUInt(216 + (i - 1) * 24)), Setup.Misura(i - 1).Nome) Then ok = False
                    End If
                Else
                    If Not ReadStringa(CUInt(22 + 16 * (i - 1)), Setup.Misura(i - 1).Nome) Then ok = False
                End If
            Else
                Setup.Misura(i - 1).Nome = ""
            End If

        Next i

        Return ok

    End Function
    ''' <summary>
    ''' Fills Setup.Taratura, where gains are stored as scaled integers. When MemoryType is above 0,
    ''' the six slots come from fixed header tables and gains are divided by valoreDiVirgola: 1000
    ''' from instrument type 23 on, 10000 below that. For MemoryType 0 they come from the first two
    ''' measures' option blocks, three slots each, and gains are divided by 10000. ConfigError is
    ''' reset to memOK first, and after the first failed read the remaining guarded reads are
    ''' skipped.
    ''' </summary>
    Private Function LeggiValoriDiTaratura(ByRef ConfigError As ErrorType) As Boolean

        Dim ok As Boolean = True
        Dim Addr As Long
        Dim Dato As Long, DatoH As Byte, DatoL As Byte, utili As Byte
        Dim DatoUM As Byte, DatoDecim As Byte
        Dim valoreDiVirgola As UInt16

        If InstrumentType >= 23 Then
            valoreDiVirgola = 1000
        Else
            valoreDiVirgola = 10000
        End If

        ConfigError = ErrorType.memOK

        If Setup.MemoryType > 0 Then
            For i As Integer = 0 To 5
                If ok Then ok = ReadConfig1Byte(34 + i * 2, DatoUM)
                ' Unit bytes are at 34 + 2 × i and decimals at 35 + 2 × i. A unit byte of 13 or
                ' more, or decimals of 5 or more, only sets ConfigError; the slot keeps its
                ' previous value and the read goes on.
                If DatoUM < [Enum].GetValues(GetType(troUM)).Length Then
                    Setup.Taratura(i).UM = CType(DatoUM, troUM)
                Else
                    ConfigError = ErrorType.umUnknow
                End If
            Next

            For i As Integer = 0 To 5
                If ok Then ok = ReadConfig1Byte(35 + i * 2, DatoDecim)
                If DatoDecim < 5 Then
                    Setup.Taratura(i).Decim = DatoDecim
                Else
                    ConfigError = ErrorType.tooDecimals
                End If
            Next


            For i As Integer = 0 To 5
                Dim DatiSplitTmp(1) As Byte
                If ok Then ok = ReadConfig1Byte(46 + i * 2, DatiSplitTmp(0))
                If ok Then ok = ReadConfig1Byte(47 + i * 2, DatiSplitTmp(1))
                ' The gain bytes at 46 + 2 × i form a little-endian UInt16: &HE8, &H03 is 1000,
                ' which gives 1.0 with divisor 1000 or 0.1 with 10000.
                If ok Then Setup.Taratura(i).Gain = CSng(BitConverter.ToUInt16(DatiSplitTmp, 0) / valoreDiVirgola)
            Next
            For i As Integer = 0 To 5
                Dim DatiSplitTmp(1) As Byte
                If ok Then ok = ReadConfig1Byte(64 + i * 2, DatiSplitTmp(0))
                If ok Then ok = ReadConfig1Byte(65 + i * 2, DatiSplitTmp(1))
                ' The offsets at 64 + 2 × i are signed, so &HF6, &HFF gives -10.
                If ok Then Setup.Taratura(i).Offset = BitConverter.ToInt16(DatiSplitTmp, 0)
            Next
            For i As Integer = 0 To 5
                Setup.Taratura(i).Reverse = False
            Next

            ' NVRAM byte &H50 carries the reverse flags: bit 0 for slot 1, bit 1 for slot 4, bit 2
            ' for slot 2 and bit 3 for slot 5; slots 0 and 3 are never reversed in this branch.
            If ok Then ok = ReadNVRam1Byte(&H50, utili)
            Setup.Taratura(1).Reverse = (utili And 1) <> 0
            Setup.Taratura(4).Reverse = (utili And 2) <> 0
            Setup.Taratura(2).Reverse = (utili And 4) <> 0
            Setup.Taratura(5).Reverse = (utili And 8) <> 0

        Else

            ' Header bytes &H38 to &H3A are the same pointer and offset that LeggiConfigurazione
            ' later reads from bytes 56 to 58, so both option block addresses are set here before
            ' the calibration reads need them.
            If ok Then ok = ReadConfig1Byte(&H38, DatoL)
            If ok Then ok = ReadConfig1Byte(&H39, DatoH)
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            If ok Then ok = ReadConfig1Byte(&H3A, utili)
            If ok Then
                Setup.Misura(0).AddressOpzioni = CUShort(Dato)
                Setup.Misura(1).AddressOpzioni = CUShort(Setup.Misura(0).AddressOpzioni + utili)
            End If


            ' Measure 0's block fills slots 2, 0 and 1, in that order, from each triple of fields:
            ' offsets at +7, +9 and +11, gains at +39, +41 and +43, and units and decimals at +33
            ' to +38.
            Addr = CUInt(Setup.Misura(0).AddressOpzioni)

            If ok Then ok = ReadConfig1Byte(Addr + 7, DatoL) 'Fondo Centrale L
            If ok Then ok = ReadConfig1Byte(Addr + 8, DatoH) 'Fondo Centrale H
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            ' Sign extension of a 16-bit value: &HFFF6 is 65526, which has bit 15 set, so 65536 is
            ' subtracted to give -10.
            If ok Then Setup.Taratura(2).Offset = CInt(IIf((Dato And &H8000) <> 0&, Dato - (&H10000), Dato))
            If ok Then ok = ReadConfig1Byte(Addr + 9, DatoL) 'Fondo Finale L
            If ok Then ok = ReadConfig1Byte(Addr + 10, DatoH) 'Fondo Finale H
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            If ok Then Setup.Taratura(0).Offset = CInt(IIf((Dato And &H8000) <> 0&, Dato - (&H10000), Dato))
            If ok Then ok = ReadConfig1Byte(Addr + 11, DatoL) 'Fondo controllo L
            If ok Then ok = ReadConfig1Byte(Addr + 12, DatoH) 'Fondo controllo H
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            If ok Then Setup.Taratura(1).Offset = CInt(IIf((Dato And &H8000) <> 0&, Dato - (&H10000), Dato))

            If ok Then ok = ReadConfig1Byte(Addr + 39, DatoL) 'Guadagno F L
            If ok Then ok = ReadConfig1Byte(Addr + 40, DatoH) 'Guadaqno F H
            If ok Then
                Dato = CLng(DatoL) + CLng(DatoH) * 256&
                ' A zero gain becomes 1, so the slot gets 0.0001 rather than 0.
                If Dato = 0 Then Dato = 1
            End If
            If ok Then Setup.Taratura(2).Gain = CSng(Dato / 10000)
            If ok Then ok = ReadConfig1Byte(Addr + 41, DatoL) 'Guadagno Q L
            If ok Then ok = ReadConfig1Byte(Addr + 42, DatoH) 'Guadaqno Q H
            If ok Then
                Dato = CLng(DatoL) + CLng(DatoH) * 256&
                If Dato = 0 Then Dato = 1
            End If
            If ok Then Setup.Taratura(0).Gain = CSng(Dato / 10000)
            If ok Then ok = ReadConfig1Byte(Addr + 43, DatoL) 'Guadagno P L
            If ok Then ok = ReadConfig1Byte(Addr + 44, DatoH) 'Guadaqno P H
            If ok Then
                Dato = CLng(DatoL) + CLng(DatoH) * 256&
                If Dato = 0 Then Dato = 1
            End If
            If ok Then Setup.Taratura(1).Gain = CSng(Dato / 10000)

            If ok Then ok = ReadConfig1Byte(Addr + 33, DatoUM)
            ' Units and decimals here are taken without the range checks that the MemoryType above
            ' 0 branch applies.
            Setup.Taratura(2).UM = CType(DatoUM, troUM)
            If ok Then ok = ReadConfig1Byte(Addr + 34, DatoDecim)
            Setup.Taratura(2).Decim = DatoDecim

            If ok Then ok = ReadConfig1Byte(Addr + 35, DatoUM)
            Setup.Taratura(0).UM = CType(DatoUM, troUM)
            If ok Then ok = ReadConfig1Byte(Addr + 36, DatoDecim)
            Setup.Taratura(0).Decim = DatoDecim

            If ok Then ok = ReadConfig1Byte(Addr + 37, DatoUM)
            Setup.Taratura(1).UM = CType(DatoUM, troUM)
            If ok Then ok = ReadConfig1Byte(Addr + 38, DatoDecim)
            Setup.Taratura(1).Decim = DatoDecim

            'Misura 2
            Addr = CUInt(Setup.Misura(1).AddressOpzioni)

            ' Measure 1's block uses the same field offsets and fills slots 5, 3 and 4.
            If ok Then ok = ReadConfig1Byte(Addr + 7, DatoL)
            If ok Then ok = ReadConfig1Byte(Addr + 8, DatoH)
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            If ok Then Setup.Taratura(5).Offset = CInt(IIf((Dato And &H8000) <> 0&, Dato - (&H10000), Dato))
            If ok Then ok = ReadConfig1Byte(Addr + 9, DatoL)
            If ok Then ok = ReadConfig1Byte(Addr + 10, DatoH)
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            If ok Then Setup.Taratura(3).Offset = CInt(IIf((Dato And &H8000) <> 0&, Dato - (&H10000), Dato))
            If ok Then ok = ReadConfig1Byte(Addr + 11, DatoL)
            If ok Then ok = ReadConfig1Byte(Addr + 12, DatoH)
            If ok Then Dato = CLng(DatoL) + CLng(DatoH) * 256&
            If ok Then Setup.Taratura(4).Offset = CInt(IIf((Dato And &H8000) <> 0&, Dato - (&H10000), Dato))

            If ok Then ok = ReadConfig1Byte(Addr + 39, DatoL)
            If ok Then ok = ReadConfig1Byte(Addr + 40, DatoH)
            If ok Then
                Dato = CLng(DatoL) + CLng(DatoH) * 256&
                If Dato = 0 Then Dato = 1
            End If
            If ok Then Setup.Taratura(5).Gain = CSng(Dato / 10000)
            If ok Then ok = ReadConfig1Byte(Addr + 41, DatoL)
            If ok Then ok = ReadConfig1Byte(Addr + 42, DatoH)
            If ok Then
                Dato = CLng(DatoL) + CLng(DatoH) * 256&
                If Dato = 0 Then Dato = 1
            End If
            If ok Then Setup.Taratura(3).Gain = CSng(Dato / 10000)
            If ok Then ok = ReadConfig1Byte(Addr + 43, DatoL)
            If ok Then ok = ReadConfig1Byte(Addr + 44, DatoH)
            If ok Then
                Dato = CLng(DatoL) + CLng(DatoH) * 256&
                If Dato = 0 Then Dato = 1
            End If
            If ok Then Setup.Taratura(4).Gain = CSng(Dato / 10000)

            If ok Then ok = ReadConfig1Byte(Addr + 33, DatoUM)
            Setup.Taratura(5).UM = CType(DatoUM, troUM)
            If ok Then ok = ReadConfig1Byte(Addr + 34, DatoDecim)
            Setup.Taratura(5).Decim = DatoDecim

            If ok Then ok = ReadConfig1Byte(Addr + 35, DatoUM)
            Setup.Taratura(3).UM = CType(DatoUM, troUM)
            If ok Then ok = ReadConfig1Byte(Addr + 36, DatoDecim)
            Setup.Taratura(3).Decim = DatoDecim

            If ok Then ok = ReadConfig1Byte(Addr + 37, DatoUM)
            Setup.Taratura(4).UM = CType(DatoUM, troUM)
            If ok Then ok = ReadConfig1Byte(Addr + 38, DatoDecim)
            Setup.Taratura(4).Decim = DatoDecim

            ' This layout carries no reverse flags, so every slot is cleared.
            Setup.Taratura(0).Reverse = False
            Setup.Taratura(1).Reverse = False
            Setup.Taratura(2).Reverse = False
            Setup.Taratura(3).Reverse = False
            Setup.Taratura(4).Reverse = False
            Setup.Taratura(5).Reverse = False

        End If

        Return ok
    End Function


#Region "Blocco Strumento"

    Public Enum LockReason
        ReadSetup
        WriteOperation
        ReadOperation
    End Enum

    ''' <summary>
    ''' Only ReadSetup causes device traffic, locking each used measure in turn; any other reason
    ''' returns True with Locked True and sends nothing. Locked ends True only if every used measure
    ''' reported locked. The result is False if any request failed, though the remaining measures
    ''' are still tried.
    ''' </summary>
    Public Function BloccaStrumento(Reason As LockReason, Optional ByRef Locked As Boolean = False) As Boolean
        Dim ok As Boolean = True
        Locked = True
        Dim LokedThis As Boolean
        If Reason = LockReason.ReadSetup Then
            For I = 1 To NumberMeasureMax(TipoStrumento)
                If Setup.Misura(I - 1).Tipo <> MeasureType.NOT_USED Then
                    If BloccaMisura(I - 1, Reason, LokedThis) = False Then ok = False
                    If LokedThis = False Then Locked = False
                End If
            Next
        End If
        Return ok
    End Function
    ''' <summary>
    ''' Sends cmd18 with the measure index and 0; the reply must carry one byte, and a value of 1
    ''' means locked. While TimerAquireUSB or TimerAquireETH is enabled, TESTCYLINDER measures are
    ''' not asked and report success with Locked False.
    ''' </summary>
    Public Function BloccaMisura(Measure As Integer, Reason As LockReason, Optional ByRef Locked As Boolean = False) As Boolean

        If (TimerAquireUSB.Enabled Or TimerAquireETH.Enabled) And Setup.Misura(Measure).Tipo = MeasureType.TESTCYLINDER Then
            Locked = False
            Return True
        End If

        buffTX(0) = 3
        buffTX(1) = troCOMMANDS.cmd18
        buffTX(2) = CType(Measure, Byte)
        buffTX(3) = 0

        If InviaRicevi() Then
            If buffRX(0) = 1 Then
                Locked = buffRX(1) = 1
                Return True
            End If
        End If

        Return False

    End Function

#End Region

    ''' <summary>
    ''' Fills Buffer from StartFrom with numByte configuration bytes starting at Addr. The flash
    ''' branch reads byte by byte at Addr + AddressFlash and XORs each byte with &amp;HB3. The PRAM
    ''' branch reads directly, and the buffered branch asks the device to copy the data into its
    ''' buffer and then reads it back.
    ''' </summary>
    Private Function ReadConfigBytes(Addr As Long, numByte As Integer, ByRef Buffer() As Byte, Optional StartFrom As Integer = 0) As Boolean

        Dim ok As Boolean
        Dim i As Integer, Dato As Byte

        If ConfigurazioneInFlash Then
            ok = True
            For i = 0 To numByte - 1
                If ok Then ok = ReadFlash1Byte(CUInt(Addr + CLng(Setup.AddressFlash)), Dato)
                Buffer(i + StartFrom) = CByte(Dato Xor &HB3)
            Next
        ElseIf ConfigurazioneInPRAM Then
            If Not UpdateMode Then
                ok = ok
            End If
            ' In update mode, multi-byte reads are split into single-byte calls; ReadConfig1Byte
            ' comes back here with numByte 1 and so reaches ReadPRamBytes2.
            If UpdateMode And numByte > 1 Then
                For i = 0 To numByte - 1
                    ok = ReadConfig1Byte(Addr + i, Dato)
                    If Not ok Then Exit For
                    Buffer(i + StartFrom) = Dato
                Next
            Else
                ok = ReadPRamBytes2(CUInt((Addr)), numByte, Buffer, CUInt(StartFrom))

            End If

        Else

            ' Each chunk writes a four-byte request header at AddressBuffer (address low byte,
            ' address high byte, 0, count), runs memREAD, then reads the data from AddressBuffer +
            ' 4. Chunks are capped at 255 bytes and at SizeBuffer − 4, so 600 bytes with
            ' SizeBuffer 200 go as 196, 196, 196 and 12. Only the low 16 bits of the address reach
            ' the header.
            ok = True
            Dim AddressL As Integer, AddressH As Integer
            Dim NumByteToRead As Integer
            Dim i1 As Integer = 0
            While True
                NumByteToRead = numByte - i1
                If NumByteToRead > 255 Then
                    NumByteToRead = 255
                End If
                If NumByteToRead > (Setup.SizeBuffer - 4) Then
                    NumByteToRead = Setup.SizeBuffer - 4
                End If
                AddressL = CInt((Addr + i1) And &HFF&)
                AddressH = CInt(((Addr + i1) And &HFF00&) / 256)
                If ok Then ok = WritePRam1Byte((CUInt((Setup.AddressBuffer) + 0)), AddressL)
                If ok Then ok = WritePRam1Byte((CUInt((Setup.AddressBuffer) + 1)), AddressH)
                If ok Then ok = WritePRam1Byte((CUInt((Setup.AddressBuffer) + 2)), 0)
                If ok Then ok = WritePRam1Byte((CUInt((Setup.AddressBuffer) + 3)), NumByteToRead)
                If ok Then ok = MemoryAccess(troMEMACCESS.memREAD)
                If ok Then ok = ReadPRamBytes2((CUInt((Setup.AddressBuffer) + 4)), NumByteToRead, Buffer, CUInt((StartFrom + i1)))
                i1 = i1 + NumByteToRead
                If i1 >= numByte Then
                    Exit While
                End If
                If Not ok Then Exit While
            End While
        End If

        Return ok

    End Function
    ''' <summary>
    ''' Dato is assigned whether or not the read succeeded, so callers must check the result before
    ''' using it.
    ''' </summary>
    Private Function ReadConfig1Byte(Addr As Long, ByRef Dato As Byte) As Boolean

        Dim ok As Boolean
        Dim Buffer(0) As Byte

        ok = ReadConfigBytes(Addr, 1, Buffer)
        Dato = Buffer(0)
        Return ok

    End Function
    ''' <summary>
    ''' Mirrors ReadConfigBytes: the flash branch stages each byte through WriteFlash1, the PRAM
    ''' branch writes directly, and the buffered branch sends a header plus the data to
    ''' AddressBuffer and runs memWRITE.
    ''' </summary>
    Public Function WriteConfigBytes(Addr As Long, numByte As Integer, Buffer() As Byte, Optional StartFrom As Integer = 0) As Boolean

        Dim ok As Boolean
        Dim i As Integer

        If ConfigurazioneInFlash Then
            ok = True
            For i = 0 To numByte - 1
                If ok Then ok = WriteFlash1(Addr + CLng(Setup.AddressFlash) + i, Buffer(i + StartFrom))
            Next

        ElseIf ConfigurazioneInPRAM Then

            For i = 0 To numByte - 1
                If Addr + i = &HD7 Then
                    ok = ok
                End If
            Next


            ok = WritePRamBytes(Addr, numByte, Buffer, StartFrom)
        Else
            Dim Size As Integer
            Dim i1 As Integer = 0
            While True
                ' The buffered branch never lets one request cross a 256-byte page. If the first
                ' and last addresses of the remaining span differ in their high byte, it writes up
                ' to the page end through a recursive call and loops. Addr &H01F0 with 40 bytes
                ' goes as 16 bytes up to &H01FF, then 24 bytes from &H0200.
                If ((Addr + i1) And &HFF00&) <> (((Addr + i1 + (numByte - i1) - 1) And &HFF00&)) Then
                    Size = CInt(256& - ((Addr + i1) And &HFFL))
                    ok = WriteConfigBytes(Addr + i1, Size, Buffer, i1 + StartFrom)
                    i1 += Size
                    If i1 >= numByte Then Exit While
                    If Not ok Then Exit While
                Else
                    ' A page chunk larger than SizeBuffer − 4 fails instead of being split
                    ' further.
                    ok = ((numByte - i1) + 4) <= Setup.SizeBuffer
                    If ok Then
                        Dim numByte1 As UInt16 = CUShort(numByte - i1)
                        Dim buffer1(numByte1 + 4) As Byte
                        Dim Add1 As UInt16 = CUShort(Addr + i1)
                        Dim AddressBytes() As Byte = BitConverter.GetBytes(Add1)
                        buffer1(0) = AddressBytes(0)
                        buffer1(1) = AddressBytes(1)
                        buffer1(2) = 0
                        buffer1(3) = CByte(numByte1)
                        For i = 0 To numByte1 - 1
                            buffer1(4 + i) = Buffer(i + StartFrom + i1)
                        Next i
                        ok = WritePRamBytes(Setup.AddressBuffer, numByte1 + 4, buffer1)
                        If ok Then ok = MemoryAccess(troMEMACCESS.memWRITE)
                    End If
                    Exit While

                End If
            End While
        End If

        Return ok

    End Function
    Private Function WriteConf1Byte(Addr As Long, Dato As Byte) As Boolean
        Dim Buffer(0) As Byte
        Buffer(0) = Dato
        Return WriteConfigBytes(Addr, 1, Buffer)
    End Function


    ''' <summary>
    ''' Reads one flash byte with cmd24 and a 24-bit little-endian address; success needs a one-byte
    ''' reply.
    ''' </summary>
    Private Function ReadFlash1Byte(Addr As UInt32, ByRef Dato As Byte) As Boolean

        AspettaPerRicezioneInCorso()

        Dim AddressBytes() As Byte = BitConverter.GetBytes(Addr)
        buffTX(0) = 4
        buffTX(1) = troCOMMANDS.cmd24
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        If InviaRicevi() Then
            Dato = buffRX(1)
            Return buffRX(0) = 1
        End If
        Return False

    End Function
    ''' <summary>
    ''' Reads the byte at Addr and the one after it; CloseWriteFlash and ClearFlash use it to verify
    ''' data in pairs.
    ''' </summary>
    Public Function ReadFlash(Addr As Long, ByRef ByteL As Integer, ByRef ByteH As Integer) As Boolean
        Dim ok As Boolean = False
        ok = ReadFlash1Byte(CUInt(Addr), ByteL)
        If ok Then
            ok = ReadFlash1Byte(CUInt(Addr + 1), ByteH)
        End If
        Return ok
    End Function
    ''' <summary>
    ''' In flash mode, moving FlashEraseBytes or more past WriteAddress closes the current block and
    ''' copies the next one. The byte then goes to PRAM at 524288 − FlashEraseBytes + (Addr −
    ''' WriteAddress), inside the top block below 512 × 1024. With 64-byte blocks, Addr =
    ''' WriteAddress + 10 lands at 524234.
    ''' </summary>
    Private Function WriteFlash1(Addr As Long, Dato As Integer) As Boolean

        Dim ok As Boolean

        If ConfigurazioneInFlash Then

            If (Addr - WriteAddress) >= Setup.FlashEraseBytes Then
                ok = CloseWriteFlash()
                If ok Then ok = CopyFlash(Addr)
            Else
                ok = True
            End If

            Dim Offset As Long = 524288 - Setup.FlashEraseBytes
            If ok Then ok = WritePRam1Byte((CUInt((Offset + Addr - WriteAddress))), Dato)
        Else

            Dim i As Integer
            ' Otherwise bytes are staged in 8-byte aligned blocks, so Addr &H1235 belongs to block
            ' &H1230 at position 5. Moving to another block flushes the staged one through
            ' CloseWriteFlash, and each new block starts filled with &HFF. The last block stays
            ' staged until CloseWriteFlash runs.
            Dim Base1 As Long = WriteAddress And (&H7FFFFFF8)
            Dim Base2 As Long = Addr And (&H7FFFFFF8)

            If (Base1 <> Base2) And (Not WriteBufferEmpty) Then
                ok = CloseWriteFlash()
            Else
                ok = True
            End If
            If ok Then
                If WriteBufferEmpty Then
                    WriteAddress = CUInt((Addr And (&H7FFFFFF8)))
                    For i = 0 To 7
                        WriteBuffer(i) = &HFF
                    Next
                    WriteBufferEmpty = False
                End If
                i = CInt(Addr And 7)
                WriteBuffer(i) = CByte(Dato)
            End If

        End If

        Return ok

    End Function

    ''' <summary>
    ''' Works only in flash mode. The address must be aligned to FlashEraseBytes, which is checked
    ''' with the mask &amp;HFFFFFF − FlashEraseBytes + 1, so with 64-byte blocks &amp;H1040 passes
    ''' and &amp;H1041 fails. It then sends cmd34 with the 24-bit address and makes that address the
    ''' current WriteAddress.
    ''' </summary>
    Private Function CopyFlash(Addr As Long) As Boolean

        If ConfigurazioneInFlash Then

            Dim ok As Boolean
            Dim Base As Long = &HFFFFFF - Setup.FlashEraseBytes + 1

            ok = (Addr And Base) = Addr
            If ok Then
                AspettaPerRicezioneInCorso()
                buffTX(0) = 4
                buffTX(1) = troCOMMANDS.cmd34
                buffTX(2) = CByte((Addr And &HFF&))
                buffTX(3) = CByte(Int((Addr And &HFF00&) / 256))
                buffTX(4) = CByte(Int((Addr And &HFF0000) / 65536))
                ok = InviaDati()
                WriteAddress = CUInt(Addr)
            End If

            Return ok

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' In flash mode it erases the block at WriteAddress with ClearFlash and then sends cmd26 for
    ''' it. Otherwise, when a block is staged, it sends cmd26 with the address and all eight bytes.
    ''' It then reads them back in pairs and expects each read byte to equal the sent byte XOR
    ''' &amp;HB3, the same XOR that ReadConfigBytes applies to flash reads.
    ''' </summary>
    Private Function CloseWriteFlash() As Boolean

        Dim ok As Boolean = True
        Dim Dato1 As Integer, Dato2 As Integer
        If ConfigurazioneInFlash Then

            Dim Base As Long = &HFFFFFF - Setup.FlashEraseBytes + 1

            ok = ClearFlash(WriteAddress)
            If ok Then
                AspettaPerRicezioneInCorso()
                buffTX(0) = 4
                buffTX(1) = troCOMMANDS.cmd26
                buffTX(2) = CByte((WriteAddress And &HFFUL))
                buffTX(3) = CByte(Int((WriteAddress And &HFF00UL) / 256))
                buffTX(4) = CByte(Int((WriteAddress And &HFF0000UL) / 65536))
                ok = InviaDati()
            End If


            Return ok

        Else
            Dim i As Integer
            If Not WriteBufferEmpty Then
                AspettaPerRicezioneInCorso()
                ' The staging state is marked empty before sending, so a failed send or a failed
                ' check does not leave the block staged.
                WriteBufferEmpty = True
                buffTX(0) = 12
                buffTX(1) = troCOMMANDS.cmd26
                buffTX(2) = CByte((WriteAddress And &HFFUL))
                buffTX(3) = CByte(Int((WriteAddress And &HFF00UL) / 256))
                buffTX(4) = CByte(Int((WriteAddress And &HFF0000UL) / 65536))
                For i = 0 To 7
                    buffTX(5 + i) = WriteBuffer(i)
                Next
                ok = InviaDati()
                If ok Then
                    For i = 0 To 7 Step 2
                        ok = ReadFlash(WriteAddress + i, Dato1, Dato2)
                        If ok Then ok = (Dato1 = (WriteBuffer(i + 0) Xor &HB3)) And (Dato2 = (WriteBuffer(i + 1) Xor &HB3))
                        If Not ok Then Exit For
                    Next
                End If
            End If
        End If

        Return ok

    End Function

    ''' <summary>
    ''' Applies the same alignment rule as CopyFlash and sends cmd25 for the block. It then reads 64
    ''' bytes from Addr in pairs and requires every byte to read &amp;H4C.
    ''' </summary>
    Private Function ClearFlash(Addr As Long) As Boolean
        Dim ok As Boolean

        Dim Dato1 As Integer, Dato2 As Integer, i As Integer
        Dim Base As Long = (&HFFFFFF - Setup.FlashEraseBytes + 1)
        ok = Addr = ((Addr) And Base)
        If ok Then
            AspettaPerRicezioneInCorso()
            buffTX(0) = 4
            buffTX(1) = troCOMMANDS.cmd25
            buffTX(2) = CByte(((Addr) And &HFF&))
            buffTX(3) = CByte((Int(((Addr) And &HFF00&) / 256)))
            buffTX(4) = CByte((Int(((Addr) And &HFF0000) / 65536)))
            ok = InviaDati()
        End If

        If ok Then
            For i = 0 To 63 Step 2
                ok = ReadFlash(Addr + i, Dato1, Dato2)
                If ok Then ok = Dato1 = &H4C And Dato2 = &H4C
                If Not ok Then Exit For
            Next
        End If

        Return ok

    End Function

#Region "PRAM"

    ''' <summary>
    ''' Reads in frames of up to 18 bytes with cmd15, and each reply must report exactly the
    ''' requested count. 40 bytes go as 18 at Addr, 18 at Addr + 18 and 4 at Addr + 36. The
    ''' remainder address relies on the For loop leaving i at DataLen + 1, and a request for 0 bytes
    ''' sends nothing and returns True.
    ''' </summary>
    Private Function ReadPRamBytes2(Addr As UInt32, NumByte As Integer, ByRef Buffer() As Byte, Optional StartFrom As UInt32 = 0) As Boolean

        Dim ok As Boolean = True
        Dim i As Integer, DataLen As Integer, AddressBytes() As Byte
        Dim NumByteToRead As Integer

        DataLen = CInt(Int(NumByte / 18))
        For i = 1 To DataLen
            AspettaPerRicezioneInCorso()
            AddressBytes = BitConverter.GetBytes(CLng(Addr) + (i - 1) * 18)
            buffTX(0) = 5
            buffTX(1) = troCOMMANDS.cmd15
            buffTX(2) = AddressBytes(0)
            buffTX(3) = AddressBytes(1)
            buffTX(4) = AddressBytes(2)
            buffTX(5) = 18
            ok = InviaRicevi()
            If buffRX(0) <> 18 Then ok = False
            If Not ok Then Exit For
            For NumByteToRead = 1 To 18
                Buffer((NumByteToRead) + StartFrom - 1 + (i - 1) * 18) = buffRX(NumByteToRead)
            Next
        Next

        If ok Then
            NumByteToRead = NumByte - (DataLen * 18)
            If NumByteToRead > 0 Then
                AspettaPerRicezioneInCorso()
                AddressBytes = BitConverter.GetBytes(CLng(Addr) + (i - 1) * 18)
                buffTX(0) = 5
                buffTX(1) = troCOMMANDS.cmd15
                buffTX(2) = AddressBytes(0)
                buffTX(3) = AddressBytes(1)
                buffTX(4) = AddressBytes(2)
                buffTX(5) = CByte(NumByteToRead)
                ok = InviaRicevi()
                If buffRX(0) <> NumByteToRead Then ok = False
                If ok Then
                    For i = 1 To NumByteToRead
                        Buffer((i) + StartFrom - 1 + DataLen * 18) = buffRX(i)
                    Next
                End If
            End If
        End If

        Return ok
    End Function
    ''' <summary>
    ''' Uses the same frame as ReadNVRam1Byte, preceded by AspettaPerRicezioneInCorso.
    ''' </summary>
    Private Function ReadPRam1Byte(Addr As Long, ByRef Dato As Byte) As Boolean

        AspettaPerRicezioneInCorso()
        Dim AddressBytes() As Byte = BitConverter.GetBytes(Addr)
        buffTX(0) = 5
        buffTX(1) = troCOMMANDS.cmd15
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        buffTX(5) = 1
        If InviaRicevi() Then
            Dato = buffRX(1)
            Return buffRX(0) = 1
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Writes with cmd14 frames of 18 data bytes, where buffTX(0) = 23 counts the command, three
    ''' address bytes, the count and the data. The remainder frame has 5 + n, so 22 bytes go as 18
    ''' at Addr and 4 at Addr + 18 with buffTX(0) = 9. No reply is read.
    ''' </summary>
    Public Function WritePRamBytes(Addr As Long, numByte As Integer, Buffer() As Byte, Optional StartFrom As Integer = 0) As Boolean

        Dim ok As Boolean = True
        Dim i As Integer, DataLen As Integer
        Dim Add As Long, AddressBytes() As Byte
        Dim NumByteToWrite As Integer

        DataLen = CInt(Int(numByte / 18))

        For i = 1 To DataLen
            AspettaPerRicezioneInCorso()
            Add = Addr + (i - 1) * 18
            AddressBytes = BitConverter.GetBytes(Add)
            buffTX(0) = 23
            buffTX(1) = troCOMMANDS.cmd14
            buffTX(2) = AddressBytes(0)
            buffTX(3) = AddressBytes(1)
            buffTX(4) = AddressBytes(2)
            buffTX(5) = 18
            For NumByteToWrite = 0 To 17
                buffTX((6) + NumByteToWrite) = Buffer(NumByteToWrite + (i - 1) * 18 + StartFrom)
            Next
            ok = InviaDati()
            If Not ok Then Exit For
        Next

        If ok Then
            NumByteToWrite = numByte - (DataLen * 18)
            If NumByteToWrite > 0 Then
                AspettaPerRicezioneInCorso()
                Add = Addr + (DataLen * 18)
                buffTX(0) = CByte(5 + NumByteToWrite)
                buffTX(1) = troCOMMANDS.cmd14
                buffTX(2) = CByte(Add And &HFF&)
                buffTX(3) = CByte(Int((Add And &HFF00&) / 256))
                buffTX(4) = CByte(Int((Add And &HFF0000) / 65536))
                buffTX(5) = CByte(NumByteToWrite)
                For i = 0 To NumByteToWrite - 1
                    buffTX((6) + i) = Buffer(i + (DataLen * 18) + StartFrom)
                Next i
                ok = InviaDati()
            End If
        End If

        Return ok
    End Function

    ''' <summary>
    ''' Uses the same one-byte frame as WriteNVRam1Byte, preceded by AspettaPerRicezioneInCorso;
    ''' Dato is only read, despite being ByRef.
    ''' </summary>
    Private Function WritePRam1Byte(Addr As UInt32, ByRef Dato As Byte) As Boolean

        AspettaPerRicezioneInCorso()

        Dim AddressBytes() As Byte = BitConverter.GetBytes(Addr)

        buffTX(0) = 6
        buffTX(1) = troCOMMANDS.cmd14
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        buffTX(5) = 1
        buffTX(6) = CByte(Dato And 255)

        Return InviaDati()

    End Function

    ''' <summary>
    ''' Sent by MemoryAccess as the argument byte of cmd34; MemoryAccess sends 0 in the same
    ''' position when polling.
    ''' </summary>
    Private Enum troMEMACCESS
        memREAD = 3
        memWRITE = 5
    End Enum

    ''' <summary>
    ''' Starts the operation with cmd34, which needs a one-byte reply, then polls with argument 0
    ''' until bit 0 of the returned byte clears. Polling ends with False after 800 ms measured by
    ''' the Stopwatch, and a failed poll also ends with False.
    ''' </summary>
    Private Function MemoryAccess(Comando As troMEMACCESS) As Boolean

        AspettaPerRicezioneInCorso()

        buffTX(0) = 2
        buffTX(1) = troCOMMANDS.cmd34
        buffTX(2) = CByte(Comando)
        Dim ok = InviaRicevi()
        If ok Then ok = buffRX(0) = 1
        If ok Then
            If Comando <> 0 Then
                Dim MyWatch = Stopwatch.StartNew()
                While True
                    AspettaPerRicezioneInCorso()
                    buffTX(0) = 2
                    buffTX(1) = troCOMMANDS.cmd34
                    buffTX(2) = 0
                    ok = InviaRicevi()
                    If ok Then ok = buffRX(0) = 1
                    If Not ok Then Exit While
                    If (buffRX(1) And 1) = 0 Then Exit While 'Accesso memoria terminato
                    If MyWatch.ElapsedMilliseconds > 800 Then
                        ok = False
                        Exit While
                    End If
                End While
            End If
        End If

        Return ok

    End Function


#End Region

    ''' <summary>
    ''' Reads a length-prefixed string: Buffer(Addr) is the length and the characters follow, capped
    ''' at MaxLen. Bytes 5, P, R, E, S, S give "PRESS", and a length of 20 with MaxLen 15 keeps the
    ''' first 15. Chr maps each byte through the current ANSI code page.
    ''' </summary>
    Private Function ConvBufferToString(Addr As UInt32, Buffer() As Byte, MaxLen As Integer) As String
        Dim i As Integer, Len As Integer

        ConvBufferToString = ""
        Len = Buffer(CInt(Addr))
        If Len > MaxLen Then Len = MaxLen
        For i = 1 To Len
            ConvBufferToString = ConvBufferToString & Chr(Buffer(CInt(Addr + i)))
        Next

    End Function

#Region "NVRAM"

    ''' <summary>
    ''' Reads one byte with cmd15 and count 1; the reply must report exactly one byte.
    ''' </summary>
    Private Function ReadNVRam1Byte(Addr As UInt32, ByRef Dato As Byte) As Boolean

        Dim AddressBytes() As Byte = BitConverter.GetBytes(Addr)
        buffTX(0) = 5
        buffTX(1) = troCOMMANDS.cmd15
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        buffTX(5) = 1
        If InviaRicevi() Then
            Dato = buffRX(1)
            Return buffRX(0) = 1
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Asks for two bytes and combines them little-endian; the reply must report exactly two.
    ''' </summary>
    Private Function ReadNVRam2Byte(Addr As UInt32, ByRef Dato As UInt16) As Boolean

        Dim AddressBytes() As Byte = BitConverter.GetBytes(Addr)
        buffTX(0) = 5
        buffTX(1) = troCOMMANDS.cmd15
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        buffTX(5) = 2
        If InviaRicevi() Then
            Dato = BitConverter.ToUInt16(buffRX, 1)
            Return buffRX(0) = 2
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Uses the same 18-byte framing as ReadPRamBytes2, but stores the data from Buffer(1) and
    ''' leaves Buffer(0) untouched, which is the layout ReadStringa reads back.
    ''' </summary>
    Private Function ReadNVRamBytes(Addr As UInt32, numByte As Integer, ByRef Buffer() As Byte) As Boolean

        Dim ok As Boolean = True
        Dim i As Integer, DataLen As Integer, AddressBytes() As Byte
        Dim NumByteToRead As Integer, Add As Long


        DataLen = CInt(Int(numByte / 18))
        For i = 1 To DataLen
            Add = CLng(Addr) + (i - 1) * 18
            AddressBytes = BitConverter.GetBytes(Add)
            buffTX(0) = 5
            buffTX(1) = troCOMMANDS.cmd15
            buffTX(2) = AddressBytes(0)
            buffTX(3) = AddressBytes(1)
            buffTX(4) = AddressBytes(2)
            buffTX(5) = 18
            ok = InviaRicevi()
            If buffRX(0) <> 18 Then ok = False
            If Not ok Then Exit For
            For NumByteToRead = 1 To 18
                Buffer((NumByteToRead) + (i - 1) * 18) = buffRX(NumByteToRead)
            Next
        Next

        If ok Then
            NumByteToRead = numByte - (DataLen * 18)
            If NumByteToRead > 0 Then
                Add = CLng(Addr) + (i - 1) * 18
                AddressBytes = BitConverter.GetBytes(Add)
                buffTX(0) = 5
                buffTX(1) = troCOMMANDS.cmd15
                buffTX(2) = AddressBytes(0)
                buffTX(3) = AddressBytes(1)
                buffTX(4) = AddressBytes(2)
                buffTX(5) = CByte(NumByteToRead)
                ok = InviaRicevi()
                If buffRX(0) <> NumByteToRead Then ok = False
                If ok Then
                    For i = 1 To NumByteToRead
                        Buffer((i) + DataLen * 18) = buffRX(i)
                    Next
                End If
            End If
        End If

        Return ok

    End Function

    ''' <summary>
    ''' The first byte at Addr is the length. One 18-byte read returns it together with up to 17
    ''' characters, and a longer string continues from Addr + 18. A length of 20 therefore gives 17
    ''' characters from the first frame and 3 from the second.
    ''' </summary>
    Private Function ReadStringa(Addr As UInt32, ByRef Testo As String) As Boolean

        Dim Dato As Integer, AddressBytes() As Byte, i As Integer, Buffer() As Byte, ok As Boolean
        Dim NumCaratteri As Integer

        AddressBytes = BitConverter.GetBytes(Addr)
        Testo = ""
        buffTX(0) = 5
        buffTX(1) = troCOMMANDS.cmd15
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        buffTX(5) = 18
        ok = InviaRicevi()
        If ok Then
            Dato = buffRX(1)
            ok = buffRX(0) = 18
        End If
        If ok Then
            ReDim Buffer(Dato)
            If Dato > 17 Then
                NumCaratteri = 17
            Else
                NumCaratteri = Dato
            End If
            For i = 1 To NumCaratteri
                Testo = Testo & Chr(buffRX(i + 1))
            Next
            NumCaratteri = Dato - 18 + 1
            If NumCaratteri > 0 Then
                ok = ReadNVRamBytes(CUInt((Addr) + 18&), NumCaratteri, Buffer)
                If ok = True Then
                    For i = 1 To NumCaratteri
                        Testo = Testo & Chr(Buffer(i))
                    Next
                End If
            End If
        End If

        Return ok

    End Function
    ''' <summary>
    ''' Writes one byte with cmd14 and count 1; no reply is read.
    ''' </summary>
    Public Function WriteNVRam1Byte(Addr As UInt32, Dato As Byte) As Boolean

        Dim AddressBytes() As Byte = BitConverter.GetBytes(Addr)
        buffTX(0) = 6
        buffTX(1) = troCOMMANDS.cmd14
        buffTX(2) = AddressBytes(0)
        buffTX(3) = AddressBytes(1)
        buffTX(4) = AddressBytes(2)
        buffTX(5) = 1
        buffTX(6) = Dato

        Return InviaDati()

    End Function

#End Region

#Region "Update Mode"

    ''' <summary>
    ''' Acts only when the requested state differs from UpdateMode, and otherwise returns True with
    ''' nothing sent. It sets or clears bit 7 of configuration byte 4, so &amp;H12 becomes &amp;H92
    ''' when activating. It then restarts the device, reloads the protocol and succeeds only if
    ''' UpdateMode now matches the request.
    ''' </summary>
    Public Function SetUpdateMode(Attiva As Boolean) As Boolean

        Dim ok As Boolean = True, utili As Integer
        If (Attiva And Not UpdateMode) Or (Not Attiva And UpdateMode) Then

            ok = ReadConfig1Byte(4, utili)
            If ok Then
                If Attiva Then
                    If ((utili And &H80) = 0) Then utili += &H80
                Else
                    If ((utili And &H80) = &H80) Then utili -= &H80
                End If
                ok = WriteConf1Byte(4, CByte(utili))
            End If

            If ok Then ok = RestartDevice()
            If ok Then ok = ReadProtocol()
            If ok Then ok = (Attiva = UpdateMode)

        End If

        Return ok

    End Function

    ''' <summary>
    ''' Inoltra la Noise ed evita problemi al build automatico
    ''' </summary>
    Private Sub TRO1protocol_Noise() Handles MyBase.Noise
        RaiseEvent Noise()
    End Sub

#End Region


End Class
