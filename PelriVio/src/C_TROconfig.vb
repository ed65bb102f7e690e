''' <summary>
''' Configurazione del dispositivo da inviare alla scheda. Questo profilo è indipendente dal tipo di misura e viene inviato
''' una volta sola. Poi in base alla misura che si vuole eseguire va inviato il profilo di misura specifico.
''' </summary>
Public Class C_TROconfig
    ''' <summary>
    ''' Sinottico is written as a number under the ServiceProtocol key, so these values must not
    ''' change once profiles have been saved.
    ''' </summary>
    Enum TipoSinottico
        NOT_USED = 0
        BASIC = 1
    End Enum

    ''' <summary>
    ''' Collezione di misure possibili
    ''' </summary>
    Public Measure() As C_TROmeasure
    Public Name As String

    Public Sinottico As TipoSinottico   'Tipo di sinottico da associare
    Public IndirizzoRS485 As Integer
    ''' <summary>
    ''' This is set only by the constructor and by Clone. It fixes the length of Measure, the
    ''' default transducers and ports, and which signals SignalValid lets Salva write.
    ''' </summary>
    Private TipoTRO As ZENRATIA.TROType     'Tipo di TRO da configurare
    Public ReadOnly Property InstrumentType As ZENRATIA.TROType 'Tipo di TRO da configurare
        Get
            Return TipoTRO
        End Get
    End Property
    Public SpeedRS485 As Integer        'Velocita della porta SERIALE
    Public InputClock As Integer        ' Porta del clock che riceve l'inremento
    Public InputDato As Integer         ' Porta che riceve la codifica
    Public InputLoad As Integer
    Public OutputClear As Integer       ' Porta di cancellazione
    Private MaxMeasure As Integer

    ''' <summary>
    ''' Clone allocates a new Measure array, so this copy does not share C_TROmeasure objects with
    ''' Source.
    ''' </summary>
    Public Sub New(ByVal Source As C_TROconfig)
        Clone(Source)
    End Sub

    ''' <summary>
    ''' The display name depends on the type. Every I/O port of the profile and of each measure
    ''' starts at -1, and only the ports set below get real numbers.
    ''' </summary>
    Public Sub New(Optional ByVal Type As ZENRATIA.TROType = ZENRATIA.TROType.typeUnknow)
        Dim Misura As Integer
        TipoTRO = Type
        If TipoTRO = ZENRATIA.TROType.typeUnknow Then
            Name = "[Empty]"
        ElseIf TipoTRO = ZENRATIA.TROType.typeZENRATIA Then
            Name = "TRO AUTOMATION"
        Else
            Name = "TRO 2"
        End If
        InputClock = -1
        InputDato = -1
        InputLoad = -1
        OutputClear = -1
        IndirizzoRS485 = 1
        Sinottico = TipoSinottico.NOT_USED
        SpeedRS485 = 9600
        ' Measure has NumberMeasureMax entries, indexed from 0. The defaults below write
        ' Measure(0) and Measure(1), so NumberMeasureMax must be at least 2 for every instrument
        ' type, or these writes throw IndexOutOfRangeException.
        ReDim Measure(ZENRATIA.NumberMeasureMax(InstrumentType) - 1)
        For Misura = 0 To UBound(Measure)
            Measure(Misura) = New C_TROmeasure(InstrumentType)
        Next
        ' Encoder 1 su Press 1 / Encoder 2 su Press 2
        Measure(0).TrasdX = ZENRATIA.Transducers.Encoder1
        ' On ZENRATIA, force comes from the load cells. Every other type uses Analog3 and Analog4.
        If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
            Measure(0).TrasdY = ZENRATIA.Transducers.LoadCell1
        Else
            Measure(0).TrasdY = ZENRATIA.Transducers.Analog3
        End If
        Measure(1).TrasdX = ZENRATIA.Transducers.Encoder2
        If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
            Measure(1).TrasdY = ZENRATIA.Transducers.LoadCell2
        Else
            Measure(1).TrasdY = ZENRATIA.Transducers.Analog4
        End If
        ' Position is in millimetres with 2 decimals and force in daN with no decimals, the same
        ' for both presses.
        Measure(0).UnitAxisX = ZENRATIA.troUM.troUM_Millimetri
        Measure(0).DecimalsAxisX = 2
        Measure(0).UnitAxisY = ZENRATIA.troUM.troUM_DecaNewton
        Measure(0).DecimalsAxisY = 0
        Measure(1).UnitAxisX = ZENRATIA.troUM.troUM_Millimetri
        Measure(1).DecimalsAxisX = 2
        Measure(1).UnitAxisY = ZENRATIA.troUM.troUM_DecaNewton
        Measure(1).DecimalsAxisY = 0
        Measure(0).Name = "Press 1"
        Measure(0).Type = ZENRATIA.MeasureType.PRESS
        Measure(1).Name = "Press 2"
        Measure(1).Type = ZENRATIA.MeasureType.PRESS
        ' PORTE DI RIFERIMENTO PER LE MISURE
        For Misura = 0 To ZENRATIA.NumberMeasureMax(InstrumentType) - 1
            ' Only PRESS measures, which are Measure(0) and Measure(1) here, get START and output
            ' ports. Each measure owns four outputs starting at index * 4. For example, Measure(1)
            ' gets START 1 on ZENRATIA or 3 otherwise, GOOD 4, REJECTED 5, GO 6 and CONTACT 7.
            If Measure(Misura).Type <> ZENRATIA.MeasureType.NOT_USED Then
                If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
                    Measure(Misura).InOutPort(ZENRATIA.Signals.InputSTART) = Misura
                Else
                    Measure(Misura).InOutPort(ZENRATIA.Signals.InputSTART) = Misura + 2
                End If
                Measure(Misura).InOutPort(ZENRATIA.Signals.OutputGOOD) = Misura * 4 + 0
                Measure(Misura).InOutPort(ZENRATIA.Signals.OutputREJECTED) = Misura * 4 + 1
                Measure(Misura).InOutPort(ZENRATIA.Signals.OutputGO) = Misura * 4 + 2
                Measure(Misura).InOutPort(ZENRATIA.Signals.OutputCONCTACT) = Misura * 4 + 3
            End If
            ' The TDC port depends on the X encoder, not on the measure index. Every C_TROmeasure
            ' starts on Encoder1, so measures left NOT_USED also receive the Encoder1 TDC port.
            If Measure(Misura).TrasdX = ZENRATIA.Transducers.Encoder1 Then
                If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
                    Measure(Misura).InOutPort(ZENRATIA.Signals.InputTDC) = 2
                Else
                    Measure(Misura).InOutPort(ZENRATIA.Signals.InputTDC) = 0
                End If
            End If
            If Measure(Misura).TrasdX = ZENRATIA.Transducers.Encoder2 Then
                If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
                    Measure(Misura).InOutPort(ZENRATIA.Signals.InputTDC) = 3
                Else
                    Measure(Misura).InOutPort(ZENRATIA.Signals.InputTDC) = 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' This returns False if OpenFile cannot be set. Otherwise it returns Salvato as read after
    ''' File.Salva().
    ''' </summary>
    Public Function SalvaFile(ByVal NomeFile As String) As Boolean
        Dim File As New CIniFile
        File.File = NomeFile

        File.OpenFile = True
        SalvaFile = File.OpenFile
        If SalvaFile Then
            Salva(File)
            File.OpenFile = False
            File.Salva()
            SalvaFile = File.Salvato
        End If
    End Function

    ''' <summary>
    ''' This writes GENERAL, then MEASURE1 to MEASUREn for Measure(0) to Measure(n-1). Serial and
    ''' I/O keys are written only for ZENRATIA, so other types keep none of them in the file. xFile must
    ''' already be open.
    ''' </summary>
    Public Sub Salva(ByVal xFile As CIniFile)
        Dim Misura As Integer
        Dim Signal As ZENRATIA.Signals

        xFile.chiave = "GENERAL"
        xFile.Target = "Name"
        xFile.Value = Me.Name
        xFile.Target = "DeviceType"
        xFile.Value = Me.InstrumentType

        If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
            'AL'INTERNO DEL FILE DI CONFIGURAZIONE LE PORTE SI ESPIMONO INDICANDO I VERI NUMERI DEI BIT CHE COMPOGNONO LE PORTE!
            'ESEMPIO: SE VOGLIO LAVORARE CON LA RS485 DEVO IMPOSTARE IL PRIMO BIT DELLA PORTA UTILIZZATA CON IL VALORE 1.
            'IL VALORE 0 DISABILITA QUAlUNQUE SEGNALE DELLA PORTA INTERESSATA!!!!!
            xFile.Target = "RS485address"
            xFile.Value = IndirizzoRS485
            xFile.Target = "RS485Baudrate"
            xFile.Value = SpeedRS485
            xFile.Target = "ServiceProtocol"
            xFile.Value = Sinottico
            'salvo la configurazione di I/O
            xFile.Target = "nInputClock"
            xFile.Value = Me.InputClock
            xFile.Target = "nInputDato"
            xFile.Value = Me.InputDato
            xFile.Target = "nInputLoad"
            xFile.Value = Me.InputLoad
            xFile.Target = "nOutputClear"
            xFile.Value = Me.OutputClear
        End If
        ' Salvo le informazioni sulle misure
        For Misura = 1 To Measure.Count
            ' Section numbers start at 1, so Measure(0) is stored as MEASURE1.
            xFile.chiave = "MEASURE" & Misura
            xFile.Target = "Name"
            xFile.Value = Measure(Misura - 1).Name
            xFile.Target = "Type"
            xFile.Value = Measure(Misura - 1).Type
            xFile.Target = "SelectableOp"
            xFile.Value = Measure(Misura - 1).OperazioniSelezionabili
            xFile.Target = "OpArePhases"
            xFile.Value = Measure(Misura - 1).ConFasi
            xFile.Target = "SlaveMode"
            xFile.Value = Measure(Misura - 1).SlaveMode
            xFile.Target = "ExtStop"
            xFile.Value = Measure(Misura - 1).StopExt
            xFile.Target = "SelOpOnStart"
            xFile.Value = Measure(Misura - 1).SelOpOnStart
            xFile.Target = "Durata"
            xFile.Value = Measure(Misura - 1).MaxDurata
            xFile.Target = "AcqSpeed"
            xFile.Value = Measure(Misura - 1).AcqSpeed
            xFile.Target = "ResetPositionOnStart"
            xFile.Value = Measure(Misura - 1).QuotaInizioOnStart
            xFile.Target = "WaitZeroPosition"
            xFile.Value = Measure(Misura - 1).AspettaQuotaZero
            xFile.Target = "ForceAutoOffset"
            xFile.Value = Measure(Misura - 1).ForceAutoOffset
            xFile.Target = "EncoderResetMode"
            xFile.Value = Measure(Misura - 1).EncoderResetMode
            xFile.Target = "TransducerX"
            xFile.Value = Measure(Misura - 1).TrasdX
            xFile.Target = "TransReverseX"
            xFile.Value = Measure(Misura - 1).ReverseX
            xFile.Target = "UnitAxisX"
            xFile.Value = Measure(Misura - 1).UnitAxisX
            xFile.Target = "DecimalsAxisX"
            xFile.Value = Measure(Misura - 1).DecimalsAxisX
            xFile.Target = "TransducerY"
            xFile.Value = Measure(Misura - 1).TrasdY
            xFile.Target = "TransReverseY"
            xFile.Value = Measure(Misura - 1).ReverseY
            xFile.Target = "UnitAxisY"
            xFile.Value = Measure(Misura - 1).UnitAxisY
            xFile.Target = "DecimalsAxisY"
            xFile.Value = Measure(Misura - 1).DecimalsAxisY
            xFile.Target = "AbsoluteMaxValueADC"
            xFile.Value = Measure(Misura - 1).ForzaMassima
            xFile.Target = "CoeffA"
            xFile.Value = Measure(Misura - 1).CoeffA
            xFile.Target = "ReverseZeroPosition"
            xFile.Value = Measure(Misura - 1).ReverseZeroPosition
            xFile.Target = "PresetValue"
            xFile.Value = Measure(Misura - 1).PresetPositionTrasducer
            xFile.Target = "NameAxisY"
            xFile.Value = Measure(Misura - 1).NomeValore

            ' A port is saved only when SignalValid accepts the signal for this instrument and
            ' measure type. The key names come from SignalNameForFile.
            For Each Signal In [Enum].GetValues(GetType(ZENRATIA.Signals))
                If ZENRATIA.SignalValid(Me.InstrumentType, Measure(Misura - 1).Type, Signal) Then
                    xFile.Target = MeasureConstants.SignalNameForFile(Signal)
                    xFile.Value = Measure(Misura - 1)(Signal)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' GENERAL is selected before Carica because Carica reads the profile keys from the current
    ''' section. This returns False if the file cannot be opened.
    ''' </summary>
    Public Function CaricaFile(ByVal NomeFile As String) As Boolean
        Dim File As New CIniFile
        File.File = NomeFile

        File.OpenFile = True
        CaricaFile = File.OpenFile
        If CaricaFile Then
            File.chiave = "GENERAL"
            CaricaFile = Carica(File)
            File.OpenFile = False
        End If
    End Function

    ''' <summary>
    ''' This always returns True. Values are read from the section already current in xFile, under
    ''' the keys Salva writes, and measures go into the whole existing Measure array. TipoTRO is not
    ''' read, so the instrument type stays the one the profile was built with.
    ''' </summary>
    Public Function Carica(ByVal xFile As CIniFile) As Boolean
        Dim Misura As Integer
        Dim Signal As ZENRATIA.Signals

        xFile.Target = "Name"
        Name = xFile.ValString

        If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
            xFile.Target = "ServiceProtocol"
            Sinottico = xFile.ValInteger
            xFile.Target = "RS485address"
            IndirizzoRS485 = xFile.ValInteger
            xFile.Target = "RS485Baudrate"
            SpeedRS485 = xFile.ValLong

            xFile.Target = "nInputClock"
            InputClock = xFile.ValInteger
            xFile.Target = "nInputDato"
            InputDato = xFile.ValInteger
            xFile.Target = "nInputLoad"
            InputLoad = xFile.ValInteger
            xFile.Target = "nOutputClear"
            OutputClear = xFile.ValInteger
        End If

        ' Sections are numbered from 1 and map to Measure(Misura - 1).
        For Misura = 1 To Measure.Count
            xFile.chiave = "MEASURE" & Misura
            xFile.Target = "Name"
            Measure(Misura - 1).Name = xFile.ValString
            xFile.Target = "Type"
            Measure(Misura - 1).Type = xFile.ValInteger
            xFile.Target = "Durata"
            Measure(Misura - 1).MaxDurata = xFile.ValSingle
            xFile.Target = "SelectableOp"
            Measure(Misura - 1).OperazioniSelezionabili = xFile.ValInteger
            xFile.Target = "OpArePhases"
            Measure(Misura - 1).ConFasi = xFile.ValBoolean
            xFile.Target = "SlaveMode"
            Measure(Misura - 1).SlaveMode = xFile.ValBoolean
            xFile.Target = "ExtStop"
            Measure(Misura - 1).StopExt = xFile.ValBoolean
            xFile.Target = "SelOpOnStart"
            Measure(Misura - 1).SelOpOnStart = xFile.ValBoolean
            xFile.Target = "AcqSpeed"
            Measure(Misura - 1).AcqSpeed = xFile.ValInteger
            xFile.Target = "ResetPositionOnStart"
            Measure(Misura - 1).QuotaInizioOnStart = xFile.ValBoolean
            xFile.Target = "WaitZeroPosition"
            Measure(Misura - 1).AspettaQuotaZero = xFile.ValBoolean
            xFile.Target = "ForceAutoOffset"
            Measure(Misura - 1).ForceAutoOffset = xFile.ValBoolean
            xFile.Target = "EncoderResetMode"
            Measure(Misura - 1).EncoderResetMode = xFile.ValInteger
            xFile.Target = "TransducerX"
            Measure(Misura - 1).TrasdX = xFile.ValInteger
            xFile.Target = "TransReverseX"
            Measure(Misura - 1).ReverseX = xFile.ValBoolean
            xFile.Target = "UnitAxisX"
            Measure(Misura - 1).UnitAxisX = xFile.ValInteger
            xFile.Target = "DecimalsAxisX"
            Measure(Misura - 1).DecimalsAxisX = xFile.ValInteger
            xFile.Target = "TransducerY"
            Measure(Misura - 1).TrasdY = xFile.ValInteger
            xFile.Target = "TransReverseY"
            Measure(Misura - 1).ReverseY = xFile.ValBoolean
            xFile.Target = "UnitAxisY"
            Measure(Misura - 1).UnitAxisY = xFile.ValInteger
            xFile.Target = "DecimalsAxisY"
            Measure(Misura - 1).DecimalsAxisY = xFile.ValInteger
            xFile.Target = "AbsoluteMaxValueADC"
            Measure(Misura - 1).ForzaMassima = xFile.ValInteger
            xFile.Target = "CoeffA"
            Measure(Misura - 1).CoeffA = xFile.ValInteger
            xFile.Target = "ReverseZeroPosition"
            Measure(Misura - 1).ReverseZeroPosition = xFile.ValLong
            xFile.Target = "PresetValue"
            Measure(Misura - 1).PresetPositionTrasducer = xFile.ValLong
            xFile.Target = "NameAxisY"
            Measure(Misura - 1).NomeValore = xFile.ValString

            ' The filter uses the Type just read from this section, so Tipo must stay before this
            ' loop; moving it after would filter on the previous value.
            For Each Signal In [Enum].GetValues(GetType(ZENRATIA.Signals))
                If ZENRATIA.SignalValid(Me.InstrumentType, Measure(Misura - 1).Type, Signal) Then
                    xFile.Target = MeasureConstants.SignalNameForFile(Signal)
                    Measure(Misura - 1)(Signal) = xFile.ValInteger
                End If
            Next
        Next
        Carica = True
    End Function

    ''' <summary>
    ''' The Measure array is rebuilt with Source's length. Each entry is a new C_TROmeasure filled
    ''' from Source, so the two profiles do not share measure objects.
    ''' </summary>
    Public Sub Clone(ByRef Source As C_TROconfig)
        Dim I As Int16
        Me.Name = Source.Name
        Me.TipoTRO = Source.InstrumentType
        Me.Sinottico = Source.Sinottico
        Me.IndirizzoRS485 = Source.IndirizzoRS485
        Me.SpeedRS485 = Source.SpeedRS485
        Me.InputClock = Source.InputClock
        Me.InputDato = Source.InputDato
        Me.InputLoad = Source.InputLoad
        Me.OutputClear = Source.OutputClear

        ReDim Me.Measure(Source.NumberOfMeasures - 1)
        For I = 0 To CInt(Me.NumberOfMeasures - 1)
            Me.Measure(I) = New C_TROmeasure(Me.TipoTRO)
            Me.Measure(I).Clone(Source.Measure(I))
        Next
    End Sub
    Public Function NumberOfMeasures() As Integer
        NumberOfMeasures = Measure.Length
    End Function
End Class
' Configurazione della singola misura
Public Class C_TROmeasure
    Implements ICloneable
    Public Type As ZENRATIA.MeasureType
    ''' <summary>
    ''' This is assigned only in New(InstrumentType).
    ''' </summary>
    Public ReadOnly Instrument As ZENRATIA.TROType
    Public Name As String
    Public OperazioniSelezionabili As Integer
    Public ConFasi As Boolean
    Public SlaveMode As Boolean
    Public StopExt As Boolean
    Public SelOpOnStart As Boolean ' Se impostato la prima operazione va selezionata in partenza con i selO
    Public QuotaInizioOnStart As Boolean ' Se impostato resetta la quota all'inizio della misura
    Public AspettaQuotaZero As Boolean ' Se impostato richiede l'azzeramento della posizione prima di pemettere le start automatiche
    Public ForceAutoOffset As Boolean ' Se impostato forza l'acquisizione dell'offset senza attendere il segnale di reset interno encoder
    Public MaxDurata As Single
    Public PresetPositionTrasducer As Long
    Public ReverseZeroPosition As Long
    ' Parametri per la acquisizione dal buffer e sua elaborazione plot
    Public TrasdX As ZENRATIA.Transducers
    Public ReverseX As Boolean
    Public UnitAxisX As ZENRATIA.troUM
    Public DecimalsAxisX As Integer
    Public TrasdY As ZENRATIA.Transducers
    Public ReverseY As Boolean
    Public UnitAxisY As ZENRATIA.troUM
    Public DecimalsAxisY As Integer

    Public ForzaMassima As Integer
    Public EncoderResetMode As Integer
    Public CoeffA As Integer  ' Coefficente di taratura (Y = A * X + B)
    Public umTempo As Integer   ' Nome unita del Tempo
    Public decimaliTempo As Integer ' Numero di decimali del tempo
    Public NomeValore As String
    Public AcqSpeed As Integer
    ''' <summary>
    ''' A VB array bound is the last index, so this holds the member count plus one slot. Indexing
    ''' by the Signal value requires every ZENRATIA.Signals value to lie between 0 and that member
    ''' count.
    ''' </summary>
    Private NumeroPorta(System.Enum.GetValues(GetType(ZENRATIA.Signals)).Length) As Integer ' Matrice delle porte di I/O assegnate in input e output

    ''' <summary>
    ''' As the default property, measure(Signal) reads or writes the port of that signal. A value
    ''' outside the array bounds throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property InOutPort(ByVal Signal As ZENRATIA.Signals) As Integer
        Get
            InOutPort = NumeroPorta(Signal)
        End Get
        Set(ByVal value As Integer)
            NumeroPorta(Signal) = value
        End Set
    End Property
    Public ReadOnly Property NumberOfSupportedType As Integer
        Get
            NumberOfSupportedType = [Enum].GetValues(GetType(ZENRATIA.MeasureType)).Length
        End Get
    End Property
    ''' <summary>
    ''' The answer comes from the enum member name: it is True only if the name starts with "Input",
    ''' compared case-insensitively, so renaming a member changes it. The Boolean is returned as the
    ''' String "True" or "False".
    ''' </summary>
    Public ReadOnly Property SignalIsInput(ByVal Signal As ZENRATIA.Signals) As String
        Get
            If InStr(Signal.ToString, "Input", vbTextCompare) = 1 Then
                SignalIsInput = True
            Else
                SignalIsInput = False
            End If
        End Get
    End Property
    Public ReadOnly Property SignalIsOutput(ByVal Signal As ZENRATIA.Signals) As String
        Get
            If InStr(Signal.ToString, "Output", vbTextCompare) = 1 Then
                SignalIsOutput = True
            Else
                SignalIsOutput = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The defaults are NOT_USED, an empty name, 1000 Hz acquisition, Encoder1 on X, LoadCell1 on Y
    ''' for ZENRATIA or Analog3 for other types, and every port at -1.
    ''' </summary>
    Public Sub New(ByVal InstrumentType As ZENRATIA.TROType)
        Dim Porta As Integer

        Instrument = InstrumentType
        Me.Type = ZENRATIA.MeasureType.NOT_USED
        Me.Name = ""
        Me.MaxDurata = 0.0
        Me.OperazioniSelezionabili = 0
        Me.ConFasi = False
        Me.SlaveMode = False
        Me.StopExt = False
        Me.SelOpOnStart = False
        Me.AcqSpeed = 1000                              ' Acquisizione [Hz]
        Me.QuotaInizioOnStart = False
        Me.AspettaQuotaZero = False
        Me.ForceAutoOffset = False
        Me.EncoderResetMode = 0
        Me.ForzaMassima = 0
        Me.CoeffA = 0
        Me.PresetPositionTrasducer = 0
        Me.NomeValore = "Value"
        Me.TrasdX = ZENRATIA.Transducers.Encoder1
        If InstrumentType = ZENRATIA.TROType.typeZENRATIA Then
            Me.TrasdY = ZENRATIA.Transducers.LoadCell1
        Else
            Me.TrasdY = ZENRATIA.Transducers.Analog3
        End If

        ' Count is the full array length, so the extra last slot is also set to -1.
        For Porta = 1 To NumeroPorta.Count
            NumeroPorta(Porta - 1) = -1
        Next
    End Sub

    ''' <summary>
    ''' This skips the defaults of New(InstrumentType): every value, Instrument too, comes from Source.
    ''' </summary>
    Public Sub New(ByVal Source As C_TROmeasure)
        Instrument = Source.Instrument
        Clone(Source)
    End Sub

    ''' <summary>
    ''' MemberwiseClone is shallow, so the copy shares the NumeroPorta array: changing a port on one
    ''' object changes it on the other.
    ''' </summary>
    Public Overloads Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' Copies every field but Instrument, and every port as it is, into a port array of its own.
    ''' </summary>
    Public Overloads Sub Clone(ByVal Misura As C_TROmeasure)
        Name = Misura.Name
        Type = Misura.Type
        OperazioniSelezionabili = Misura.OperazioniSelezionabili
        ConFasi = Misura.ConFasi
        SlaveMode = Misura.SlaveMode
        StopExt = Misura.StopExt
        SelOpOnStart = Misura.SelOpOnStart
        QuotaInizioOnStart = Misura.QuotaInizioOnStart
        AspettaQuotaZero = Misura.AspettaQuotaZero
        ForceAutoOffset = Misura.ForceAutoOffset
        MaxDurata = Misura.MaxDurata
        PresetPositionTrasducer = Misura.PresetPositionTrasducer
        TrasdX = Misura.TrasdX
        TrasdY = Misura.TrasdY
        ForzaMassima = Misura.ForzaMassima
        EncoderResetMode = Misura.EncoderResetMode
        CoeffA = Misura.CoeffA
        NomeValore = Misura.NomeValore
        AcqSpeed = Misura.AcqSpeed
        ReverseX = Misura.ReverseX
        ReverseY = Misura.ReverseY
        UnitAxisX = Misura.UnitAxisX
        UnitAxisY = Misura.UnitAxisY
        DecimalsAxisX = Misura.DecimalsAxisX
        DecimalsAxisY = Misura.DecimalsAxisY
        ReverseZeroPosition = Misura.ReverseZeroPosition
        umTempo = Misura.umTempo
        decimaliTempo = Misura.decimaliTempo
        ' Copio le porte ...
        NumeroPorta = CType(Misura.NumeroPorta.Clone(), Integer())
    End Sub

End Class
''' <summary>
''' Definizione delle costanti utizzate per la gestione delle misure e dei segnali collegati a essi
''' </summary>
Module MeasureConstants
    ''' <summary>
    ''' This is display text. Values without a case fall back to the enum member name.
    ''' </summary>
    Public ReadOnly Property TypeName(ByVal Type As ZENRATIA.MeasureType) As String
        Get
            Select Case Type
                Case ZENRATIA.MeasureType.NOT_USED : TypeName = "Not used"
                Case ZENRATIA.MeasureType.PRESS : TypeName = "PRESS: force and position measure"
                Case ZENRATIA.MeasureType.PEAKTOPEAK : TypeName = "PEAK TO PEAK: eccentricity measure"
                Case ZENRATIA.MeasureType.BASIC : TypeName = "BASIC: simple measure of a value"
                Case ZENRATIA.MeasureType.TESTCYLINDER : TypeName = "TEST CYLINDER: for test machine"
                Case Else : TypeName = Type.ToString
            End Select
        End Get
    End Property
    ' Ritorna il campo da visualizzare su configura input measure 
    Public ReadOnly Property SignalName(ByVal Signal As ZENRATIA.Signals) As String
        Get
            Select Case Signal
                Case ZENRATIA.Signals.InputSTART : SignalName = "Start"
                Case ZENRATIA.Signals.InputTDC : SignalName = "TDC"
                Case ZENRATIA.Signals.InputENABLE : SignalName = "Enable"
                Case ZENRATIA.Signals.InputSELECT_A : SignalName = "Operation selector bit 0"
                Case ZENRATIA.Signals.InputSELECT_B : SignalName = "Operation selector bit 1"
                Case ZENRATIA.Signals.InputSELECT_C : SignalName = "Operation selector bit 2"
                Case ZENRATIA.Signals.InputSELECT_D : SignalName = "Operation selector bit 3"
                Case ZENRATIA.Signals.InputIDLE : SignalName = "Completed"
                Case ZENRATIA.Signals.InputPRESET : SignalName = "Preset position"
                Case ZENRATIA.Signals.InputREMOTE : SignalName = "Remote autosave on"
                Case ZENRATIA.Signals.InputDIRECTION : SignalName = "Measure in traction"
                Case ZENRATIA.Signals.InputAux1 : SignalName = "Aux input 1"

                Case ZENRATIA.Signals.OutputGO : SignalName = "Go"
                Case ZENRATIA.Signals.OutputGOOD : SignalName = "Good"
                Case ZENRATIA.Signals.OutputREJECTED : SignalName = "Rejected"
                Case ZENRATIA.Signals.OutputRETRACTED : SignalName = "Retracted"
                Case ZENRATIA.Signals.OutputCONCTACT : SignalName = "Contact"
                Case ZENRATIA.Signals.OutputCHECK1 : SignalName = "Check point 1"
                Case ZENRATIA.Signals.OutputCHECK2 : SignalName = "Check point 2"
                Case ZENRATIA.Signals.OutputCHECK3 : SignalName = "Check point 3"
                Case ZENRATIA.Signals.OutputCHECK4 : SignalName = "Check point 4"
                Case ZENRATIA.Signals.OutputSETPOINT_Q : SignalName = "Position set-point"
                Case ZENRATIA.Signals.OutputSETPOINT_F : SignalName = "Force set-point"
                Case ZENRATIA.Signals.OutputMAIN_VALVE : SignalName = "Main cylinder valve"
                Case ZENRATIA.Signals.OutputAux1 : SignalName = "Aux output 1"
                Case Else
                    SignalName = Signal.ToString
            End Select
        End Get
    End Property
    ''' <summary>
    ''' These strings are the INI keys used by Salva and Carica and are matched exactly as written.
    ''' Changing one, even in spelling, leaves existing files without that port. InputAux1,
    ''' InputReset, InputBasket, InputHold, InputIncSN and OutputProtection have no case and use the
    ''' enum member name.
    ''' </summary>
    Public ReadOnly Property SignalNameForFile(ByVal Signal As ZENRATIA.Signals) As String
        Get
            Select Case Signal
                Case ZENRATIA.Signals.InputSTART : SignalNameForFile = "StartMeasure"
                Case ZENRATIA.Signals.InputTDC : SignalNameForFile = "TopDeadCourse"
                Case ZENRATIA.Signals.InputENABLE : SignalNameForFile = "EnableMeasure"
                Case ZENRATIA.Signals.InputSELECT_A : SignalNameForFile = "OperationSelectA"
                Case ZENRATIA.Signals.InputSELECT_B : SignalNameForFile = "OperationSelectB"
                Case ZENRATIA.Signals.InputSELECT_C : SignalNameForFile = "OperationSelectC"
                Case ZENRATIA.Signals.InputSELECT_D : SignalNameForFile = "OperationSelectD"
                Case ZENRATIA.Signals.InputIDLE : SignalNameForFile = "IdleStatus"
                Case ZENRATIA.Signals.InputPRESET : SignalNameForFile = "PresetPosition"
                Case ZENRATIA.Signals.InputREMOTE : SignalNameForFile = "RemoteCommand"
                Case ZENRATIA.Signals.InputDIRECTION : SignalNameForFile = "Direction"

                Case ZENRATIA.Signals.OutputGO : SignalNameForFile = "GoSignal"
                Case ZENRATIA.Signals.OutputGOOD : SignalNameForFile = "GoodSignal"
                Case ZENRATIA.Signals.OutputREJECTED : SignalNameForFile = "RejectedSignal"
                Case ZENRATIA.Signals.OutputRETRACTED : SignalNameForFile = "FullyRetracted"
                Case ZENRATIA.Signals.OutputCONCTACT : SignalNameForFile = "Conctact"
                Case ZENRATIA.Signals.OutputCHECK1 : SignalNameForFile = "SetPoint1"
                Case ZENRATIA.Signals.OutputCHECK2 : SignalNameForFile = "SetPoint2"
                Case ZENRATIA.Signals.OutputCHECK3 : SignalNameForFile = "SetPoint3"
                Case ZENRATIA.Signals.OutputCHECK4 : SignalNameForFile = "SetPoint4"
                Case ZENRATIA.Signals.OutputSETPOINT_Q : SignalNameForFile = "PositionSetpoint"
                Case ZENRATIA.Signals.OutputSETPOINT_F : SignalNameForFile = "ForceSetpoint"
                Case ZENRATIA.Signals.OutputMAIN_VALVE : SignalNameForFile = "MainValve"
                Case ZENRATIA.Signals.OutputAux1 : SignalNameForFile = "AuxOutput1"
                Case Else
                    SignalNameForFile = Signal.ToString
            End Select
        End Get
    End Property

End Module
