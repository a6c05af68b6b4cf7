' Stand-in (stub) della scheda di controllo del cancello, che questa macchina non ha.
' Legge i quadri che il programma invia (STX, comando, dati, ETX, CRC) dallo standard input e
' scrive le risposte sullo standard output, così socat la collega a uno pseudo-terminale o al
' listener di rete del programma. Tiene quel che le viene scritto (parametri, RAM, flash, EEPROM,
' EEPROM estesa); i dati del radiocomando e i byte di alimentazione e allarme vengono dalla riga
' di comando, come nome=valore: seriale, pin1, pin2, contatore, tasto, tipo, dipswitch,
' alimentazione, allarme, allarme1, allarme2 (zero se mancano).
Public Module Programma

    Sub Main(args As String())
        Servi(Console.OpenStandardInput(), Console.OpenStandardOutput(), AddressOf New cls_Scheda(args).Ricevi)
    End Sub

    ' passa a fRisposta ogni byte letto da ingresso e scrive su uscita le risposte, fino alla fine
    ' di ingresso
    Public Sub Servi(ingresso As Stream, uscita As Stream, fRisposta As Func(Of Byte, Byte()))
        Dim iDato As Integer = ingresso.ReadByte()
        Do While iDato >= 0
            Dim byRisposta As Byte() = fRisposta(CByte(iDato))
            If byRisposta IsNot Nothing Then
                uscita.Write(byRisposta, 0, byRisposta.Length)
                uscita.Flush()
            End If
            iDato = ingresso.ReadByte()
        Loop
    End Sub

End Module

Public Class cls_Scheda

    Private Const STX As Byte = &H2
    Private Const ETX As Byte = &H3
    Private Const ACK As Byte = &H6
    Private Const NAK As Byte = &H15
    Private Const OFFSET_DATI As Integer = &H20

    ' stati dell'automazione, come eStatoAutomazione del programma
    Private Const STATO_SCONOSCIUTO As Byte = 0
    Private Const STATO_APERTA As Byte = 1
    Private Const STATO_CHIUSA As Byte = 2
    Private Const STATO_IN_PAUSA As Byte = 5
    Private Const STATO_APERTA_PEDONALE As Byte = 6
    Private Const STATO_IN_ATTESA As Byte = 7

    ' quadro in ricezione
    Private lQuadro As New List(Of Byte)
    Private bInQuadro As Boolean
    Private bAttesaCRC As Boolean

    ' memorie della scheda
    Private iParametri(16) As Integer
    Private byRam(65535) As Byte
    Private byFlash(65535 + 8) As Byte
    Private byEEprom(65535 + 8) As Byte
    Private dEEpromEstesa As New Dictionary(Of Integer, Byte)
    Private byModoEEprom As Byte = &H40
    Private byStato As Byte = STATO_SCONOSCIUTO
    Private iManovre As Integer

    ' valori dalla riga di comando
    Private dValori As New Dictionary(Of String, Integer)

    Public Sub New(args As String())
        For Each sArg As String In args
            Dim sParti As String() = sArg.Split("="c)
            dValori(sParti(0).ToLower()) = CInt(sParti(1))
        Next
    End Sub

    Private Function Valore(sNome As String) As Integer
        If dValori.ContainsKey(sNome) Then Return dValori(sNome)
        Return 0
    End Function

    ' riceve un byte dal programma; ritorna la risposta quando un quadro è completo
    Public Function Ricevi(byDato As Byte) As Byte()
        If bAttesaCRC Then
            bAttesaCRC = False
            bInQuadro = False
            If CRC(lQuadro) <> byDato OrElse lQuadro.Count < 3 Then Return {NAK}
            Try
                Return Esegui(lQuadro(1), lQuadro.GetRange(2, lQuadro.Count - 3).ToArray())
            Catch ex As Exception
                Return {NAK}
            End Try
        ElseIf byDato = STX AndAlso Not bInQuadro Then
            lQuadro.Clear()
            lQuadro.Add(byDato)
            bInQuadro = True
        ElseIf bInQuadro Then
            lQuadro.Add(byDato)
            bAttesaCRC = (byDato = ETX)
        End If
        Return Nothing
    End Function

    ' CRC dei byte da STX a ETX compresi
    Private Function CRC(byDati As IEnumerable(Of Byte)) As Byte
        Dim iCRC As Integer = 0
        For Each byDato As Byte In byDati
            iCRC = iCRC Xor byDato
            For iBit As Integer = 0 To 7
                If (iCRC And 1) <> 0 Then
                    iCRC = (iCRC >> 1) Xor &H8C
                Else
                    iCRC = iCRC >> 1
                End If
            Next
        Next
        Return CByte(iCRC)
    End Function

    ' legge iNibble cifre (più &H20, la più alta prima) da byDati a partire da iInizio
    Private Function Leggi(byDati As Byte(), iInizio As Integer, iNibble As Integer) As Integer
        Dim iValore As Integer = 0
        For i As Integer = iInizio To iInizio + iNibble - 1
            iValore = iValore * 16 + (byDati(i) - OFFSET_DATI)
        Next
        Return iValore
    End Function

    ' aggiunge iValore come iNibble cifre più &H20, la più alta prima
    Private Sub Aggiungi(lDati As List(Of Byte), iValore As Integer, iNibble As Integer)
        For i As Integer = iNibble - 1 To 0 Step -1
            lDati.Add(CByte(((iValore >> (4 * i)) And &HF) + OFFSET_DATI))
        Next
    End Sub

    ' quadro di risposta: STX, dati, ETX, CRC
    Private Function Risposta(lDati As List(Of Byte)) As Byte()
        lDati.Insert(0, STX)
        lDati.Add(ETX)
        lDati.Add(CRC(lDati))
        Return lDati.ToArray()
    End Function

    Private Function Esegui(byComando As Byte, byDati As Byte()) As Byte()
        Dim lRisposta As New List(Of Byte)
        Select Case byComando
            Case &H40, &H44, &H60, &H64, &H80, &H14, &H77
                ' abilita, disabilita, radiocomandi, mappa eeprom, salvataggio, bootloader
            Case &H50
                Aggiungi(lRisposta, iParametri(byDati(0) - OFFSET_DATI), 4)
                Return Risposta(lRisposta)
            Case &H54
                iParametri(byDati(0) - OFFSET_DATI) = Leggi(byDati, 1, 4)
            Case &H70
                Dim iSeriale As Integer = Valore("seriale")
                Aggiungi(lRisposta, iSeriale And &HFFFF, 4)
                Aggiungi(lRisposta, iSeriale >> 16, 4)
                Aggiungi(lRisposta, Valore("pin1"), 4)
                Aggiungi(lRisposta, Valore("pin2"), 4)
                Aggiungi(lRisposta, Valore("contatore"), 4)
                Aggiungi(lRisposta, Valore("tasto") Or If(Valore("tipo") <> 0, &H100, 0), 4)
                Aggiungi(lRisposta, Valore("dipswitch"), 4)
                Return Risposta(lRisposta)
            Case &H61
                Return LeggiMemoria(byFlash, byDati)
            Case &H63
                ScriviMemoria(byFlash, byDati)
            Case &H71
                Aggiungi(lRisposta, byRam(Leggi(byDati, 0, 4)), 2)
                Return Risposta(lRisposta)
            Case &H73
                byRam(Leggi(byDati, 0, 4)) = CByte(Leggi(byDati, 4, 2))
            Case &H81
                Return LeggiMemoria(byEEprom, byDati)
            Case &H83
                ScriviMemoria(byEEprom, byDati)
            Case &H82
                byModoEEprom = CByte(byDati(0) - OFFSET_DATI)
            Case &H84
                Dim iIndirizzo As Integer = Leggi(byDati, 0, 6)
                Aggiungi(lRisposta, iIndirizzo, 6)
                For i As Integer = 0 To byDati(6) - OFFSET_DATI - 1
                    Dim byValore As Byte = 0
                    dEEpromEstesa.TryGetValue(iIndirizzo + i, byValore)
                    Aggiungi(lRisposta, byValore, 2)
                Next
                Return Risposta(lRisposta)
            Case &H85
                For i As Integer = 0 To byDati(6) - OFFSET_DATI - 1
                    dEEpromEstesa(Leggi(byDati, 0, 6) + i) = CByte(Leggi(byDati, 7 + 2 * i, 2))
                Next
            Case &H10
                If Not ComandoRemoto(byDati(0)) Then Return {NAK}
            Case &H11
                lRisposta.Add(CByte(byStato + OFFSET_DATI))
                Return Risposta(lRisposta)
            Case &H13
                For Each iValore As Integer In {Valore("alimentazione"), Valore("allarme"), Valore("allarme1"),
                                                Valore("allarme2"), byStato, iManovre And &HFF, (iManovre >> 8) And &HFF}
                    Aggiungi(lRisposta, iValore, 2)
                Next
                Return Risposta(lRisposta)
            Case Else
                Return {NAK}
        End Select
        Return {ACK}
    End Function

    ' lettura di flash o eeprom: l'indirizzo (4 cifre) poi 8 byte
    Private Function LeggiMemoria(byMemoria As Byte(), byDati As Byte()) As Byte()
        Dim lRisposta As New List(Of Byte)
        Dim iIndirizzo As Integer = Leggi(byDati, 0, 4)
        Aggiungi(lRisposta, iIndirizzo, 4)
        For i As Integer = 0 To 7
            Aggiungi(lRisposta, byMemoria(iIndirizzo + i), 2)
        Next
        Return Risposta(lRisposta)
    End Function

    ' scrittura di flash o eeprom: l'indirizzo (4 cifre) poi 8 byte
    Private Sub ScriviMemoria(byMemoria As Byte(), byDati As Byte())
        For i As Integer = 0 To 7
            byMemoria(Leggi(byDati, 0, 4) + i) = CByte(Leggi(byDati, 4 + 2 * i, 2))
        Next
    End Sub

    ' muove lo stato dell'automazione come dice il comando e conta le manovre: ogni apertura o
    ' chiusura che cambia lo stato
    Private Function ComandoRemoto(byCodice As Byte) As Boolean
        Dim byPrima As Byte = byStato
        Select Case byCodice
            Case &H20, &H26 ' OPEN, START
                byStato = STATO_APERTA
            Case &H21 ' CLOSE
                byStato = STATO_CHIUSA
            Case &H22 ' STOP
                byStato = STATO_IN_PAUSA
            Case &H23, &H24 ' REVERSE, PP: inverte il movimento
                byStato = If(byStato = STATO_APERTA OrElse byStato = STATO_APERTA_PEDONALE, STATO_CHIUSA, STATO_APERTA)
            Case &H25 ' PEDONAL
                byStato = STATO_APERTA_PEDONALE
            Case &H27 ' SETUP
                byStato = STATO_IN_ATTESA
            Case &H28 ' RESET
                byStato = STATO_SCONOSCIUTO
            Case Else
                Return False
        End Select
        If byStato <> byPrima AndAlso (byStato = STATO_APERTA OrElse byStato = STATO_CHIUSA OrElse byStato = STATO_APERTA_PEDONALE) Then
            iManovre = (iManovre + 1) And &HFFFF
        End If
        Return True
    End Function

End Class
