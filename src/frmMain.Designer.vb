<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grpConnessione = New System.Windows.Forms.GroupBox()
        Me.lblSeriale = New System.Windows.Forms.Label()
        Me.cmbPorte = New System.Windows.Forms.ComboBox()
        Me.lblBaud = New System.Windows.Forms.Label()
        Me.txtBaud = New System.Windows.Forms.TextBox()
        Me.lblIP = New System.Windows.Forms.Label()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.lblPortaRete = New System.Windows.Forms.Label()
        Me.txtPortaRete = New System.Windows.Forms.TextBox()
        Me.btnApri = New System.Windows.Forms.Button()
        Me.btnApriRete = New System.Windows.Forms.Button()
        Me.btnChiudi = New System.Windows.Forms.Button()
        Me.grpFile = New System.Windows.Forms.GroupBox()
        Me.btnFileDati = New System.Windows.Forms.Button()
        Me.btnFileFirmware = New System.Windows.Forms.Button()
        Me.grpComandi = New System.Windows.Forms.GroupBox()
        Me.btnAbilita = New System.Windows.Forms.Button()
        Me.btnDisabilita = New System.Windows.Forms.Button()
        Me.btnDiagnostica = New System.Windows.Forms.Button()
        Me.btnStato = New System.Windows.Forms.Button()
        Me.btnSalvaDati = New System.Windows.Forms.Button()
        Me.btnBootLoader = New System.Windows.Forms.Button()
        Me.btnLeggiRadio = New System.Windows.Forms.Button()
        Me.btnPersonalizza = New System.Windows.Forms.Button()
        Me.btnSostituisci = New System.Windows.Forms.Button()
        Me.cmbComandi = New System.Windows.Forms.ComboBox()
        Me.btnComando = New System.Windows.Forms.Button()
        Me.grpMemoria = New System.Windows.Forms.GroupBox()
        Me.lblArea = New System.Windows.Forms.Label()
        Me.cmbArea = New System.Windows.Forms.ComboBox()
        Me.lblIndirizzo = New System.Windows.Forms.Label()
        Me.txtIndirizzo = New System.Windows.Forms.TextBox()
        Me.lblNumero = New System.Windows.Forms.Label()
        Me.txtNumero = New System.Windows.Forms.TextBox()
        Me.btnGetEEprom = New System.Windows.Forms.Button()
        Me.cmbModoEEprom = New System.Windows.Forms.ComboBox()
        Me.btnSetEEprom = New System.Windows.Forms.Button()
        Me.lblDati = New System.Windows.Forms.Label()
        Me.txtDati = New System.Windows.Forms.TextBox()
        Me.btnLeggi = New System.Windows.Forms.Button()
        Me.btnScrivi = New System.Windows.Forms.Button()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.tmrRete = New System.Windows.Forms.Timer(Me.components)
        Me.dlgApri = New System.Windows.Forms.OpenFileDialog()
        Me.grpConnessione.SuspendLayout()
        Me.grpFile.SuspendLayout()
        Me.grpComandi.SuspendLayout()
        Me.grpMemoria.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpConnessione
        '
        Me.grpConnessione.Controls.Add(Me.lblSeriale)
        Me.grpConnessione.Controls.Add(Me.cmbPorte)
        Me.grpConnessione.Controls.Add(Me.lblBaud)
        Me.grpConnessione.Controls.Add(Me.txtBaud)
        Me.grpConnessione.Controls.Add(Me.lblIP)
        Me.grpConnessione.Controls.Add(Me.txtIP)
        Me.grpConnessione.Controls.Add(Me.lblPortaRete)
        Me.grpConnessione.Controls.Add(Me.txtPortaRete)
        Me.grpConnessione.Controls.Add(Me.btnApri)
        Me.grpConnessione.Controls.Add(Me.btnApriRete)
        Me.grpConnessione.Controls.Add(Me.btnChiudi)
        Me.grpConnessione.Location = New System.Drawing.Point(8, 8)
        Me.grpConnessione.Name = "grpConnessione"
        Me.grpConnessione.Size = New System.Drawing.Size(380, 112)
        Me.grpConnessione.Text = "Connessione"
        '
        'lblSeriale
        '
        Me.lblSeriale.AutoSize = True
        Me.lblSeriale.Location = New System.Drawing.Point(8, 22)
        Me.lblSeriale.Name = "lblSeriale"
        Me.lblSeriale.Text = "Porta seriale"
        '
        'cmbPorte
        '
        Me.cmbPorte.Location = New System.Drawing.Point(100, 19)
        Me.cmbPorte.Name = "cmbPorte"
        Me.cmbPorte.Size = New System.Drawing.Size(140, 21)
        '
        'lblBaud
        '
        Me.lblBaud.AutoSize = True
        Me.lblBaud.Location = New System.Drawing.Point(246, 22)
        Me.lblBaud.Name = "lblBaud"
        Me.lblBaud.Text = "Baud"
        '
        'txtBaud
        '
        Me.txtBaud.Location = New System.Drawing.Point(284, 19)
        Me.txtBaud.Name = "txtBaud"
        Me.txtBaud.Size = New System.Drawing.Size(88, 20)
        Me.txtBaud.Text = "9600"
        '
        'lblIP
        '
        Me.lblIP.AutoSize = True
        Me.lblIP.Location = New System.Drawing.Point(8, 51)
        Me.lblIP.Name = "lblIP"
        Me.lblIP.Text = "Indirizzo IP"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(100, 48)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(140, 20)
        '
        'lblPortaRete
        '
        Me.lblPortaRete.AutoSize = True
        Me.lblPortaRete.Location = New System.Drawing.Point(246, 51)
        Me.lblPortaRete.Name = "lblPortaRete"
        Me.lblPortaRete.Text = "Porta"
        '
        'txtPortaRete
        '
        Me.txtPortaRete.Location = New System.Drawing.Point(284, 48)
        Me.txtPortaRete.Name = "txtPortaRete"
        Me.txtPortaRete.Size = New System.Drawing.Size(88, 20)
        Me.txtPortaRete.Text = "5000"
        '
        'btnApri
        '
        Me.btnApri.Location = New System.Drawing.Point(8, 78)
        Me.btnApri.Name = "btnApri"
        Me.btnApri.Size = New System.Drawing.Size(110, 25)
        Me.btnApri.Text = "Apri seriale"
        '
        'btnApriRete
        '
        Me.btnApriRete.Location = New System.Drawing.Point(124, 78)
        Me.btnApriRete.Name = "btnApriRete"
        Me.btnApriRete.Size = New System.Drawing.Size(110, 25)
        Me.btnApriRete.Text = "Apri rete"
        '
        'btnChiudi
        '
        Me.btnChiudi.Location = New System.Drawing.Point(240, 78)
        Me.btnChiudi.Name = "btnChiudi"
        Me.btnChiudi.Size = New System.Drawing.Size(110, 25)
        Me.btnChiudi.Text = "Chiudi"
        '
        'grpFile
        '
        Me.grpFile.Controls.Add(Me.btnFileDati)
        Me.grpFile.Controls.Add(Me.btnFileFirmware)
        Me.grpFile.Location = New System.Drawing.Point(396, 8)
        Me.grpFile.Name = "grpFile"
        Me.grpFile.Size = New System.Drawing.Size(376, 112)
        Me.grpFile.Text = "File"
        '
        'btnFileDati
        '
        Me.btnFileDati.Location = New System.Drawing.Point(8, 19)
        Me.btnFileDati.Name = "btnFileDati"
        Me.btnFileDati.Size = New System.Drawing.Size(170, 25)
        Me.btnFileDati.Text = "File dati..."
        '
        'btnFileFirmware
        '
        Me.btnFileFirmware.Location = New System.Drawing.Point(184, 19)
        Me.btnFileFirmware.Name = "btnFileFirmware"
        Me.btnFileFirmware.Size = New System.Drawing.Size(170, 25)
        Me.btnFileFirmware.Text = "File firmware..."
        '
        'grpComandi
        '
        Me.grpComandi.Controls.Add(Me.btnAbilita)
        Me.grpComandi.Controls.Add(Me.btnDisabilita)
        Me.grpComandi.Controls.Add(Me.btnDiagnostica)
        Me.grpComandi.Controls.Add(Me.btnStato)
        Me.grpComandi.Controls.Add(Me.btnSalvaDati)
        Me.grpComandi.Controls.Add(Me.btnBootLoader)
        Me.grpComandi.Controls.Add(Me.btnLeggiRadio)
        Me.grpComandi.Controls.Add(Me.btnPersonalizza)
        Me.grpComandi.Controls.Add(Me.btnSostituisci)
        Me.grpComandi.Controls.Add(Me.cmbComandi)
        Me.grpComandi.Controls.Add(Me.btnComando)
        Me.grpComandi.Location = New System.Drawing.Point(8, 126)
        Me.grpComandi.Name = "grpComandi"
        Me.grpComandi.Size = New System.Drawing.Size(764, 84)
        Me.grpComandi.Text = "Comandi"
        '
        'btnAbilita
        '
        Me.btnAbilita.Location = New System.Drawing.Point(8, 19)
        Me.btnAbilita.Name = "btnAbilita"
        Me.btnAbilita.Size = New System.Drawing.Size(120, 25)
        Me.btnAbilita.Text = "Enable"
        '
        'btnDisabilita
        '
        Me.btnDisabilita.Location = New System.Drawing.Point(132, 19)
        Me.btnDisabilita.Name = "btnDisabilita"
        Me.btnDisabilita.Size = New System.Drawing.Size(120, 25)
        Me.btnDisabilita.Text = "Disable"
        '
        'btnDiagnostica
        '
        Me.btnDiagnostica.Location = New System.Drawing.Point(256, 19)
        Me.btnDiagnostica.Name = "btnDiagnostica"
        Me.btnDiagnostica.Size = New System.Drawing.Size(120, 25)
        Me.btnDiagnostica.Text = "Diagnostica"
        '
        'btnStato
        '
        Me.btnStato.Location = New System.Drawing.Point(380, 19)
        Me.btnStato.Name = "btnStato"
        Me.btnStato.Size = New System.Drawing.Size(120, 25)
        Me.btnStato.Text = "RemoteStatus"
        '
        'btnSalvaDati
        '
        Me.btnSalvaDati.Location = New System.Drawing.Point(504, 19)
        Me.btnSalvaDati.Name = "btnSalvaDati"
        Me.btnSalvaDati.Size = New System.Drawing.Size(120, 25)
        Me.btnSalvaDati.Text = "RefreshData"
        '
        'btnBootLoader
        '
        Me.btnBootLoader.Location = New System.Drawing.Point(628, 19)
        Me.btnBootLoader.Name = "btnBootLoader"
        Me.btnBootLoader.Size = New System.Drawing.Size(120, 25)
        Me.btnBootLoader.Text = "BootLoader"
        '
        'btnLeggiRadio
        '
        Me.btnLeggiRadio.Location = New System.Drawing.Point(8, 50)
        Me.btnLeggiRadio.Name = "btnLeggiRadio"
        Me.btnLeggiRadio.Size = New System.Drawing.Size(120, 25)
        Me.btnLeggiRadio.Text = "ReadRadioData"
        '
        'btnPersonalizza
        '
        Me.btnPersonalizza.Location = New System.Drawing.Point(132, 50)
        Me.btnPersonalizza.Name = "btnPersonalizza"
        Me.btnPersonalizza.Size = New System.Drawing.Size(120, 25)
        Me.btnPersonalizza.Text = "Personalizza RC"
        '
        'btnSostituisci
        '
        Me.btnSostituisci.Location = New System.Drawing.Point(256, 50)
        Me.btnSostituisci.Name = "btnSostituisci"
        Me.btnSostituisci.Size = New System.Drawing.Size(120, 25)
        Me.btnSostituisci.Text = "Sostituisci RC"
        '
        'cmbComandi
        '
        Me.cmbComandi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbComandi.Items.AddRange(New Object() {"PMS_REMOTE_OPEN", "PMS_REMOTE_CLOSE", "PMS_REMOTE_STOP", "PMS_REMOTE_REVERSE", "PMS_REMOTE_PP", "PMS_REMOTE_PEDONAL", "PMS_REMOTE_START", "PMS_REMOTE_SETUP", "PMS_REMOTE_RESET"})
        Me.cmbComandi.Location = New System.Drawing.Point(380, 52)
        Me.cmbComandi.Name = "cmbComandi"
        Me.cmbComandi.Size = New System.Drawing.Size(244, 21)
        '
        'btnComando
        '
        Me.btnComando.Location = New System.Drawing.Point(628, 50)
        Me.btnComando.Name = "btnComando"
        Me.btnComando.Size = New System.Drawing.Size(120, 25)
        Me.btnComando.Text = "RemoteCommand"
        '
        'grpMemoria
        '
        Me.grpMemoria.Controls.Add(Me.lblArea)
        Me.grpMemoria.Controls.Add(Me.cmbArea)
        Me.grpMemoria.Controls.Add(Me.lblIndirizzo)
        Me.grpMemoria.Controls.Add(Me.txtIndirizzo)
        Me.grpMemoria.Controls.Add(Me.lblNumero)
        Me.grpMemoria.Controls.Add(Me.txtNumero)
        Me.grpMemoria.Controls.Add(Me.btnGetEEprom)
        Me.grpMemoria.Controls.Add(Me.cmbModoEEprom)
        Me.grpMemoria.Controls.Add(Me.btnSetEEprom)
        Me.grpMemoria.Controls.Add(Me.lblDati)
        Me.grpMemoria.Controls.Add(Me.txtDati)
        Me.grpMemoria.Controls.Add(Me.btnLeggi)
        Me.grpMemoria.Controls.Add(Me.btnScrivi)
        Me.grpMemoria.Location = New System.Drawing.Point(8, 216)
        Me.grpMemoria.Name = "grpMemoria"
        Me.grpMemoria.Size = New System.Drawing.Size(764, 84)
        Me.grpMemoria.Text = "Memoria"
        '
        'lblArea
        '
        Me.lblArea.AutoSize = True
        Me.lblArea.Location = New System.Drawing.Point(8, 22)
        Me.lblArea.Name = "lblArea"
        Me.lblArea.Text = "Area"
        '
        'cmbArea
        '
        Me.cmbArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbArea.Items.AddRange(New Object() {"Parametro", "RAM", "Flash", "EEPROM", "EEPROM estesa"})
        Me.cmbArea.Location = New System.Drawing.Point(80, 19)
        Me.cmbArea.Name = "cmbArea"
        Me.cmbArea.Size = New System.Drawing.Size(120, 21)
        '
        'lblIndirizzo
        '
        Me.lblIndirizzo.AutoSize = True
        Me.lblIndirizzo.Location = New System.Drawing.Point(206, 22)
        Me.lblIndirizzo.Name = "lblIndirizzo"
        Me.lblIndirizzo.Text = "Indirizzo (hex)"
        '
        'txtIndirizzo
        '
        Me.txtIndirizzo.Location = New System.Drawing.Point(290, 19)
        Me.txtIndirizzo.Name = "txtIndirizzo"
        Me.txtIndirizzo.Size = New System.Drawing.Size(70, 20)
        Me.txtIndirizzo.Text = "0"
        '
        'lblNumero
        '
        Me.lblNumero.AutoSize = True
        Me.lblNumero.Location = New System.Drawing.Point(366, 22)
        Me.lblNumero.Name = "lblNumero"
        Me.lblNumero.Text = "Numero"
        '
        'txtNumero
        '
        Me.txtNumero.Location = New System.Drawing.Point(420, 19)
        Me.txtNumero.Name = "txtNumero"
        Me.txtNumero.Size = New System.Drawing.Size(40, 20)
        Me.txtNumero.Text = "8"
        '
        'btnGetEEprom
        '
        Me.btnGetEEprom.Location = New System.Drawing.Point(470, 18)
        Me.btnGetEEprom.Name = "btnGetEEprom"
        Me.btnGetEEprom.Size = New System.Drawing.Size(80, 25)
        Me.btnGetEEprom.Text = "GetEEprom"
        '
        'cmbModoEEprom
        '
        Me.cmbModoEEprom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbModoEEprom.Items.AddRange(New Object() {"&H40 Default", "&H41 Extended"})
        Me.cmbModoEEprom.Location = New System.Drawing.Point(556, 19)
        Me.cmbModoEEprom.Name = "cmbModoEEprom"
        Me.cmbModoEEprom.Size = New System.Drawing.Size(110, 21)
        '
        'btnSetEEprom
        '
        Me.btnSetEEprom.Location = New System.Drawing.Point(672, 18)
        Me.btnSetEEprom.Name = "btnSetEEprom"
        Me.btnSetEEprom.Size = New System.Drawing.Size(84, 25)
        Me.btnSetEEprom.Text = "SetEEprom"
        '
        'lblDati
        '
        Me.lblDati.AutoSize = True
        Me.lblDati.Location = New System.Drawing.Point(8, 53)
        Me.lblDati.Name = "lblDati"
        Me.lblDati.Text = "Dati (hex)"
        '
        'txtDati
        '
        Me.txtDati.Location = New System.Drawing.Point(80, 50)
        Me.txtDati.Name = "txtDati"
        Me.txtDati.Size = New System.Drawing.Size(380, 20)
        '
        'btnLeggi
        '
        Me.btnLeggi.Location = New System.Drawing.Point(470, 49)
        Me.btnLeggi.Name = "btnLeggi"
        Me.btnLeggi.Size = New System.Drawing.Size(80, 25)
        Me.btnLeggi.Text = "Leggi"
        '
        'btnScrivi
        '
        Me.btnScrivi.Location = New System.Drawing.Point(556, 49)
        Me.btnScrivi.Name = "btnScrivi"
        Me.btnScrivi.Size = New System.Drawing.Size(80, 25)
        Me.btnScrivi.Text = "Scrivi"
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(8, 306)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(764, 226)
        '
        'tmrRete
        '
        Me.tmrRete.Interval = 200
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(780, 540)
        Me.Controls.Add(Me.grpConnessione)
        Me.Controls.Add(Me.grpFile)
        Me.Controls.Add(Me.grpComandi)
        Me.Controls.Add(Me.grpMemoria)
        Me.Controls.Add(Me.txtLog)
        Me.Name = "frmMain"
        Me.Text = "GalreNia"
        Me.grpConnessione.ResumeLayout(False)
        Me.grpConnessione.PerformLayout()
        Me.grpFile.ResumeLayout(False)
        Me.grpFile.PerformLayout()
        Me.grpComandi.ResumeLayout(False)
        Me.grpComandi.PerformLayout()
        Me.grpMemoria.ResumeLayout(False)
        Me.grpMemoria.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpConnessione As System.Windows.Forms.GroupBox
    Friend WithEvents lblSeriale As System.Windows.Forms.Label
    Friend WithEvents cmbPorte As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaud As System.Windows.Forms.Label
    Friend WithEvents txtBaud As System.Windows.Forms.TextBox
    Friend WithEvents lblIP As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents lblPortaRete As System.Windows.Forms.Label
    Friend WithEvents txtPortaRete As System.Windows.Forms.TextBox
    Friend WithEvents btnApri As System.Windows.Forms.Button
    Friend WithEvents btnApriRete As System.Windows.Forms.Button
    Friend WithEvents btnChiudi As System.Windows.Forms.Button
    Friend WithEvents grpFile As System.Windows.Forms.GroupBox
    Friend WithEvents btnFileDati As System.Windows.Forms.Button
    Friend WithEvents btnFileFirmware As System.Windows.Forms.Button
    Friend WithEvents grpComandi As System.Windows.Forms.GroupBox
    Friend WithEvents btnAbilita As System.Windows.Forms.Button
    Friend WithEvents btnDisabilita As System.Windows.Forms.Button
    Friend WithEvents btnDiagnostica As System.Windows.Forms.Button
    Friend WithEvents btnStato As System.Windows.Forms.Button
    Friend WithEvents btnSalvaDati As System.Windows.Forms.Button
    Friend WithEvents btnBootLoader As System.Windows.Forms.Button
    Friend WithEvents btnLeggiRadio As System.Windows.Forms.Button
    Friend WithEvents btnPersonalizza As System.Windows.Forms.Button
    Friend WithEvents btnSostituisci As System.Windows.Forms.Button
    Friend WithEvents cmbComandi As System.Windows.Forms.ComboBox
    Friend WithEvents btnComando As System.Windows.Forms.Button
    Friend WithEvents grpMemoria As System.Windows.Forms.GroupBox
    Friend WithEvents lblArea As System.Windows.Forms.Label
    Friend WithEvents cmbArea As System.Windows.Forms.ComboBox
    Friend WithEvents lblIndirizzo As System.Windows.Forms.Label
    Friend WithEvents txtIndirizzo As System.Windows.Forms.TextBox
    Friend WithEvents lblNumero As System.Windows.Forms.Label
    Friend WithEvents txtNumero As System.Windows.Forms.TextBox
    Friend WithEvents btnGetEEprom As System.Windows.Forms.Button
    Friend WithEvents cmbModoEEprom As System.Windows.Forms.ComboBox
    Friend WithEvents btnSetEEprom As System.Windows.Forms.Button
    Friend WithEvents lblDati As System.Windows.Forms.Label
    Friend WithEvents txtDati As System.Windows.Forms.TextBox
    Friend WithEvents btnLeggi As System.Windows.Forms.Button
    Friend WithEvents btnScrivi As System.Windows.Forms.Button
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents tmrRete As System.Windows.Forms.Timer
    Friend WithEvents dlgApri As System.Windows.Forms.OpenFileDialog
End Class
