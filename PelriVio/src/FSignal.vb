''' <summary>
''' Dialog that lets the user pick a signal and a port number for a measure. The list offers only
''' signals that ZENRATIA.SignalValid accepts for the measure's instrument and type, with all inputs
''' first and then all outputs. Setup must run before the form loads, because Load and every handler
''' read Misura. The caller may preset Signal and PortNumber so that they are shown on opening. OK
''' writes them back and returns DialogResult.OK; Cancel leaves them untouched.
''' </summary>
Public Class FSignal
    Dim Misura As C_TROmeasure
    Public Signal As ZENRATIA.Signals
    Dim ListaSegnali() As ZENRATIA.Signals
    Public PortNumber As Integer

    Public Sub Setup(Measure As C_TROmeasure)
        Misura = Measure
    End Sub
    Private Sub FSignal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A negative PortNumber means no port yet, so the box starts empty.
        If PortNumber >= 0 Then
            TextBox1.Text = PortNumber
        Else
            TextBox1.Text = ""
        End If
        lstTipoSegnale.Items.Clear()
        ' ListaSegnali is indexed by list position: each Add is followed at once by storing the
        ' enum value at Items.Count - 1, so a list index maps back to its signal.
        ReDim ListaSegnali(0 To [Enum].GetValues(GetType(ZENRATIA.Signals)).Length)
        For Each Signal1 As ZENRATIA.Signals In [Enum].GetValues(GetType(ZENRATIA.Signals))
            If ZENRATIA.SignalValid(Misura.Instrument, Misura.Type, Signal1) Then
                If Misura.SignalIsInput(Signal1) Then
                    lstTipoSegnale.Items.Add("Input " & MeasureConstants.SignalName(Signal1))
                    ListaSegnali(lstTipoSegnale.Items.Count - 1) = Signal1
                    ' Setting SelectedIndex raises SelectedIndexChanged and so runs Aggiorna,
                    ' which reads ListaSegnali; the entry is stored on the line above so it is
                    ' already in place.
                    If Signal = Signal1 Then lstTipoSegnale.SelectedIndex = lstTipoSegnale.Items.Count - 1
                End If
            End If
        Next
        ' A second pass places outputs after all inputs.
        For Each Signal1 As ZENRATIA.Signals In [Enum].GetValues(GetType(ZENRATIA.Signals))
            If ZENRATIA.SignalValid(Misura.Instrument, Misura.Type, Signal1) Then
                If Misura.SignalIsOutput(Signal1) Then
                    lstTipoSegnale.Items.Add("Output " & MeasureConstants.SignalName(Signal1))
                    ListaSegnali(lstTipoSegnale.Items.Count - 1) = Signal1
                    If Signal = Signal1 Then lstTipoSegnale.SelectedIndex = lstTipoSegnale.Items.Count - 1
                End If
            End If
        Next
    End Sub

    Private Sub lstTipoSegnale_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTipoSegnale.SelectedIndexChanged
        Aggiorna()
    End Sub
    ''' <summary>
    ''' Enables the port label, text box and OK button together only when the selected signal is an
    ''' input or an output; the label text names the direction.
    ''' </summary>
    Private Sub Aggiorna()
        If lstTipoSegnale.SelectedIndex >= 0 Then
            Dim Sig As ZENRATIA.Signals = ListaSegnali(lstTipoSegnale.SelectedIndex)
            If Misura.SignalIsInput(Sig) Then
                lblPorta.Text = "Number of input port:"
                lblPorta.Enabled = True
            ElseIf Misura.SignalIsOutput(Sig) Then
                lblPorta.Text = "Number of output port:"
                lblPorta.Enabled = True
            Else
                lblPorta.Enabled = False
            End If
        Else
            lblPorta.Enabled = False
        End If
        TextBox1.Enabled = lblPorta.Enabled
        cmdOK.Enabled = lblPorta.Enabled
    End Sub


    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If lstTipoSegnale.SelectedIndex >= 0 Then
            Dim Sig As ZENRATIA.Signals = ListaSegnali(lstTipoSegnale.SelectedIndex)
            ' If the signal fails this check, the click does nothing and the form stays open.
            If ZENRATIA.SignalValid(Misura.Instrument, Misura.Type, Sig) Then
                If IsNumeric(Me.TextBox1.Text) Then
                    Signal = Sig
                    ' Val returns a Double; assigning it to the Integer rounds it, so "2.7"
                    ' becomes 3.
                    PortNumber = Val(Me.TextBox1.Text)
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                Else
                    ' The prompt names input, output or port to match the signal's direction; the
                    ' form stays open for correction.
                    If Misura.SignalIsInput(Sig) Then
                        MsgBox("Inserire il numero di ingresso da usare per il segnale scelto")
                        Exit Sub
                    ElseIf Misura.SignalIsOutput(Sig) Then
                        MsgBox("Inserire il numero di uscita da usare per il segnale scelto")
                        Exit Sub
                    Else
                        MsgBox("Inserire il numero di porta da usare per il segnale scelto")
                        Exit Sub
                    End If
                End If
            End If

        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
