' Finestra principale: un cls_TAUCOMM e, per ogni funzione, il controllo che la esegue; gli esiti
' vanno nel registro (txtLog).
Public Class frmMain

    ''' <summary>
    ''' The single connection object that every button uses for the form's lifetime. The error code,
    ''' by contrast, is read through the class (cls_TAUCOMM.iLastError), so it is shared rather than
    ''' held by this instance.
    ''' </summary>
    Private Comm As New cls_TAUCOMM

    ' codici dei comandi remoti, nell'ordine di cmbComandi
    Private iComandi() As Int32 = {cls_TAUCOMM.PMS_REMOTE_OPEN, cls_TAUCOMM.PMS_REMOTE_CLOSE, cls_TAUCOMM.PMS_REMOTE_STOP,
                                   cls_TAUCOMM.PMS_REMOTE_REVERSE, cls_TAUCOMM.PMS_REMOTE_PP, cls_TAUCOMM.PMS_REMOTE_PEDONAL,
                                   cls_TAUCOMM.PMS_REMOTE_START, cls_TAUCOMM.PMS_REMOTE_SETUP, cls_TAUCOMM.PMS_REMOTE_RESET}

    ''' <summary>
    ''' Each combo box gets a selected index here, so none is -1 when a click indexes with it
    ''' (btnComando reads iComandi(SelectedIndex)). Data_RC_Ready is a Shared event, subscribed
    ''' through the class rather than through Comm.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbPorte.Items.AddRange(Comm.GetSerialPorts())
        txtIP.Text = My.Settings.LastIPAddress
        cmbComandi.SelectedIndex = 0
        cmbArea.SelectedIndex = 0
        cmbModoEEprom.SelectedIndex = 0
        AddHandler cls_TAUCOMM.Data_RC_Ready, AddressOf Comm_Data_RC_Ready
    End Sub

    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Because the event is Shared, the delegate would otherwise keep this form referenced
        ' after it closes. A later signal would then call BeginInvoke on a disposed form.
        RemoveHandler cls_TAUCOMM.Data_RC_Ready, AddressOf Comm_Data_RC_Ready
    End Sub

    Private Sub Registra(sTesto As String)
        ' This touches txtLog directly, so it must run on the UI thread; that is why
        ' Comm_Data_RC_Ready goes through BeginInvoke.
        txtLog.AppendText(sTesto & vbCrLf)
    End Sub

    ' scrive l'esito di un comando, con iLastError se non è riuscito
    Private Function Esito(sComando As String, bRiuscito As Boolean) As Boolean
        ' The flag is returned unchanged, so callers can write If Esito(...) Then and log result
        ' fields only after success.
        If bRiuscito Then
            Registra(sComando & ": OK")
        Else
            ' The number shown is whatever the shared field holds right after the failed call.
            Registra(sComando & ": NOTOK, iLastError " & cls_TAUCOMM.iLastError)
        End If
        Return bRiuscito
    End Function

    Private Function NomeStato(byStato As Byte) As String
        ' A byte with no named member in eStatoAutomazione prints as its number, because
        ' Enum.ToString falls back to the value.
        Return CType(byStato, cls_TAUCOMM.eStatoAutomazione).ToString()
    End Function

    ' connessione

    ' un numero apre "com" & numero, altrimenti il nome (o il percorso) scritto
    Private Sub btnApri_Click(sender As Object, e As EventArgs) Handles btnApri.Click
        ' Open, OpenNet and Close are judged against 255, while every other command is compared
        ' with cls_TAUCOMM.OK. For example, "3" calls Open(3, baud) and logs "Open com3".
        If IsNumeric(cmbPorte.Text) Then
            Esito("Open com" & cmbPorte.Text, Comm.Open(CInt(cmbPorte.Text), CInt(txtBaud.Text)) = 255)
        Else
            Esito("Open " & cmbPorte.Text, Comm.Open(cmbPorte.Text, CInt(txtBaud.Text)) = 255)
        End If
    End Sub

    Private Sub btnApriRete_Click(sender As Object, e As EventArgs) Handles btnApriRete.Click
        ' The address is stored before the attempt, so a failed address is also remembered.
        My.Settings.LastIPAddress = txtIP.Text
        ' Success here does not mean the board is attached: TestFinestra connects a client to this
        ' port only after the click. The timer then polls bConnect2Net.
        If Esito("OpenNet " & txtIP.Text & ":" & txtPortaRete.Text, Comm.OpenNet(txtIP.Text, CInt(txtPortaRete.Text)) = 255) Then
            Registra("In attesa della scheda")
            tmrRete.Start()
        End If
    End Sub

    Private Sub tmrRete_Tick(sender As Object, e As EventArgs) Handles tmrRete.Tick
        ' The timer stops on the first tick that sees the connection, so "Scheda collegata" is
        ' logged once.
        If Comm.bConnect2Net Then
            tmrRete.Stop()
            Registra("Scheda collegata")
        End If
    End Sub

    Private Sub btnChiudi_Click(sender As Object, e As EventArgs) Handles btnChiudi.Click
        ' The timer is stopped first, so a poll left over from OpenNet cannot report a connection
        ' after Close.
        tmrRete.Stop()
        Esito("Close", Comm.Close() = 255)
    End Sub

    ' file

    Private Sub btnFileDati_Click(sender As Object, e As EventArgs) Handles btnFileDati.Click
        If dlgApri.ShowDialog() = DialogResult.OK Then
            Dim iRisultato As Integer = Read_DataFile(dlgApri.FileName)
            ' Per TestModule1, the result is 0 when the read succeeds, 1 when the file is
            ' unreadable or has no signature, and 2 when the signature is wrong. iDatiInUso is the
            ' index of the last used byte, hence the +1. sVersione starts with its own space, e.g.
            ' " 3. 7".
            Registra("Read_DataFile: " & iRisultato & ", versione" & sVersione & ", " & (iDatiInUso + 1) & " byte")
        End If
    End Sub

    Private Sub btnFileFirmware_Click(sender As Object, e As EventArgs) Handles btnFileFirmware.Click
        If dlgApri.ShowDialog() = DialogResult.OK Then
            Dim iRisultato As Integer = Read_Firmware_File(dlgApri.FileName)
            ' tFirmware is filled by Read_Firmware_File; lLinee counts the Bin lines read.
            Registra("Read_Firmware_File: " & iRisultato & ", versione " & tFirmware.iVers_major & "." &
                     tFirmware.iVers_Minor & "." & tFirmware.iVers_Release & ", " & tFirmware.lLinee & " linee")
        End If
    End Sub

    ' comandi

    Private Sub btnAbilita_Click(sender As Object, e As EventArgs) Handles btnAbilita.Click
        Esito("Enable", Comm.Enable() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnDisabilita_Click(sender As Object, e As EventArgs) Handles btnDisabilita.Click
        Esito("Disable", Comm.Disable() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnDiagnostica_Click(sender As Object, e As EventArgs) Handles btnDiagnostica.Click
        If Esito("Diagnostica", Comm.Diagnostica() = cls_TAUCOMM.OK) Then
            ' The byte fields of Comm are printed only after Diagnostica reports OK.
            Registra("Alimentazione " & Comm.byAlimentazione & ", allarme " & Comm.byAllarme & ", allarme1 " & Comm.byAllarme1 &
                     ", allarme2 " & Comm.byAllarme2 & ", stato " & NomeStato(Comm.byStatoAutomazione) & ", manovre " & Comm.uiManovre)
        End If
    End Sub

    Private Sub btnStato_Click(sender As Object, e As EventArgs) Handles btnStato.Click
        Dim byStato As Byte
        ' RemoteStatus returns the state through its ByRef argument.
        If Esito("RemoteStatus", Comm.RemoteStatus(byStato) = cls_TAUCOMM.OK) Then
            Registra("Stato " & NomeStato(byStato))
        End If
    End Sub

    Private Sub btnLeggiRadio_Click(sender As Object, e As EventArgs) Handles btnLeggiRadio.Click
        LeggiRadio()
    End Sub

    ''' <summary>
    ''' Both the button and the board's Data_RC_Ready signal use this method.
    ''' </summary>
    Private Sub LeggiRadio()
        If Esito("ReadRadioData", Comm.ReadRadioData() = cls_TAUCOMM.OK) Then
            Registra("Seriale " & Comm.iSeriale & ", pin1 " & Comm.iPin1 & ", pin2 " & Comm.iPin2 & ", contatore " & Comm.iContatore &
                     ", tasto " & Comm.byTasto & ", tipo " & Comm.bTipo & ", dipswitch " & Comm.iDipswitch)
        End If
    End Sub

    ' la scheda segnala i dati del radiocomando (da un altro thread)
    Private Sub Comm_Data_RC_Ready(sender As Object, e As EventArgs)
        ' The event is raised on another thread (TestFinestra raises it from the thread pool).
        ' BeginInvoke moves the logging and the ReadRadioData request onto the UI thread without
        ' blocking the raising thread.
        BeginInvoke(New MethodInvoker(Sub()
                                          Registra("Dati del radiocomando pronti")
                                          LeggiRadio()
                                      End Sub))
    End Sub

    Private Sub btnPersonalizza_Click(sender As Object, e As EventArgs) Handles btnPersonalizza.Click
        Esito("PersonalizeRadioControl", Comm.PersonalizeRadioControl() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnSostituisci_Click(sender As Object, e As EventArgs) Handles btnSostituisci.Click
        Esito("SubstituteRadioControl", Comm.SubstituteRadioControl() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnSalvaDati_Click(sender As Object, e As EventArgs) Handles btnSalvaDati.Click
        Esito("RefreshData", Comm.RefreshData() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnBootLoader_Click(sender As Object, e As EventArgs) Handles btnBootLoader.Click
        Esito("EnableBootLoader", Comm.EnableBootLoader() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnComando_Click(sender As Object, e As EventArgs) Handles btnComando.Click
        ' cmbComandi's items must stay in the same order as iComandi, because the selected index
        ' picks the code.
        Esito(cmbComandi.Text, Comm.RemoteCommand(iComandi(cmbComandi.SelectedIndex)) = cls_TAUCOMM.OK)
    End Sub

    ' memoria

    ' byte esadecimali separati da spazi, con zeri fino a iMinimo byte
    Private Function LeggiByte(iMinimo As Int32) As Byte()
        ' The text is split on spaces and each piece is parsed as hex: "AB 1 ff" gives {&HAB, 1,
        ' &HFF}. The result is padded with zeros up to iMinimo but never cut. A non-hex piece
        ' throws FormatException, and one above FF throws OverflowException.
        Dim lByte As New List(Of Byte)
        For Each sValore As String In txtDati.Text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            lByte.Add(Convert.ToByte(sValore, 16))
        Next
        Do While lByte.Count < iMinimo
            lByte.Add(0)
        Loop
        Return lByte.ToArray()
    End Function

    Private Function Esadecimale(byDati() As Byte) As String
        ' BitConverter gives "01-0A"; replacing the dashes gives "01 0A", the same form LeggiByte
        ' accepts.
        Return BitConverter.ToString(byDati).Replace("-", " ")
    End Function

    Private Sub btnLeggi_Click(sender As Object, e As EventArgs) Handles btnLeggi.Click
        ' The address is hex text. byDati starts at 8 bytes, the block size read from flash and
        ' EEPROM.
        Dim lIndirizzo As Int64 = Convert.ToInt64(txtIndirizzo.Text, 16)
        Dim byDati(7) As Byte
        ' cmbArea order: 0 parameter, 1 RAM, 2 flash, 3 EEPROM, 4 extended EEPROM.
        Select Case cmbArea.SelectedIndex
            Case 0
                Dim lValore As Int64
                If Esito("ReadParameter", Comm.ReadParameter(lIndirizzo, lValore) = cls_TAUCOMM.OK) Then Registra("Valore " & Hex(lValore))
            Case 1
                ' ReadRam fills one byte, passed ByRef as an array element.
                If Esito("ReadRam", Comm.ReadRam(lIndirizzo, byDati(0)) = cls_TAUCOMM.OK) Then Registra("Dati " & Hex(byDati(0)))
            Case 2
                If Esito("ReadFlash", Comm.ReadFlash(lIndirizzo, byDati) = cls_TAUCOMM.OK) Then Registra("Dati " & Esadecimale(byDati))
            Case 3
                If Esito("ReadEEprom", Comm.ReadEEprom(lIndirizzo, byDati) = cls_TAUCOMM.OK) Then Registra("Dati " & Esadecimale(byDati))
            Case 4
                ' Extended reads size the buffer from txtNumero: "16" gives 16 bytes. CByte throws
                ' for counts above 255.
                ReDim byDati(CInt(txtNumero.Text) - 1)
                If Esito("ReadExtEEprom", Comm.ReadExtEEprom(lIndirizzo, byDati, CByte(txtNumero.Text)) = cls_TAUCOMM.OK) Then
                    Registra("Dati " & Esadecimale(byDati))
                End If
        End Select
    End Sub

    Private Sub btnScrivi_Click(sender As Object, e As EventArgs) Handles btnScrivi.Click
        Dim lIndirizzo As Int64 = Convert.ToInt64(txtIndirizzo.Text, 16)
        Select Case cmbArea.SelectedIndex
            Case 0
                ' All spaces are removed and the rest is parsed as one hex number, so "BE EF"
                ' writes &HBEEF.
                Esito("WriteParameter", Comm.WriteParameter(lIndirizzo, Convert.ToInt64(txtDati.Text.Replace(" ", ""), 16)) = cls_TAUCOMM.OK)
            Case 1
                ' Only the first byte is used; padding to 1 means empty text writes 0.
                Esito("WriteRam", Comm.WriteRam(lIndirizzo, LeggiByte(1)(0)) = cls_TAUCOMM.OK)
            Case 2
                ' Flash and EEPROM writes take at least 8 bytes; missing ones are zeros.
                Esito("WriteFlash", Comm.WriteFlash(lIndirizzo, LeggiByte(8)) = cls_TAUCOMM.OK)
            Case 3
                Esito("WriteEEprom", Comm.WriteEEprom(lIndirizzo, LeggiByte(8)) = cls_TAUCOMM.OK)
            Case 4
                ' Extended writes send exactly what was typed, with the count taken from the
                ' length. CByte throws above 255 bytes.
                Dim byDati() As Byte = LeggiByte(0)
                Esito("WriteExtEEprom", Comm.WriteExtEEprom(lIndirizzo, byDati, CByte(byDati.Length)) = cls_TAUCOMM.OK)
        End Select
    End Sub

    Private Sub btnGetEEprom_Click(sender As Object, e As EventArgs) Handles btnGetEEprom.Click
        Esito("GetEEprom", Comm.GetEEprom() = cls_TAUCOMM.OK)
    End Sub

    Private Sub btnSetEEprom_Click(sender As Object, e As EventArgs) Handles btnSetEEprom.Click
        ' The mode byte is &H40 plus the selected index, so the second entry sends &H41, as in the
        ' EEprom test.
        Esito("SetEEprom", Comm.SetEEprom(CByte(&H40 + cmbModoEEprom.SelectedIndex)) = cls_TAUCOMM.OK)
    End Sub

End Class
