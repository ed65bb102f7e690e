Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Profile editing, saving and loading, and the legacy conversion, through the program's classes.
''' </summary>
Public Class ProfileTests

    ''' <summary>
    ''' Campione fills a ZENRATIA profile with values that differ from what the constructor gives,
    ''' on measures 1 and 2 only, so that a round trip that loses any of these fields fails the
    ''' comparison; measure 0 keeps its constructor defaults.
    ''' </summary>
    Private Shared Function Campione() As C_TROconfig
        Dim Profilo As New C_TROconfig(TROType.typeZENRATIA)
        Profilo.Name = "Line 7"
        Profilo.IndirizzoRS485 = 5
        Profilo.SpeedRS485 = 38400
        Profilo.InputClock = 3
        Profilo.Measure(1).ReverseX = True
        Profilo.Measure(1).UnitAxisY = troUM.troUM_Newton
        Profilo.Measure(1).DecimalsAxisX = 3
        Profilo.Measure(1).MaxDurata = 2.5
        Profilo.Measure(1).AcqSpeed = 500
        Profilo.Measure(1).ConFasi = True
        Profilo.Measure(1).PresetPositionTrasducer = 70000
        ' The measure's default indexer takes a Signals value and holds the port number assigned
        ' to that signal.
        Profilo.Measure(1)(Signals.InputSELECT_A) = 6
        Profilo.Measure(1)(Signals.OutputCHECK2) = 7
        Profilo.Measure(2).Name = "Basic"
        Profilo.Measure(2).Type = MeasureType.BASIC
        Profilo.Measure(2)(Signals.InputIDLE) = 4
        Return Profilo
    End Function

    ''' <summary>
    ''' StessoProfilo compares the profile fields and then each measure from 0 to
    ''' Atteso.NumberOfMeasures - 1, so Letto must have at least as many measures as Atteso.
    ''' </summary>
    Private Shared Sub StessoProfilo(Atteso As C_TROconfig, Letto As C_TROconfig, Segnali As Boolean())
        Assert.Equal(Atteso.Name, Letto.Name)
        Assert.Equal(Atteso.IndirizzoRS485, Letto.IndirizzoRS485)
        Assert.Equal(Atteso.SpeedRS485, Letto.SpeedRS485)
        Assert.Equal(Atteso.InputClock, Letto.InputClock)
        For i = 0 To Atteso.NumberOfMeasures - 1
            Dim A = Atteso.Measure(i), L = Letto.Measure(i)
            Assert.Equal(A.Name, L.Name)
            Assert.Equal(A.Type, L.Type)
            Assert.Equal(A.ReverseX, L.ReverseX)
            Assert.Equal(A.UnitAxisY, L.UnitAxisY)
            Assert.Equal(A.DecimalsAxisX, L.DecimalsAxisX)
            Assert.Equal(A.MaxDurata, L.MaxDurata)
            Assert.Equal(A.AcqSpeed, L.AcqSpeed)
            Assert.Equal(A.ConFasi, L.ConFasi)
            Assert.Equal(A.PresetPositionTrasducer, L.PresetPositionTrasducer)
            For Each S As Signals In [Enum].GetValues(GetType(Signals))
                ' Passing Nothing for Segnali compares every signal. Passing any array, even an
                ' empty one, compares only the signals SignalValid accepts for the instrument and
                ' that measure's type.
                If Segnali Is Nothing OrElse SignalValid(Atteso.InstrumentType, A.Type, S) Then Assert.Equal(A(S), L(S))
            Next
        Next
    End Sub

    <Fact>
    Public Sub SavedProfileLoadsBackTheSame()
        ' GetTempFileName creates the empty file, and the Finally deletes it even when an
        ' assertion throws.
        Dim File As String = Path.GetTempFileName()
        Try
            Dim Profilo = Campione()
            Assert.True(Profilo.SalvaFile(File))
            Dim Letto As New C_TROconfig(TROType.typeZENRATIA)
            Assert.True(Letto.CaricaFile(File))
            ' The array limits the comparison to valid signals, so only the ports a measure of
            ' that type uses must come back from the file.
            StessoProfilo(Profilo, Letto, New Boolean() {})
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub LegacyConversionKeepsMeasuresAndPorts()
        Dim Profilo = Campione()
        Dim Vecchio As TroConfig.ProfiloTro = Nothing
        ' Vecchio starts as Nothing and is filled by CreaProfiloVB6.
        CreaProfiloVB6(Vecchio, Profilo)
        ' The legacy profile counts both measures and ports one higher. For example, measure 1's
        ' SELECT_A port 6 lands in nInput(2, typInputSelA) as 7.
        Assert.Equal(7, Vecchio.nInput(2, TroConfig.TYP_INPUT_DLL.typInputSelA))
        Assert.Equal(8, Vecchio.nOutput(2, TroConfig.TYP_OUTPUT_DLL.typOutputCheckPoint2))
        ' Measure 2's name therefore lands at NomeMisura(3).
        Assert.Equal("Basic", Vecchio.NomeMisura(3))
        Dim Ritorno As C_TROconfig = Nothing
        ImportaProfiloVB6(Ritorno, Vecchio)
        Assert.Equal(TROType.typeZENRATIA, Ritorno.InstrumentType)
        ' Nothing is passed here, so every port of every measure, used or not, must survive the
        ' trip to the legacy profile and back.
        StessoProfilo(Profilo, Ritorno, Nothing)
    End Sub

    ''' <summary>
    ''' Answers the dialogs that the forms open while a test drives them.
    ''' </summary>
    Friend Shared Function Rispondi(Risultato As DialogResult, Optional Prima As Action = Nothing) As Timer
        ' A Windows Forms Timer ticks on the UI thread only while a message loop runs, such as the
        ' one inside a modal ShowDialog. Every 200 ms it repeats until the caller stops the
        ' returned timer.
        Dim T As New Timer With {.Interval = 200}
        AddHandler T.Tick, Sub()
                               If Prima IsNot Nothing Then Prima()
                               For Each Aperta As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   ' Setting DialogResult on a modal form closes it with that
                                   ' result. FMisura is skipped so that Prima can fill it and
                                   ' confirm it through its own OK button.
                                   If Aperta.Modal AndAlso Not TypeOf Aperta Is FMisura Then Aperta.DialogResult = Risultato
                               Next
                           End Sub
        T.Start()
        Return T
    End Function

    <Fact>
    Public Sub ProfileEditorWorksOnItsCopyUntilOK()
        Dim Profilo As New C_TROconfig(TROType.typeZENRATIA)
        Dim F As New FProfile With {.Profilo = Profilo}
        F.Show()
        Dim FMisura = PelriVio.My.MyProject.Forms.FMisura
        Dim Nome = "Riveting"
        ' The lambda captures the variable Nome itself, not its value, so assigning Nome later
        ' changes the name that later ticks type.
        Dim T = Rispondi(DialogResult.Yes, Sub()
                                               If FMisura.Visible Then
                                                   FMisura.txtNomeMisura.Text = Nome
                                                   ' The enum value is used directly as the list index.
                                                   FMisura.lstTipoMisura.SelectedIndex = MeasureType.PEAKTOPEAK
                                                   FMisura.cmdOK.PerformClick()
                                               End If
                                           End Sub)
        Try
            F.TabControl1.SelectTab("MeasuresSetup")
            F.btnAddMisura.PerformClick()
            ' The list already shows the added measure while Profilo.Measure(2) is still NOT_USED,
            ' because the editor changes nothing in Profilo before OK.
            Assert.Equal(3, F.lstMisure.Items.Count)
            Assert.Equal(MeasureType.NOT_USED, Profilo.Measure(2).Type)
            F.lstMisure.Items(0).Selected = True
            F.btnDeleteMisura.PerformClick()
            ' Deleting the first item leaves the remaining measures in order, with the new one
            ' after them.
            Assert.Equal(New String() {"Press 2", "Riveting"}, F.lstMisure.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())
            Nome = "Clinching"
            F.lstMisure.Items(0).Selected = True
            F.btnModifyMisura.PerformClick()
            ' Renaming through FMisura has not reached Profilo yet.
            Assert.Equal("Press 1", Profilo.Measure(0).Name)
            F.txtNome.Text = "Line 9"
            ' Index 0 of lstInputData becomes -1 in InputDato on OK, and lstInputClock index 4
            ' becomes InputClock 3. Each list index is one above the stored value.
            Assert.Equal(0, F.lstInputData.SelectedIndex)
            F.lstInputClock.SelectedIndex = 4
            F.cmdOK.PerformClick()
            Assert.Equal("Line 9", Profilo.Name)
            Assert.Equal(3, Profilo.InputClock)
            Assert.Equal(-1, Profilo.InputDato)
            ' After OK, the deletion shifts the measures down. "Press 2", renamed, is now measure
            ' 0, and "Riveting" is measure 1.
            Assert.Equal("Clinching", Profilo.Measure(0).Name)
            Assert.Equal("Riveting", Profilo.Measure(1).Name)
            Assert.Equal(MeasureType.PEAKTOPEAK, Profilo.Measure(1).Type)
            Assert.Equal(MeasureType.NOT_USED, Profilo.Measure(2).Type)
        Finally
            ' Stopping the timer keeps it from answering dialogs that later tests open.
            T.Stop()
            F.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub IniFileFindsSectionsAndKeysAndAppendsMissingOnes()
        Dim File As String = Path.GetTempFileName()
        ' The lines cover a key present in one section and absent in another, plus values with a
        ' space after "=".
        IO.File.WriteAllLines(File, {"[A]", "Key=1", "Other=x", "[B]", "Key= 2.5", "Flag= 1"})
        Try
            Dim Ini As New CIniFile With {.File = File, .OpenFile = True}
            ' Section names match regardless of case.
            Ini.chiave = "b"
            Assert.True(Ini.ChiaveTrovata)
            ' Key names also match regardless of case, and the leading space before a value is
            ' ignored. 2.5 read as an integer gives 2.
            Ini.Target = "KEY"
            Assert.Equal(2.5, Ini.ValDouble)
            Assert.Equal(2S, Ini.ValInteger)
            Ini.Target = "Flag"
            Assert.True(Ini.ValBoolean)
            Ini.Target = "Other"
            ' "Other" exists only under [A], so it is not found under [B] and reads as an empty
            ' string.
            Assert.False(Ini.TargetTrovato)
            Assert.Equal("", Ini.ValString)
            ' Writing a missing key appends it at the end of the current section. False is written
            ' as " 0", and numbers get the leading space of Str, while strings are written as
            ' given.
            Ini.Value = False
            Ini.chiave = "A"
            Ini.Target = "New"
            Ini.Value = "text"
            ' A missing section is appended at the end of the file, followed by the keys then
            ' written to it.
            Ini.chiave = "C"
            Assert.False(Ini.ChiaveTrovata)
            Ini.Target = "Count"
            Ini.Value = 7
            ' Closing the file writes all the changes, as the final assertion reads them back from
            ' disk.
            Ini.OpenFile = False
            Assert.Equal({"[A]", "Key=1", "Other=x", "New=text", "[B]", "Key= 2.5", "Flag= 1", "Other= 0", "[C]", "Count= 7"}, IO.File.ReadAllLines(File))
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub IniFileKeepsItsLinesAfterSavingAndTakesPointsAndDates()
        Dim File As String = Path.GetTempFileName()
        IO.File.WriteAllLines(File, {"[A]", "Curve=3", "Next=x", "[B]", "Key=1"})
        Try
            Dim Ini As New CIniFile With {.File = File, .OpenFile = True}
            Ini.chiave = "A"
            Ini.Target = "Curve"
            ' Each point becomes its own "x,y" line right after the target key's line, while the
            ' key's own value stays as it was.
            Ini.LetPunto(1.5, -2)
            Ini.LetPunto(3, 4)
            ' After Salva the lines are still held, so later reads and writes continue on the same
            ' content.
            Assert.True(Ini.Salva())
            Ini.Target = "Next"
            Assert.Equal("x", Ini.ValString)
            Dim Giorno = #12/15/2026 10:30:00 AM#
            Ini.Target = "Day"
            ' A date is stored as Str of its OLE Automation number and read back equal through
            ' ValData.
            Ini.Value = Giorno
            Assert.Equal(Giorno, Ini.ValData)
            Ini.OpenFile = False
            Assert.Equal({"[A]", "Curve=3", "1.5,-2", "3,4", "Next=x", "Day=" & Str(Giorno.ToOADate()), "[B]", "Key=1"}, IO.File.ReadAllLines(File))
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub HiddenTabPageComesBackToItsOwnControl()
        Dim Primo As New TabControl, Secondo As New TabControl
        Primo.TabPages.Add("Messages", "First")
        Secondo.TabPages.Add("Messages", "Second")
        ' Both controls hide a page under the same key.
        Primo.HideTabPage("Messages")
        Secondo.HideTabPage("Messages")
        ' Each control gets back only its own hidden page: Secondo recovers "Second", and Primo's
        ' page stays hidden.
        Secondo.ShowTabPage("Messages")
        Assert.Equal("Second", Secondo.TabPages("Messages").Text)
        Assert.Equal(0, Primo.TabPages.Count)
    End Sub

    <Fact>
    Public Sub SignalValidFollowsMeasureTypeAndInstrument()
        ' Validity depends on both the instrument and the measure type. Aux1 is accepted for a
        ' press on ZENRATIA but not on TRO2OP, and MAIN_VALVE is accepted for a test cylinder on
        ' TRO2OP but not for a press on ZENRATIA.
        Assert.True(SignalValid(TROType.typeZENRATIA, MeasureType.PRESS, Signals.InputAux1))
        Assert.False(SignalValid(TROType.typeTRO2OP, MeasureType.PRESS, Signals.InputAux1))
        Assert.True(SignalValid(TROType.typeTRO2OP, MeasureType.TESTCYLINDER, Signals.OutputMAIN_VALVE))
        Assert.False(SignalValid(TROType.typeZENRATIA, MeasureType.PRESS, Signals.OutputMAIN_VALVE))
        Assert.False(SignalValid(TROType.typeZENRATIA, MeasureType.BASIC, Signals.InputTDC))
        Assert.False(SignalValid(TROType.typeZENRATIA, MeasureType.GENERIC_XY, Signals.InputSTART))
    End Sub

    <Fact>
    Public Sub NewProfilesGetTheDefaultPortsOfTheirInstrument()
        Dim Zen As New C_TROconfig(TROType.typeZENRATIA), Tro2 As New C_TROconfig(TROType.typeTRO2OP)
        ' Default ports depend on the instrument and on the measure index.
        Assert.Equal({1, 4, 5, 6, 7, 3}, {Zen.Measure(1)(Signals.InputSTART), Zen.Measure(1)(Signals.OutputGOOD), Zen.Measure(1)(Signals.OutputREJECTED), Zen.Measure(1)(Signals.OutputGO), Zen.Measure(1)(Signals.OutputCONCTACT), Zen.Measure(1)(Signals.InputTDC)})
        ' On TRO2OP each of the first two measures gets its own START and TDC ports.
        Assert.Equal({2, 0, 3, 1}, {Tro2.Measure(0)(Signals.InputSTART), Tro2.Measure(0)(Signals.InputTDC), Tro2.Measure(1)(Signals.InputSTART), Tro2.Measure(1)(Signals.InputTDC)})
        Assert.Equal(Transducers.Analog4, Tro2.Measure(1).TrasdY)
        ' Measure 2 of a ZENRATIA profile gets START -1 but a TDC port of 2.
        Assert.Equal(-1, Zen.Measure(2)(Signals.InputSTART))
        Assert.Equal(2, Zen.Measure(2)(Signals.InputTDC))
    End Sub

    <Fact>
    Public Sub CloneKeepsEveryPortAndAxisSetting()
        Dim Origine = Campione()
        Dim Copia As New C_TROconfig(Origine)
        StessoProfilo(Origine, Copia, Nothing)
        ' The copy holds its own port table, so changing it leaves the original as it was.
        Copia.Measure(1)(Signals.InputSELECT_A) = 9
        Assert.Equal(6, Origine.Measure(1)(Signals.InputSELECT_A))
        ' A measure copied from another keeps that measure's instrument type.
        Assert.Equal(TROType.typeZENRATIA, New C_TROmeasure(Copia.Measure(0)).Instrument)
    End Sub

End Class
