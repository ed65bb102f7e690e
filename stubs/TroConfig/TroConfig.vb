' STAND-IN for TroConfig, an older COM library of configuration dialogs that cannot be had here.
' Only what the program calls: ProfiloTro keeps every value it is given (measures indexed from 1),
' enumTROTYPE2, and CMain.EditMeasure, which shows no dialog and changes nothing.
Namespace TroConfig

    Public Enum enumTROTYPE2
        typeZENRATIA = 1
        typeTRO2OP = 2
    End Enum

    Public Class ProfiloTro
        Public Const MISURE As Integer = 6
        Public Const PORTE As Integer = 19

        Public Nome As String
        Public TipoTRO As enumTROTYPE2
        Public TipoSinottico As Integer
        Public IndirizzoRS485 As Integer
        Public SpeedSerialPort As Integer
        Public nInputClock As Integer
        Public nInputDato As Integer
        Public nInputLoad As Integer
        Public nOutputClear As Integer

        Public NomeMisura(MISURE) As String
        Public TipoMisura(MISURE) As Integer
        Public OperazioniSelezionabili(MISURE) As Integer
        Public ConFasi(MISURE) As Boolean
        Public RequireComputer(MISURE) As Boolean
        Public ExternalStop(MISURE) As Boolean
        Public SelOpOnStart(MISURE) As Boolean
        Public QuotaInizioOnStart(MISURE) As Boolean
        Public AspettaQuotaZero(MISURE) As Boolean
        Public AutoOffset(MISURE) As Boolean
        Public DurataCurve(MISURE) As Single
        Public PresetPositionTrasd(MISURE) As Long
        Public TrasduttoreTipoX(MISURE) As Integer
        Public umAsseX(MISURE) As Integer
        Public DecimaliAsseX(MISURE) As Integer
        Public ReverseX(MISURE) As Boolean
        Public TrasduttoreTipoY(MISURE) As Integer
        Public umAsseY(MISURE) As Integer
        Public DecimaliAsseY(MISURE) As Integer
        Public ReverseY(MISURE) As Boolean
        Public ReverseZeroPosition(MISURE) As Long
        Public ForzaMassimaAssoluta(MISURE) As Integer
        Public EncoderResetMode(MISURE) As Integer
        Public CoeffA(MISURE) As Integer
        Public NomeValore(MISURE) As String
        Public AquireSpeed(MISURE) As Integer
        Public nInput(MISURE, PORTE) As Integer
        Public nOutput(MISURE, PORTE) As Integer
    End Class

    Public Class CMain
        Public Sub EditMeasure(ByRef Profilo As ProfiloTro, ByVal Misura As Integer, ByVal Tipo As Integer)
        End Sub
    End Class

End Namespace
