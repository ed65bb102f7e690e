''' <summary>
''' Diagnosis and update mode through ZENRATIA and the instrument stand-in on 127.0.0.1:1001.
''' </summary>
<Collection("Instrument")>
Public Class DiagnosiTests

    <Fact>
    Public Sub LeggiConfigurazioneReadsTheInstrument()
        Dim Tro As New ZENRATIA
        Dim Errore As ZENRATIA.ErrorType
        Assert.True(Tro.ApriComunicazione("IP:127.0.0.1:1001"))
        Try
            Assert.True(Tro.LeggiConfigurazione(Errore))
            Assert.Equal(ZENRATIA.ErrorType.memOK, Errore)
            Assert.Equal("PRESS LINE 4", Tro.Name)
            Assert.Equal(2, Tro.NumberMeasureEnabled)
            Assert.Equal("Press 2", Tro.MeasureName(1))
            Assert.Equal(ZENRATIA.Transducers.Potentiometer1, Tro.CanalForX(0))
            Assert.Equal(ZENRATIA.Transducers.Time, Tro.CanalForX(1))
            Assert.Equal(ZENRATIA.Transducers.LoadCell2, Tro.CanalForY(1))
            Assert.Equal(4.12F, Tro.VersionCPU)
            Assert.Equal(1.5F, Tro.VersionEncoder)
            Assert.Equal(2.0F, Tro.VersionADC)
            Assert.True(Tro.Ingresso20mA(0))
            Assert.False(Tro.Ingresso20mA(1))
            Assert.Equal(25, Tro.InstrumentType)
            Dim Bloccato As Boolean
            Assert.True(Tro.BloccaStrumento(ZENRATIA.LockReason.ReadSetup, Bloccato))
            Assert.True(Bloccato)
            Assert.True(Tro.SetDiagnosticMode(True))
        Finally
            Tro.ChiudiComunicazione()
        End Try
    End Sub

End Class
