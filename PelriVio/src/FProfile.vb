''' <summary>
''' A dialog for editing one instrument profile: its name, its RS485 address, its list of measures
''' and, for typeZENRATIA only, the input numbers on the Messages tab. The caller sets Profilo
''' before showing the form. Load copies Profilo into ProfileTemp, and every measure edit changes
''' only that copy. The list is rebuilt from ProfileTemp after each add, modify or delete. OK checks
''' the copy and writes it back into Profilo, while Cancel leaves Profilo unchanged.
''' </summary>
Public Class FProfile
    ''' <summary>
    ''' Must be set before Load runs, because Load copies it. It changes only through Clone when OK
    ''' succeeds.
    ''' </summary>
    Public Profilo As C_TROconfig
    Private ProfileTemp As C_TROconfig

    Private Sub FProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ProfileTemp is the working copy that the list shows and that add, modify and delete
        ' change. It is passed to Profilo.Clone only when OK passes its checks.
        ProfileTemp = New C_TROconfig(Profilo)

        txtNome.Text = Profilo.Name
        txtIndirizzo.Text = Profilo.IndirizzoRS485

        ' For any other instrument type, the Messages tab is removed, so its input combos are
        ' never shown.
        If Profilo.InstrumentType <> TROType.typeZENRATIA Then
            HideTabPage(TabControl1, "Messages")
        Else
            ' Combo index 0 is "None", so the index is the input number plus one. For example,
            ' InputClock 3 selects "Input 3" at index 4. These combos are on the Messages tab, so
            ' they are loaded, and written back on OK, only for typeZENRATIA.
            lstInputClock.SelectedIndex = Profilo.InputClock + 1
            lstInputData.SelectedIndex = Profilo.InputDato + 1
            lstInputLoad.SelectedIndex = Profilo.InputLoad + 1
        End If

        lstMisure.MultiSelect = False
        lstMisure.FullRowSelect = True
        lstMisure.Columns.Clear()
        lstMisure.Columns.Add("Index", 40)
        lstMisure.Columns(0).TextAlign = HorizontalAlignment.Center
        lstMisure.Columns.Add("Name", 150)
        lstMisure.Columns.Add("Type", 210)
        AggiornaListaMisura()
    End Sub

    Private Sub AggiungiMisura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMisura.Click
        Dim MeasureCounter As Integer

        ' A new measure goes into the slot right after the listed ones, which holds while used
        ' slots stay packed from index 0, as delete keeps them. For example, with slots 0 to 2 in
        ' use, the count is 3 and the new measure takes slot 3.
        MeasureCounter = lstMisure.Items.Count
        FMisura.Setup(ProfileTemp, MeasureCounter)
        FMisura.ShowDialog()
        AggiornaListaMisura()
    End Sub

    Private Sub AggiornaListaMisura()
        Dim i As Integer
        Dim NMax As Integer
        Dim li As ListViewItem

        lstMisure.Items.Clear()
        ' Only the first NMax slots for this instrument type are scanned, and unused slots are
        ' skipped.
        NMax = NumberMeasureMax(Profilo.InstrumentType)
        For i = 1 To NMax
            If ProfileTemp.Measure(i - 1).Type <> MeasureType.NOT_USED Then
                li = New ListViewItem
                ' Name and Text hold the 1-based slot number, so slot index 2 shows as "3". Modify
                ' and delete read Name back and subtract 1.
                li.Name = i
                li.Text = i
                li.SubItems.Add(ProfileTemp.Measure(i - 1).Name)
                li.SubItems.Add(TypeName(ProfileTemp.Measure(i - 1).Type))
                lstMisure.Items.Add(li)
            End If
        Next

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim i As Integer
        Dim NMax As Integer
        Dim NMisureDefinite As Integer
        Dim res As Boolean

        NMisureDefinite = 0
        res = True
        'Controllo se almeno un misura è definita
        If res Then
            ' Counts the used slots. With none, the form switches to the measures tab and stays
            ' open.
            NMax = NumberMeasureMax(Profilo.InstrumentType)
            For i = 1 To NMax
                If ProfileTemp.Measure(i - 1).Type <> MeasureType.NOT_USED Then NMisureDefinite += 1
            Next
            If NMisureDefinite = 0 Then
                TabControl1.SelectTab("MeasuresSetup")
                res = False
                MsgBox("There are no measures defined")
            End If
        End If
        'Controllo se il nome è stato definito
        If res Then
            ' A name of only spaces also fails. The checks run in order, so only the first failure
            ' is reported.
            If txtNome.Text.Trim = "" Then
                TabControl1.SelectTab("MainSetting")
                res = False
                MsgBox("There are no name defined")
            End If
        End If
        If res Then
            ProfileTemp.Name = txtNome.Text
            ' Val reads leading digits, so "12abc" gives 12 and text with no digits gives 0.
            ProfileTemp.IndirizzoRS485 = Val(txtIndirizzo.Text)
            If Profilo.InstrumentType = TROType.typeZENRATIA Then
                ' Reverses the load mapping, so "None" at index 0 stores -1.
                ProfileTemp.InputClock = lstInputClock.SelectedIndex - 1
                ProfileTemp.InputDato = lstInputData.SelectedIndex - 1
                ProfileTemp.InputLoad = lstInputLoad.SelectedIndex - 1
            End If
            Profilo.Clone(ProfileTemp)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub btnModifyMisura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModifyMisura.Click
        Dim idx As Integer
        Dim oTro As TroConfig.CMain
        Dim ProfiloVB6 As TroConfig.ProfiloTro

        If lstMisure.SelectedItems.Count = 0 Then Exit Sub
        ' Turns the 1-based Name back into a slot index.
        idx = Val(lstMisure.SelectedItems(0).Name) - 1
        FMisura.Setup(ProfileTemp, idx)
        ' FMisura and then TroConfig's EditMeasure both act on slot idx, one after the other.
        FMisura.ShowDialog()

        oTro = New TroConfig.CMain()
        ProfiloVB6 = New TroConfig.ProfiloTro()
        ' The measure is edited on a TroConfig.ProfiloTro built from ProfileTemp, then imported back
        ' into ProfileTemp.
        CreaProfiloVB6(ProfiloVB6, ProfileTemp)
        oTro.EditMeasure(ProfiloVB6, idx, ProfiloVB6.TipoMisura(idx))
        ImportaProfiloVB6(ProfileTemp, ProfiloVB6)

        AggiornaListaMisura()
    End Sub

    Private Sub lstMisure_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMisure.SelectedIndexChanged
        AggiornaComandi()
    End Sub

    Private Sub btnDeleteMisura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteMisura.Click
        Dim idx As Integer
        Dim NMax As Integer
        Dim i As Integer

        If lstMisure.SelectedItems.Count = 0 Then Exit Sub
        If MsgBox("Delete measure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Sub
        idx = Val(lstMisure.SelectedItems(0).Name) - 1
        ' This is the number of listed measures, not the slot maximum. With packed slots, the last
        ' used slot is NMax - 1.
        NMax = lstMisure.Items.Count

        ' Shifts later measures down one slot. For example, with four measures, deleting slot 1
        ' copies slot 2 to 1 and slot 3 to 2, then clears slot 3. Deleting the last slot skips the
        ' loop.
        For i = idx To (NMax - 2)
            ProfileTemp.Measure(i).Clone(ProfileTemp.Measure(i + 1))
        Next
        ' Marking the slot NOT_USED makes the list rebuild skip it.
        ProfileTemp.Measure(NMax - 1).Type = MeasureType.NOT_USED
        ProfileTemp.Measure(NMax - 1).Name = ""
        AggiornaListaMisura()
        ' The rebuild clears the selection, so this disables Modify and Delete.
        AggiornaComandi()
    End Sub

    ''' <summary>
    ''' Modify and Delete are enabled only while a row is selected, because both act on the selected
    ''' slot.
    ''' </summary>
    Private Sub AggiornaComandi()
        If lstMisure.SelectedItems.Count <> 0 Then
            btnModifyMisura.Enabled = True
        Else
            btnModifyMisura.Enabled = False
        End If
        btnDeleteMisura.Enabled = btnModifyMisura.Enabled

    End Sub


End Class
