' Lets the user edit one measure of a profile: its type, its name, and the I/O ports of its
' signals. Setup must run before the form loads, because Load reads the stored profile and measure
' index. Choosing a type writes it into the profile at once, sets which tabs are shown, and
' enables or disables OK. The signal list is rebuilt from the profile after loading and after each
' port assignment. OK then stores the type and the trimmed name.
Imports ZENRATIA
Imports ClsDataBase
Public Class FMisura

    Private Profilo As C_TROconfig
    Private MeasureIndex As Integer


    ''' <summary>
    ''' The profile is kept as a reference, so every later edit goes into the caller's
    ''' configuration.
    ''' </summary>
    Public Sub Setup(ByRef Profile As C_TROconfig, ByVal Index As Integer)
        Profilo = Profile
        MeasureIndex = Index
    End Sub


    Private Sub FMisura_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set up tooltips texts
        ToolTip1.SetToolTip( _
            opNoStartStops, _
            "Without this option activated when START signal go low during acquiring the curve is marked bad for external interruption" _
            )

        ToolTip1.SetToolTip(txtAbsMaxValue, _
        "If this value is exceeded the instrumento immediately stops work (setting GO signal low)" & vbCrLf & _
        "Digital value is the output value of analog to digital converter" & vbCrLf & _
        "ZENOTEC uses 12 bit converters so 4095 is the maximum value converted" _
        )


        'Load measure type
        lstTipoMisura.Items.Clear()
        Dim I As ZENRATIA.MeasureType
        ' The loop ends at NumberOfSupportedType - 1; for example, a value of 4 stops at enum
        ' value 3. A list index is always read back as the enum's integer value.
        For I = MeasureType.NOT_USED To CType(Profilo.Measure(MeasureIndex).NumberOfSupportedType - 1, ZENRATIA.MeasureType)
            lstTipoMisura.Items.Add(TypeName(I)) 'Add to the list
            ' Setting SelectedIndex raises SelectedIndexChanged, so CambiaTipoMisura already runs
            ' during Load and sets up the tabs.
            If I = Profilo.Measure(MeasureIndex).Type Then lstTipoMisura.SelectedIndex = CType(I, Integer)
        Next


        'Set up measure name
        txtNomeMisura.Text = Profilo.Measure(MeasureIndex).Name


        lstSegnali.Columns.Clear()
        lstSegnali.Columns.Add("Name", "Name", 100)
        lstSegnali.Columns.Add("Port", "Port", 100)

        lstSegnali.FullRowSelect = True

        lstTrasduttore1.SelectedIndex = 2

        AggiornaSegnali()

    End Sub

    Private Sub btnAddSignal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSignal.Click

        ' The dialog gets a measure built from the stored one, with the type currently selected.
        ' Only the returned signal and port are written back to the profile.
        Dim NewMeasure As New C_TROmeasure(Profilo.Measure(MeasureIndex))
        NewMeasure.Type = CType(lstTipoMisura.SelectedIndex, MeasureType)

        FSignal.Setup(NewMeasure)
        If FSignal.ShowDialog = Windows.Forms.DialogResult.OK Then
            Profilo.Measure(MeasureIndex).InOutPort(FSignal.Signal) = FSignal.PortNumber
            AggiornaSegnali()
        End If


    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A blank or whitespace-only name shows a message and keeps the form open.
        If txtNomeMisura.Text.Trim = "" Then
            MsgBox("No name", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        ' If the index is outside zero to NumberMeasureMax - 1 for the instrument, nothing is
        ' saved and the form stays open with no message.
        If lstTipoMisura.SelectedIndex >= 0 And lstTipoMisura.SelectedIndex < ZENRATIA.NumberMeasureMax(Profilo.InstrumentType) And txtNomeMisura.Text.Trim <> "" Then
            Dim NewType As MeasureType = CType(lstTipoMisura.SelectedIndex, MeasureType)
            Profilo.Measure(MeasureIndex).Type = NewType
            Profilo.Measure(MeasureIndex).Name = txtNomeMisura.Text.Trim()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub lstTipoMisura_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTipoMisura.SelectedIndexChanged
        CambiaTipoMisura()
    End Sub

    Private Sub CambiaTipoMisura()

        ' If nothing is selected, SelectedIndex is -1 and falls to Case Else.
        Dim MsrType As MeasureType = CType(lstTipoMisura.SelectedIndex, MeasureType)
        ' The type goes into the profile on every selection change, before OK is pressed.
        Profilo.Measure(MeasureIndex).Type = MsrType


        Select Case MsrType

            Case MeasureType.PRESS, MeasureType.TESTCYLINDER

                ' The second argument is the tab position. That is why Signals moves from position
                ' 3 to position 2 when Transducer2 is hidden.
                TabControl1.ShowTabPage("Transducer1", 1)
                TabControl1.ShowTabPage("Transducer2", 2)
                TabControl1.ShowTabPage("Signals", 3)
                cmdOK.Enabled = True

            Case MeasureType.PEAKTOPEAK, MeasureType.BASIC

                TabControl1.ShowTabPage("Transducer1", 1)
                TabControl1.HideTabPage("Transducer2")
                TabControl1.ShowTabPage("Signals", 2)
                cmdOK.Enabled = True

            ' Any other type hides all three tabs and disables OK, so the measure cannot be
            ' confirmed.
            Case Else

                TabControl1.HideTabPage("Transducer1")
                TabControl1.HideTabPage("Transducer2")
                TabControl1.HideTabPage("Signals")

                cmdOK.Enabled = False

        End Select

    End Sub

    Private Sub AggiornaSegnali()
        lstSegnali.Items.Clear()
        For Each Sig As ZENRATIA.Signals In [System].Enum.GetValues(GetType(ZENRATIA.Signals))

            ' Only signals valid for this instrument type and the current measure type are listed.
            If ZENRATIA.SignalValid(Profilo.InstrumentType, Profilo.Measure(MeasureIndex).Type, Sig) Then

                Dim Port As Integer = Profilo.Measure(MeasureIndex).InOutPort(Sig)

                ' A signal whose port is negative gets no row.
                If Port >= 0 Then

                    Dim LVI As New ListViewItem

                    If Profilo.Measure(MeasureIndex).SignalIsInput(Sig) Then

                        LVI.Name = Sig.ToString
                        LVI.Text = SignalName(Sig)
                        ' A signal on port 3 is shown as "Input 3" in the Port column.
                        LVI.SubItems.Add("Input " & Port)
                        lstSegnali.Items.Add(LVI)

                    End If

                    If Profilo.Measure(MeasureIndex).SignalIsOutput(Sig) Then

                        LVI.Name = Sig.ToString
                        LVI.Text = SignalName(Sig)
                        LVI.SubItems.Add("Output " & Port)
                        lstSegnali.Items.Add(LVI)

                    End If

                End If
            End If

        Next

    End Sub

End Class
