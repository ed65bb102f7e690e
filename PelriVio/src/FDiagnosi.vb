''' <summary>
''' Opens a diagnostic session with the instrument on the port in CommPort as soon as the form
''' loads, then shows firmware versions, protocol and the enabled measures with their transducers.
''' Collegati runs a chain of steps (open, read configuration, check mode, lock, set diagnostic
''' mode), and each step runs only if the previous Boolean result was True. Any failure shows a
''' message and closes the form. The display helpers AggiornaInfo, AggiornaTestoTabs and
''' NomeTrasduttore are called only after the configuration has been read and the lock granted, and
''' they all read that state through the shared UCTRO1 instance.
''' </summary>
Public Class FDiagnosi
    ''' <summary>
    ''' Must be set before the form is shown, because Load passes it straight to ApriComunicazione.
    ''' </summary>
    Public CommPort As String
    ''' <summary>
    ''' The one instrument connection that every method of the form reads from; its configuration is
    ''' filled in by LeggiConfigurazione inside Collegati.
    ''' </summary>
    Dim WithEvents UCTRO1 As New ZENRATIA
    ''' <summary>
    ''' Role of an input channel: QUOTA marks the X channel and FORZA the Y channel of a PRESS or
    ''' TESTCYLINDER measure, while GENERICO covers everything else.
    ''' </summary>
    Private Enum GrandezzaCanale
        GENERICO
        QUOTA
        FORZA
    End Enum

    Private Sub Collegati()
        Dim Eseguito As Boolean
        Dim ConfigurazioneFirmware_Errore As ZENRATIA.ErrorType
        Dim StrumentoBloccato As Boolean

        Timer1.Enabled = False
        Eseguito = UCTRO1.ApriComunicazione(CommPort)
        If (Eseguito) Then
            Eseguito = UCTRO1.LeggiConfigurazione(ConfigurazioneFirmware_Errore)
        End If

        ' Me.Close does not end this sub, so the later blocks are skipped only because Eseguito
        ' stays False.
        If Not (Eseguito) Then
            MsgBox("Communication error.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            Me.Close()
        End If

        If (Eseguito) Then
            ' Both flags block the session, and both give the same message.
            Eseguito = Not (UCTRO1.UpdateMode) And Not (UCTRO1.MemoryError)
            If Not (Eseguito) Then
                MsgBox("Diagnosis and calibration are not possible in update mode." + vbNewLine + "Setting and send profile first.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
                Me.Close()
            End If
        End If

        If (Eseguito) Then
            ' The return value tells whether the command went through, and StrumentoBloccato tells
            ' whether the lock was granted. If the command works but the lock is refused, a
            ' message is shown and the form is closed further down, in the Else branch.
            Eseguito = UCTRO1.BloccaStrumento(ZENRATIA.LockReason.ReadSetup, StrumentoBloccato)
            If Not (Eseguito) Then
                MsgBox("Blocking instruments failed.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
                Me.Close()
            Else
                If Not (StrumentoBloccato) Then
                    MsgBox("Blocking instruments not possible.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
                End If
            End If
        End If

        If (Eseguito) Then
            If (StrumentoBloccato) Then
                Me.Text = "Diagnosis - " + UCTRO1.Name
                Call AggiornaInfo()
                Call AggiornaTestoTabs()
                If (Eseguito) Then
                    ' Diagnostic mode is requested only after the lock is held and the labels are
                    ' filled; if the request fails, the form is closed.
                    Eseguito = UCTRO1.SetDiagnosticMode(True)
                    If Not (Eseguito) Then
                        MsgBox("Communication to set diagnostic mode error.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                    End If
                End If
                If (Eseguito) Then
                Else
                    Me.Close()
                End If
            Else
                Me.Close()
            End If
        End If

    End Sub

    Private Sub AggiornaInfo()
        Dim VersioneFirmwareString As String
        ' Holds eight channels, indexed 0 to 7. The CanalForX and CanalForY values are used as
        ' indexes, so they must fall in that range.
        Dim GrandezzeCanali(7) As GrandezzaCanale
        Dim Indice As Integer

        ' Format follows the current culture and can produce a decimal comma, for example 1.5
        ' gives "1,50". The Mid statement turns the first comma into a dot, giving "1.50". When
        ' there is no comma, InStr returns 0 and the If is False.
        VersioneFirmwareString = Format(UCTRO1.VersionCPU, "0.00")
        If (InStr(VersioneFirmwareString, ",")) Then
            Mid(VersioneFirmwareString, InStr(VersioneFirmwareString, ",")) = "."
        End If
        lblVersioneCPU.Text = VersioneFirmwareString
        lblProtocollo.Text = UCTRO1.InstrumentType & "-" & UCTRO1.SupportedCommands

        VersioneFirmwareString = Format(UCTRO1.VersionEncoder, "0.00")
        If (InStr(VersioneFirmwareString, ",")) Then
            Mid(VersioneFirmwareString, InStr(VersioneFirmwareString, ",")) = "."
        End If
        lblVersioneEnco.Text = VersioneFirmwareString

        VersioneFirmwareString = Format(UCTRO1.VersionADC, "0.00")
        If (InStr(VersioneFirmwareString, ",")) Then
            Mid(VersioneFirmwareString, InStr(VersioneFirmwareString, ",")) = "."
        End If
        lblVersioneADC.Text = VersioneFirmwareString

        For Indice = 0 To 7
            GrandezzeCanali(Indice) = GrandezzaCanale.GENERICO
        Next

        ' Each measure name gets its own line. PRESS and TESTCYLINDER measures are followed by two
        ' indented transducer lines (X, then Y); every other measure gets one line, for Y only.
        lblMisure.Text = ""
        For Indice = 0 To UCTRO1.NumberMeasureEnabled - 1
            lblMisure.Text = lblMisure.Text & UCTRO1.MeasureName(Indice) & vbNewLine
            If UCTRO1.MeasureType1(Indice) = ZENRATIA.MeasureType.PRESS Or UCTRO1.MeasureType1(Indice) = ZENRATIA.MeasureType.TESTCYLINDER Then
                lblMisure.Text = lblMisure.Text & "        " & NomeTrasduttore(UCTRO1.CanalForX(Indice)) & vbNewLine
                lblMisure.Text = lblMisure.Text & "        " & NomeTrasduttore(UCTRO1.CanalForY(Indice)) & vbNewLine
                ' The channel value is used both as a Transducers value for the label and as an
                ' integer index into GrandezzeCanali.
                GrandezzeCanali(UCTRO1.CanalForX(Indice)) = GrandezzaCanale.QUOTA
                GrandezzeCanali(UCTRO1.CanalForY(Indice)) = GrandezzaCanale.FORZA
            Else
                lblMisure.Text = lblMisure.Text & "        " & NomeTrasduttore(UCTRO1.CanalForY(Indice)) & vbNewLine
            End If
        Next Indice

    End Sub

    Private Sub AggiornaTestoTabs()

        'Load cell #1
        If UCTRO1.Ingresso20mA(0) Then
            ' TabPages looks up the tab by its key, so "InputAnalog1" must match the Name of an
            ' existing tab page.
            TabControl1.TabPages("InputAnalog1").Text = "0-20mA #1A"
        Else
        End If
        'Potenziometro 1
        If UCTRO1.Ingresso20mA(1) Then
        Else
        End If
        'Load cell 2
        If UCTRO1.Ingresso20mA(2) Then
        Else
        End If
        'Potenziometro 2
        If UCTRO1.Ingresso20mA(3) Then
        Else
        End If
    End Sub

    Private Sub cmdCLOSE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCLOSE.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Turns a transducer into its display label. Inputs 0 to 3 of Ingresso20mA belong to
    ''' LoadCell1, Potentiometer1, LoadCell2 and Potentiometer2, and each flag switches the label to
    ''' its 0-20mA form. Any unlisted value returns an empty string.
    ''' </summary>
    Private Function NomeTrasduttore(Trasduttore As ZENRATIA.Transducers) As String

        Select Case Trasduttore
            Case ZENRATIA.Transducers.LoadCell1
                If UCTRO1.Ingresso20mA(0) Then
                    NomeTrasduttore = "0-20mA analog input #1A"
                Else
                    NomeTrasduttore = "2mV/V analog input (load cell) #1"
                End If
            Case ZENRATIA.Transducers.Potentiometer1
                If UCTRO1.Ingresso20mA(1) Then
                    NomeTrasduttore = "0-20mA analog input #1B"
                Else
                    NomeTrasduttore = "0-10V analog input #1"
                End If
            Case ZENRATIA.Transducers.Encoder1
                NomeTrasduttore = "Quadrature encoder #1"
            Case ZENRATIA.Transducers.LoadCell2
                If UCTRO1.Ingresso20mA(2) Then
                    NomeTrasduttore = "0-20mA analog input #2A"
                Else
                    NomeTrasduttore = "2mV/V analog input (load cell) #2"
                End If
            Case ZENRATIA.Transducers.Potentiometer2
                If UCTRO1.Ingresso20mA(3) Then
                    NomeTrasduttore = "0-20mA analog input #2B"
                Else
                    NomeTrasduttore = "0-10V analog input #2"
                End If
            Case ZENRATIA.Transducers.Encoder2
                NomeTrasduttore = "Quadrature encoder #2"
            Case ZENRATIA.Transducers.Time
                NomeTrasduttore = "Time"
            Case Else
                NomeTrasduttore = ""
        End Select
    End Function

    Private Sub FDiagnosi_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing


    End Sub

    ''' <summary>
    ''' The connection is made during Load, before the form first appears, so a failure closes it
    ''' before it is shown.
    ''' </summary>
    Private Sub FDiagnosi_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call Collegati()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

    End Sub

    Private Sub cmdWRITE_Click(sender As Object, e As EventArgs) Handles cmdWRITE.Click

    End Sub

End Class
