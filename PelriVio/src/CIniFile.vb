''' <summary>
''' Keeps a settings text file of "[section]" headers and "key=value" lines in memory as a 1-based
''' array of lines, and lets callers pick a section, find a key in it, read or write its value, and
''' read or write bare "x,y" point lines under it. Setting File and then OpenFile to True loads the
''' lines and makes the whole list the current range. chiave narrows that range to one section
''' (posGruppo..fineGruppo), and Target then moves Indice to a key inside it. Value, the Val*
''' readers, LetPunto and GetPunto all act at Indice. Closing the file, changing File or
''' finalization writes the lines back through Salva.
''' </summary>
Public Class CIniFile
    Dim Oggetto As String
    ''' <summary>
    ''' Lines of the file, 1-based; slot 0 is never used, numVoci is the count in use and dimElenco
    ''' the array's upper bound.
    ''' </summary>
    Dim Elenco() As String
    Dim NomeFile As String
    Dim TargetStop As String
    Dim StopTargetFind As Boolean
    Dim Gruppo As String
    ''' <summary>
    ''' Header line of the current section, 0 for the lines before the first header, numVoci+1 when
    ''' the section was not found; fineGruppo is the section's last line.
    ''' </summary>
    Dim posGruppo As Integer
    Dim fineGruppo As Integer
    Dim fileAperto As Boolean
    Dim Cambiato As Boolean
    Dim dimElenco As Integer
    ''' <summary>
    ''' Current key line; numVoci+1 means the last search failed.
    ''' </summary>
    Dim Indice As Integer
    Dim classError As Short
    Dim numVoci As Integer
    ''' <summary>
    ''' Cursor for point lines; 0 means the next point call starts at Indice+1.
    ''' </summary>
    Dim Punti As Integer
    '
    Public Property OpenFile() As Boolean
    Get
        Return fileAperto
    End Get
    Set(ByVal value As Boolean)
        Dim riga As String
        Dim fInput As Short
        '
        classError = 0
        ' With no file name set, opening or closing does nothing and the state is left as it is.
        If NomeFile <> "" Then
            If value = True Then
                If Not fileAperto Then
                    '
                    Cambiato = False
                    numVoci = 0
                    fInput = FreeFile()
                    On Error GoTo NotFile
                    FileOpen(fInput, NomeFile, OpenMode.Input)
                    '
                    dimElenco = 50
                    '
                    ReDim Elenco(dimElenco)
                    Do While Not EOF(fInput)
                        '
                        numVoci = numVoci + 1
                        ' The array starts at 50 slots and grows by 500, so a 120-line file ends
                        ' with an upper bound of 550.
                        If numVoci > dimElenco Then
                            dimElenco += 500
                            ReDim Preserve Elenco(dimElenco)
                        End If
                        riga = LineInput(fInput)
                        Elenco(numVoci) = LTrim(riga)
                        ' Reading stops once 65001 lines are stored; the rest of the file is
                        ' ignored.
                        If numVoci > 65000 Then Exit Do
                    Loop
                    '
                    FileClose(fInput)
                End If
                ' With no section chosen, the range is every line, so Target searches the whole
                ' file.
                posGruppo = 0
                fineGruppo = numVoci
            Else
                ' Closing saves first, so pending changes reach the disk before fileAperto turns
                ' False.
                Salva()
            End If
            fileAperto = value
        End If
        Exit Property
        '
NotFile:
        ' Any error while opening or reading lands here and tries to create the file instead.
        Resume CreaFile
CreaFile:
        On Error GoTo FileErrore
        ' Creating and then deleting the file checks that the path can be written; the file is
        ' only written for real by Salva, which skips an empty list.
        FileOpen(fInput, NomeFile, OpenMode.Output)
        FileClose(fInput)
        On Error Resume Next
        Kill(NomeFile)
        On Error GoTo 0
        '
        dimElenco = 10
        ReDim Elenco(dimElenco)
        fileAperto = True
        Exit Property
        '
FileErrore:
        ' Error 52 is reported through ERRORE, and fileAperto keeps its old value.
        classError = 52
        FileClose(fInput)
    End Set
    End Property

    Public ReadOnly Property Count() As Integer
    Get
        Return numVoci
    End Get
    End Property

    Public ReadOnly Property Index() As Integer
    Get
        Return Indice
    End Get
    End Property

    Public Property File() As String
    Get
        Return NomeFile
    End Get
    Set(ByVal value As String)
        ' Closes the current file, saving its changes, before the name changes.
        OpenFile = False
        NomeFile = value
    End Set
    End Property

    Public ReadOnly Property Salvato() As Boolean
    Get
        Return Not Cambiato
    End Get
    End Property

    Public ReadOnly Property ERRORE() As Short
    Get
        Return classError
    End Get
    End Property

    Public Property Value() As Object
    Get
        Dim t As String
        Value = Nothing
        ' Unlike ValString, this does not check the section bounds; it yields Nothing when the
        ' line at Indice does not start with "key=" (compared case-insensitively).
        If Indice > 0 And Indice <= numVoci Then
            t = Oggetto & "="
            If InStr(1, Elenco(Indice), t, CompareMethod.Text) = 1 Then
                Value = Mid(Elenco(Indice), Len(t) + 1)
            End If
        End If
    End Get
    Set(ByVal value As Object)
        Dim temp As Double
        '
        If Indice > 0 Then
            Indice = LiberaPosto(Indice)
            If VarType(value) = VariantType.Boolean Then
                If value = True Then
                    Elenco(Indice) = Oggetto & "= 1"
                Else
                    Elenco(Indice) = Oggetto & "= 0"
                End If
            ElseIf VarType(value) = VariantType.String Then
                Elenco(Indice) = Oggetto & ("=" + value)
            ElseIf VarType(value) = VariantType.Date Then
                temp = CDate(value).ToOADate()
                Elenco(Indice) = Oggetto & "=" & Str(temp)
            Else
                ' Str puts a leading space before non-negative numbers, so 5 is stored as "key=
                ' 5"; Val skips that space when reading.
                Elenco(Indice) = Oggetto & "=" & Str(value)
            End If
            Cambiato = True
        End If
    End Set
    End Property
    Public ReadOnly Property ValString() As String
    Get
        Dim t As String
        ' Returns "" unless Indice lies inside the current section and its line starts with
        ' "key=".
        If posGruppo <= numVoci And Indice > posGruppo And Indice <= fineGruppo Then
            t = Oggetto & "="
            If InStr(1, Elenco(Indice), t, CompareMethod.Text) = 1 Then
                Return Mid(Elenco(Indice), Len(t) + 1)
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Get
    End Property
    Public ReadOnly Property ValDouble() As Double
    Get
        On Error Resume Next
        Return Val(ValString)
    End Get
    End Property
    Public ReadOnly Property ValLong() As Integer
    Get
        On Error Resume Next
        ' CInt rounds, and Val of a non-number gives 0, so "abc" reads as 0 and "2.5" as 2.
        Return CInt(Val(ValString))
    End Get
    End Property
    Public ReadOnly Property ValSingle() As Single
    Get
        On Error Resume Next
        Return Val(ValString)
    End Get
    End Property
    Public ReadOnly Property ValData() As Date
    Get
        On Error Resume Next
        ' Dates are stored as OLE automation day numbers, the same form the Date branch of Value
        ' writes.
        Return Date.FromOADate(Val(ValString))
    End Get
    End Property
    Public ReadOnly Property ValBoolean() As Boolean
    Get
        On Error Resume Next
        ' Any non-zero number counts as True; text that does not start with a number reads as
        ' False.
        If Val(ValString) = 0 Then
            Return False
        Else
            Return True
        End If
    End Get
    End Property
    ''' <summary>
    ''' Attenzione poichè l'addolimento è già in corso non può
    ''' estrarre numeri interi alti come ValDouble
    ''' </summary>
    Public ReadOnly Property ValInteger() As Short
    Get
        On Error Resume Next
        ' Values outside -32768..32767 make CShort fail; On Error Resume Next skips the Return, so
        ' the property yields 0.
        Return CShort(Val(ValString))
    End Get
    End Property

    ''' <summary>
    ''' Per navigare tra le voci della sezione
    ''' </summary>
    Public WriteOnly Property chiave() As String
    Set(ByVal value As String)
        Dim i, j As Short
        Dim riga As String
        '
        Gruppo = Trim(value)
        ' Choosing a section resets the key and point cursors, so the next Target search starts at
        ' the section's first line.
        Indice = 0
        Punti = 0
        '
        If Gruppo = "" Then
            posGruppo = 0
            GoTo MaxRighe
        End If
        '
        For posGruppo = 1 To numVoci
            '
            i = InStr(1, Elenco(posGruppo), "[", CompareMethod.Text)
            If i = 1 Then
                j = InStr(1, Elenco(posGruppo), "]", CompareMethod.Text)
                ' A header needs "[" in column 1 and a non-empty name before "]"; names match
                ' without regard to case. If no header matches, posGruppo ends at numVoci+1.
                If j > 2 Then
                    riga = Mid(Elenco(posGruppo), i + 1, j - i - 1)
                    If UCase(riga) = UCase(Gruppo) Then Exit For
                End If
            End If
        Next
        '
MaxRighe:
        ' The section ends before the next line that starts with "[" and holds a "]". Example:
        ' "[A]", "x=1", "[B]" gives posGruppo 1 and fineGruppo 2. If the section is missing, this
        ' yields fineGruppo = numVoci+1.
        For fineGruppo = posGruppo + 1 To numVoci
            i = InStr(1, Elenco(fineGruppo), "[", CompareMethod.Text)
            If i = 1 Then
                j = InStr(1, Elenco(fineGruppo), "]", CompareMethod.Text)
                If j > 1 Then Exit For
            End If
        Next
        fineGruppo -= 1
    End Set
    End Property

    Public WriteOnly Property StopTarget() As String
    Set(ByVal value As String)
        TargetStop = Trim(value)
    End Set
    End Property

    ''' <summary>
    ''' Usato per cercare le proprieta all'interno del gruppo
    ''' </summary>
    Public Property Target() As String
    Get
        Return Oggetto
    End Get
    Set(ByVal value As String)
        Dim t As String
        Dim utimaRicerca, inizioRicerca As Integer
        '
        StopTargetFind = False
        Punti = 0
        Oggetto = Trim(value)
        t = Oggetto & "="
        '
        ' ottimizzazione potrei cercare in continuazione la prima voce senza
        ' nessun risultato allora ritorno al primo elemento del gruppo
        If Indice > fineGruppo Then
            inizioRicerca = fineGruppo + 1
        Else
            inizioRicerca = Indice + 1
        End If
        ' Kept so the cursor can return here when a TargetStop line ends the search.
        utimaRicerca = Indice
        '
        If inizioRicerca < posGruppo + 1 Then
            inizioRicerca = posGruppo + 1
        End If
        '
        For Indice = inizioRicerca To fineGruppo
            ' A line starting with TargetStop ends the forward pass and leaves Indice where it
            ' was; the wrap-around pass does not check TargetStop.
            If TargetStop <> "" And InStr(1, Elenco(Indice), TargetStop, CompareMethod.Text) = 1 Then
                StopTargetFind = True
                Indice = utimaRicerca
                Exit Property
            End If
            If InStr(1, Elenco(Indice), t, CompareMethod.Text) = 1 Then
                Exit Property
            End If
        Next
        '
        If Indice > fineGruppo And StopTargetFind = False Then
            For Indice = posGruppo + 1 To inizioRicerca - 1
                If InStr(1, Elenco(Indice), t, CompareMethod.Text) = 1 Then
                    Exit Property
                End If
            Next
            ' On failure, Indice becomes numVoci+1, which TargetTrovato reports as not found and
            ' the Value setter uses to add a line.
            If Indice > inizioRicerca - 1 Then
                Indice = numVoci + 1
            End If
        End If
        '
    End Set
    End Property

    Public ReadOnly Property TargetTrovato() As Boolean
        Get
            If Indice > numVoci Or StopTargetFind = True Then
                TargetTrovato = False
            Else
                TargetTrovato = True
            End If
        End Get
    End Property

    Public ReadOnly Property ChiaveTrovata() As Boolean
        Get
            ' posGruppo is numVoci+1 only when chiave found no matching header.
            If posGruppo > numVoci Then
                ChiaveTrovata = False
            Else
                ChiaveTrovata = True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clears the lines in memory but keeps the file name and open state, and sets no change flag,
    ''' so Salva writes nothing afterwards.
    ''' </summary>
    Public Sub Svuota()
        TargetStop = ""
        StopTargetFind = False
        Oggetto = ""
        Gruppo = ""
        Punti = 0
        posGruppo = -1
        fineGruppo = -1
        Indice = 0
        numVoci = 0
        dimElenco = 10
        ReDim Elenco(dimElenco)
    End Sub

    ''' <summary>
    ''' Strano modo di salvare i coordinate ho fatto modifiche nella Dim x,y As vanno perse le precisisoni se pixel
    ''' </summary>
    Public Sub LetPunto(ByRef X As Single, ByRef Y As Single)
        ' Points are bare "x,y" lines right after the key line, and the first call starts at
        ' Indice+1. Point lines there are overwritten; a line is added before another key or a
        ' header, and past the end of the list. Example: X 1.5, Y -2 gives "1.5,-2".
        Dim cont As Integer
        If Punti = 0 Then Punti = Indice + 1
        ' The list grows first so that the shift below has room for one more line.
        If Punti <= numVoci AndAlso (InStr(Elenco(Punti), "=") > 0 Or InStr(Elenco(Punti), "[") > 0) Then
            If numVoci >= dimElenco Then
                dimElenco += 20
                ReDim Preserve Elenco(dimElenco)
            End If
            For cont = numVoci To Punti Step -1
                Elenco(cont + 1) = Elenco(cont)
            Next
            numVoci += 1
            ' The section grows by the inserted line; a header or key at Punti moves down with the
            ' lines after it.
            fineGruppo += 1
        End If
        Punti = LiberaPosto(Punti)
        ' Trim drops the leading space Str puts before non-negative numbers.
        Elenco(Punti) = Trim(Str(X)) & "," & Trim(Str(Y))
        Punti += 1
        Cambiato = True
    End Sub

    ''' <summary>
    ''' Returns True and moves to the next line when the line at Punti, inside the section, has no
    ''' "=", "[" or "]" and a comma with text on both sides. Otherwise it sets Indice to numVoci+1,
    ''' so TargetTrovato becomes False.
    ''' </summary>
    Public Function GetPunto(ByRef X As Single, ByRef Y As Single)
        Dim posVirgola As Short
        Dim ret As Boolean
        ret = False
        If Punti = 0 Then Punti = Indice + 1
        '
        If Punti <= numVoci And Punti > posGruppo And Punti <= fineGruppo Then
            If InStr(Elenco(Punti), "=") = 0 And InStr(Elenco(Punti), "[") = 0 And _
                InStr(Elenco(Punti), "]") = 0 Then
                posVirgola = InStr(Elenco(Punti), ",")
                If posVirgola > 1 And posVirgola < Len(Elenco(Punti)) Then
                    ret = True
                    X = Val(Left(Elenco(Punti), posVirgola - 1))
                    Y = Val(Mid(Elenco(Punti), posVirgola + 1))
                    '
                    Punti += 1
                End If
            End If
        End If
        '
        If ret = False Then Indice = numVoci + 1
        GetPunto = ret
    End Function

    Public Sub RinfrescaChiave()
        Dim i, r, num As Integer
        Dim righe() As String
        '
        For i = 1 To posGruppo - 1
            If InStr(1, Elenco(i), "[", CompareMethod.Text) = 1 And InStr(1, Elenco(i), "]", CompareMethod.Text) > 1 Then Exit For
        Next
        '
        If i < posGruppo Then
            '
            num = fineGruppo - posGruppo + 1
            ' The section is copied out first so the downward shift of the earlier lines can
            ' overwrite its old place.
            ReDim righe(num)
            For r = 1 To num
                righe(r) = Elenco(posGruppo + r - 1)
            Next
            '
            For r = posGruppo - 1 To i Step -1
                Elenco(r + num) = Elenco(r)
            Next
            For r = 1 To num
                Elenco(i + r - 1) = righe(r)
            Next
            posGruppo = i
            fineGruppo = posGruppo + num - 1
            Cambiato = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True when nothing is left unsaved. It writes only for an open, named, changed,
    ''' non-empty list, and an empty changed list only clears the flag.
    ''' </summary>
    Public Function Salva() As Boolean
        Dim fOutput As Short
        '
        If NomeFile <> "" Then
            If fileAperto = True Then
                If Cambiato Then
                    If numVoci <> 0 Then
                        ' The write loop uses Indice as its counter, so after a save Indice is
                        ' numVoci+1 and the next Target search wraps from the section start.
                        fOutput = FreeFile()

                        On Error GoTo ExitSub
                        FileOpen(fOutput, NomeFile, OpenMode.Output)
                        '
                        For Indice = 1 To numVoci
                            PrintLine(fOutput, Elenco(Indice))
                        Next

                        FileClose(fOutput)
                    End If
                    Cambiato = False
                End If
            End If
        End If
        '
ExitSub:
        ' On a write error, Cambiato stays True, so the result is False and ERRORE holds the error
        ' number.
        classError = Err.Number
        If classError <> 0 Then FileClose(fOutput)
        Salva = Not Cambiato
    End Function

    Private Sub Class_Terminate_Renamed()
        If OpenFile Then OpenFile = False
    End Sub

    ''' <summary>
    ''' When the object is collected with the file still open, pending changes are saved here.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    Private Sub Class_Initialize_Renamed()
        TargetStop = ""
        StopTargetFind = False
        Oggetto = ""
        Gruppo = ""
        Punti = 0
        posGruppo = -1
        fineGruppo = -1
        NomeFile = ""
        fileAperto = False
        dimElenco = 0
        Indice = 0
        numVoci = 0
        Cambiato = False
        classError = 0
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Returns the line to write at, updating the caller's variable too. A position inside the list
    ''' is returned unchanged; a position past the end becomes a newly inserted line at the end of
    ''' the current section.
    ''' </summary>
    Private Function LiberaPosto(ByRef posto As Integer) As Integer
        Dim i, i1, cont As Integer
        '
        If posto >= dimElenco Then
            dimElenco += 20
            ReDim Preserve Elenco(dimElenco)
        End If
        '
        If posto > numVoci Then
            If posGruppo > numVoci Then
                If Gruppo = "" Then
                    i1 = 1
                Else
                    i1 = numVoci + 1
                End If
                For i = i1 To numVoci
                    If InStr(1, Elenco(i), "[", CompareMethod.Text) = 1 And InStr(1, Elenco(i), "]", CompareMethod.Text) > 1 Then Exit For
                Next
            Else
                i1 = posGruppo + 1
                For i = fineGruppo + 1 To numVoci
                    If InStr(1, Elenco(i), "[", CompareMethod.Text) = 1 And InStr(1, Elenco(i), "]", CompareMethod.Text) > 1 Then Exit For
                Next
            End If
            '
            If posGruppo > numVoci Then
                For cont = numVoci To i Step -1
                    Elenco(cont + 2) = Elenco(cont)
                Next
                Elenco(i) = "[" & Gruppo & "]"
                posGruppo = i
                posto = posGruppo + 1
                numVoci = numVoci + 2
            Else
                ' The next section's header and everything after it move down one line, so the new
                ' entry stays inside the current section.
                For cont = numVoci To i Step -1
                    Elenco(cont + 1) = Elenco(cont)
                Next
                posto = i
                ' fineGruppo then grows to cover the new line.
                numVoci = numVoci + 1
            End If
            '
            fineGruppo = posto
        End If
        LiberaPosto = posto
    End Function

End Class
