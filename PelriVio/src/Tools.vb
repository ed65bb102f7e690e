Module Tools
    ''' <summary>
    ''' Builds a new older-format profile from the current one and replaces whatever ProfiloVB6
    ''' referred to, so the caller's reference ends up pointing at the new object. Profilo itself is
    ''' only read.
    ''' </summary>
    Public Sub CreaProfiloVB6(ByRef ProfiloVB6 As TroConfig.ProfiloTro, ByVal Profilo As C_TROconfig)
        Dim I As Short
        ' Fields not assigned below keep whatever the ProfiloTro constructor sets. The loop writes
        ' array slots 1 up to NumberMeasureMax, so the arrays on the new object must already be
        ' large enough to take that highest index.
        ProfiloVB6 = New TroConfig.ProfiloTro
        ProfiloVB6.Nome = Profilo.Name
        ' Only typeZENRATIA keeps its own type. Every other instrument type, including an unknown one,
        ' is written as typeTRO2OP.
        If (Profilo.InstrumentType = ZENRATIA.TROType.typeZENRATIA) Then
            ProfiloVB6.TipoTRO = TroConfig.enumTROTYPE2.typeZENRATIA
        Else
            ProfiloVB6.TipoTRO = TroConfig.enumTROTYPE2.typeTRO2OP
        End If
        ' These pairs are copied as they are; two of them change name between the models,
        ' Sinottico to TipoSinottico and SpeedRS485 to SpeedSerialPort.
        ProfiloVB6.TipoSinottico = Profilo.Sinottico
        ProfiloVB6.IndirizzoRS485 = Profilo.IndirizzoRS485
        ProfiloVB6.SpeedSerialPort = Profilo.SpeedRS485
        ' Clock, data, load and clear numbers are copied unchanged. Unlike the per-measure signals
        ' below, they get no +1 shift.
        ProfiloVB6.nInputClock = Profilo.InputClock
        ProfiloVB6.nInputDato = Profilo.InputDato
        ProfiloVB6.nInputLoad = Profilo.InputLoad
        ProfiloVB6.nOutputClear = Profilo.OutputClear
        ' The count comes from Profilo.InstrumentType, not from the TipoTRO just written. A type
        ' that was labelled typeTRO2OP above still exports the number of measures NumberMeasureMax
        ' gives for its own type. Profilo.Measure must hold at least that many entries. If the
        ' count is 0, For I = 1 To 0 makes no passes and only the fields above are set.
        For I = 1 To ZENRATIA.NumberMeasureMax(Profilo.InstrumentType)
            ' With a count of 3, slots 1, 2 and 3 take Measure(0), Measure(1) and Measure(2).
            ProfiloVB6.NomeMisura(I) = Profilo.Measure(I - 1).Name
            ProfiloVB6.TipoMisura(I) = Profilo.Measure(I - 1).Type
            ProfiloVB6.OperazioniSelezionabili(I) = Profilo.Measure(I - 1).OperazioniSelezionabili
            ProfiloVB6.ConFasi(I) = Profilo.Measure(I - 1).ConFasi
            ' Several pairs change name across the models: RequireComputer with SlaveMode,
            ' ExternalStop with StopExt, AutoOffset with ForceAutoOffset, DurataCurve with
            ' MaxDurata, ForzaMassimaAssoluta with ForzaMassima, and AquireSpeed with AcqSpeed.
            ' ImportaProfiloVB6 uses the same pairs in reverse.
            ProfiloVB6.RequireComputer(I) = Profilo.Measure(I - 1).SlaveMode
            ProfiloVB6.ExternalStop(I) = Profilo.Measure(I - 1).StopExt
            ProfiloVB6.SelOpOnStart(I) = Profilo.Measure(I - 1).SelOpOnStart
            ProfiloVB6.QuotaInizioOnStart(I) = Profilo.Measure(I - 1).QuotaInizioOnStart
            ProfiloVB6.AspettaQuotaZero(I) = Profilo.Measure(I - 1).AspettaQuotaZero
            ProfiloVB6.AutoOffset(I) = Profilo.Measure(I - 1).ForceAutoOffset
            ProfiloVB6.DurataCurve(I) = Profilo.Measure(I - 1).MaxDurata
            ProfiloVB6.PresetPositionTrasd(I) = Profilo.Measure(I - 1).PresetPositionTrasducer
            ProfiloVB6.TrasduttoreTipoX(I) = Profilo.Measure(I - 1).TrasdX
            ProfiloVB6.umAsseX(I) = Profilo.Measure(I - 1).UnitAxisX
            ProfiloVB6.DecimaliAsseX(I) = Profilo.Measure(I - 1).DecimalsAxisX
            ProfiloVB6.ReverseX(I) = Profilo.Measure(I - 1).ReverseX
            ProfiloVB6.TrasduttoreTipoY(I) = Profilo.Measure(I - 1).TrasdY
            ProfiloVB6.umAsseY(I) = Profilo.Measure(I - 1).UnitAxisY
            ProfiloVB6.DecimaliAsseY(I) = Profilo.Measure(I - 1).DecimalsAxisY
            ProfiloVB6.ReverseY(I) = Profilo.Measure(I - 1).ReverseY
            ProfiloVB6.ReverseZeroPosition(I) = Profilo.Measure(I - 1).ReverseZeroPosition
            ProfiloVB6.ForzaMassimaAssoluta(I) = Profilo.Measure(I - 1).ForzaMassima
            ProfiloVB6.EncoderResetMode(I) = Profilo.Measure(I - 1).EncoderResetMode
            ProfiloVB6.CoeffA(I) = Profilo.Measure(I - 1).CoeffA
            ProfiloVB6.NomeValore(I) = Profilo.Measure(I - 1).NomeValore
            ProfiloVB6.AquireSpeed(I) = Profilo.Measure(I - 1).AcqSpeed

            ' Signal numbers start at 0 in the current model and at 1 in the older format, so each
            ' one is raised by one. A current signal 0 is stored as 1, and 5 as 6.
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputAux1) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputAux1) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputBasket) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputBasket) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputDirection) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputDIRECTION) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputEnable) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputENABLE) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputHold) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputHold) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputIdle) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputIDLE) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputIncSN) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputIncSN) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputPresetPosition) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputPRESET) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputRemote) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputREMOTE) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputReset) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputReset) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelA) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_A) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelB) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_B) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelC) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_C) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelD) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_D) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputStart) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSTART) + 1
            ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputTDC) = Profilo.Measure(I - 1)(ZENRATIA.Signals.InputTDC) + 1

            ' Outputs follow the same +1 rule as the inputs, with one TYP_OUTPUT_DLL slot for each
            ' Signals member listed.
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputAux1) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputAux1) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint1) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK1) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint2) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK2) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint3) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK3) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint4) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK4) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputConctact) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCONCTACT) + 1
            ' The older Door output and the current Protection signal are paired here.
            ' ImportaProfiloVB6 uses the same pair, so change both together.
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputDoor) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputProtection) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputGo) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputGO) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputGood) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputGOOD) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputMainValve) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputMAIN_VALVE) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputRejected) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputREJECTED) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputRetracted) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputRETRACTED) + 1
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputSetPointF) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputSETPOINT_F) + 1
            ' Only the signals listed in this loop reach the older profile. A Signals member with
            ' no line here is not written, and no nInput or nOutput slot receives it.
            ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputSetPointQ) = Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputSETPOINT_Q) + 1
        Next

    End Sub

    ''' <summary>
    ''' Builds a new current profile from an older one and replaces whatever Profilo referred to.
    ''' ProfiloVB6 is only read.
    ''' </summary>
    Public Sub ImportaProfiloVB6(ByRef Profilo As C_TROconfig, ByVal ProfiloVB6 As TroConfig.ProfiloTro)
        Dim I As Short
        ' Starts as typeUnknow and stays that way unless the older type is exactly typeZENRATIA or
        ' typeTRO2OP. This differs from CreaProfiloVB6, which maps every non-ZENRATIA type to
        ' typeTRO2OP. A profile that goes out and comes back can therefore come back with a
        ' different type.
        Dim type As ZENRATIA.TROType = ZENRATIA.TROType.typeUnknow

        If ProfiloVB6.TipoTRO = TroConfig.enumTROTYPE2.typeZENRATIA Then
            type = ZENRATIA.TROType.typeZENRATIA
        End If
        If ProfiloVB6.TipoTRO = TroConfig.enumTROTYPE2.typeTRO2OP Then
            type = ZENRATIA.TROType.typeTRO2OP
        End If
        ' The profile is created with the resolved type before anything is copied, because the
        ' loop below takes its count from Profilo.InstrumentType.
        Profilo = New C_TROconfig(type)
        ' These reverse the export's header copies and use the same name pairs.
        Profilo.Name = ProfiloVB6.Nome
        Profilo.Sinottico = ProfiloVB6.TipoSinottico
        Profilo.IndirizzoRS485 = ProfiloVB6.IndirizzoRS485
        Profilo.SpeedRS485 = ProfiloVB6.SpeedSerialPort
        ' Copied unchanged, with no -1 shift. This matches the matching lines in CreaProfiloVB6.
        Profilo.InputClock = ProfiloVB6.nInputClock
        Profilo.InputDato = ProfiloVB6.nInputDato
        Profilo.InputLoad = ProfiloVB6.nInputLoad
        Profilo.OutputClear = ProfiloVB6.nOutputClear

        ' Same index mapping as the export loop, so older slot 1 fills Measure(0). The count now
        ' follows the imported type rather than anything stored in ProfiloVB6.
        For I = 1 To ZENRATIA.NumberMeasureMax(Profilo.InstrumentType)
            ' Only older slots 1 up to that count are read; with a count of 3, anything in
            ' ProfiloVB6 slot 4 or above is dropped. When type stayed typeUnknow, the count is
            ' whatever NumberMeasureMax gives for typeUnknow.
            Profilo.Measure(I - 1).Name = ProfiloVB6.NomeMisura(I)
            Profilo.Measure(I - 1).Type = ProfiloVB6.TipoMisura(I)
            Profilo.Measure(I - 1).OperazioniSelezionabili = ProfiloVB6.OperazioniSelezionabili(I)
            Profilo.Measure(I - 1).ConFasi = ProfiloVB6.ConFasi(I)
            Profilo.Measure(I - 1).SlaveMode = ProfiloVB6.RequireComputer(I)
            Profilo.Measure(I - 1).StopExt = ProfiloVB6.ExternalStop(I)
            Profilo.Measure(I - 1).SelOpOnStart = ProfiloVB6.SelOpOnStart(I)
            Profilo.Measure(I - 1).QuotaInizioOnStart = ProfiloVB6.QuotaInizioOnStart(I)
            Profilo.Measure(I - 1).AspettaQuotaZero = ProfiloVB6.AspettaQuotaZero(I)
            Profilo.Measure(I - 1).ForceAutoOffset = ProfiloVB6.AutoOffset(I)
            Profilo.Measure(I - 1).MaxDurata = ProfiloVB6.DurataCurve(I)
            Profilo.Measure(I - 1).PresetPositionTrasducer = ProfiloVB6.PresetPositionTrasd(I)
            ' The pairs here match the export's, but ReverseZeroPosition and the X-axis fields are
            ' listed in a different order. Compare the two methods by field name, not by position.
            Profilo.Measure(I - 1).ReverseZeroPosition = ProfiloVB6.ReverseZeroPosition(I)
            Profilo.Measure(I - 1).TrasdX = ProfiloVB6.TrasduttoreTipoX(I)
            Profilo.Measure(I - 1).ReverseX = ProfiloVB6.ReverseX(I)
            Profilo.Measure(I - 1).UnitAxisX = ProfiloVB6.umAsseX(I)
            Profilo.Measure(I - 1).DecimalsAxisX = ProfiloVB6.DecimaliAsseX(I)
            Profilo.Measure(I - 1).TrasdY = ProfiloVB6.TrasduttoreTipoY(I)
            Profilo.Measure(I - 1).ReverseY = ProfiloVB6.ReverseY(I)
            Profilo.Measure(I - 1).UnitAxisY = ProfiloVB6.umAsseY(I)
            Profilo.Measure(I - 1).DecimalsAxisY = ProfiloVB6.DecimaliAsseY(I)
            Profilo.Measure(I - 1).ForzaMassima = ProfiloVB6.ForzaMassimaAssoluta(I)
            Profilo.Measure(I - 1).EncoderResetMode = ProfiloVB6.EncoderResetMode(I)
            Profilo.Measure(I - 1).CoeffA = ProfiloVB6.CoeffA(I)
            Profilo.Measure(I - 1).NomeValore = ProfiloVB6.NomeValore(I)
            Profilo.Measure(I - 1).AcqSpeed = ProfiloVB6.AquireSpeed(I)

            ' This reverses the +1 applied on export. An older signal 1 becomes 0 here, so an
            ' export followed by an import returns the original number.
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputAux1) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputAux1) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputBasket) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputBasket) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputDIRECTION) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputDirection) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputENABLE) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputEnable) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputHold) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputHold) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputIDLE) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputIdle) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputIncSN) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputIncSN) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputPRESET) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputPresetPosition) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputREMOTE) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputRemote) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputReset) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputReset) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_A) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelA) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_B) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelB) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_C) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelC) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSELECT_D) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputSelD) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputSTART) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputStart) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.InputTDC) = ProfiloVB6.nInput(I, TroConfig.TYP_INPUT_DLL.typInputTDC) - 1

            ' Outputs take the same -1 as the inputs, with each slot read by its TYP_OUTPUT_DLL
            ' member.
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputAux1) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputAux1) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK1) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint1) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK2) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint2) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK3) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint3) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCHECK4) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint4) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputCONCTACT) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputConctact) - 1
            ' This reverses the Protection/Door pairing used on export.
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputProtection) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputDoor) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputGO) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputGo) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputGOOD) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputGood) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputMAIN_VALVE) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputMainValve) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputREJECTED) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputRejected) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputRETRACTED) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputRetracted) - 1
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputSETPOINT_F) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputSetPointF) - 1
            ' A Signals member that has no line in this loop is left at whatever value New
            ' C_TROconfig gave it. Adding a signal therefore means adding a line here and the
            ' matching line in CreaProfiloVB6.
            Profilo.Measure(I - 1)(ZENRATIA.Signals.OutputSETPOINT_Q) = ProfiloVB6.nOutput(I, TroConfig.TYP_OUTPUT_DLL.typOutputSetPointQ) - 1

        Next
    End Sub
End Module
