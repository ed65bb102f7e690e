' Numbers the kinds of input and output signals with explicit values from 1, and declares the
' handler signatures for the start, progress and end of a transfer and for errors.
Imports PelriVio
Namespace Global.TroConfig
    ''' <summary>
    ''' Values start at 1, so a zero-initialized variable of this type matches no named member.
    ''' typInputCOUNT, at 17, is followed by typInputClock and typInputData at 18 and 19.
    ''' </summary>
    Public Enum TYP_INPUT_DLL
        typInputTDC = 1
        typInputStart = 2
        typInputEnable = 3
        typInputSelA = 4
        typInputSelB = 5
        typInputSelC = 6
        typInputSelD = 7
        typInputIdle = 8
        typInputReset = 9
        typInputBasket = 10
        typInputDirection = 11
        typInputHold = 12
        typInputIncSN = 13
        typInputAux1 = 14
        typInputPresetPosition = 15
        typInputRemote = 16
        typInputCOUNT = 17
        typInputClock = 18
        typInputData = 19
    End Enum
    ''' <summary>
    ''' Numbered from 1 in the same way; typOutputLoad, at 16, comes after typOutputCOUNT at 15.
    ''' </summary>
    Public Enum TYP_OUTPUT_DLL
        typOutputGood = 1
        typOutputRejected = 2
        typOutputGo = 3
        typOutputConctact = 4
        typOutputSetPointQ = 5
        typOutputSetPointF = 6
        typOutputRetracted = 7
        typOutputCheckPoint1 = 8
        typOutputCheckPoint2 = 9
        typOutputCheckPoint3 = 10
        typOutputCheckPoint4 = 11
        typOutputMainValve = 12
        typOutputDoor = 13
        typOutputAux1 = 14
        typOutputCOUNT = 15
        typOutputLoad = 16
    End Enum
    ' -------------------------------------------------------------------------------------------------
    ' **** DICHIARAZIONE DI TUTTI GLI EVENTI ***
    ' -------------------------------------------------------------------------------------------------
    Public Delegate Sub __CMain_StartTransferEventHandler(ByVal Size As Short)
    ''' <summary>
    ''' Annulla is ByRef, so a handler can set it and the code that raised the event sees the new
    ''' value once the call returns.
    ''' </summary>
    Public Delegate Sub __CMain_UpdateTransferEventHandler(ByVal Trasfered As Short, ByRef Annulla As Boolean)
    Public Delegate Sub __CMain_EndTransferEventHandler(ByVal Eseguito As Boolean)
    Public Delegate Sub __CMain_ErroreEventHandler(ByVal Tipo As Short)
End Namespace
