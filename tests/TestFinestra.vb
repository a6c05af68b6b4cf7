' La finestra principale come la usa una persona: OpenNet verso lo stand-in della scheda,
' Diagnostica, poi i dati del radiocomando pronti (Data_RC_Ready, job 17) letti da sé.
Public Class TestFinestra

    Private Sub Attendi(frm As frmMain, sTesto As String)
        Dim dtLimite As Date = Now.AddSeconds(5)
        Do Until frm.txtLog.Text.Contains(sTesto) OrElse Now > dtLimite
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.Contains(sTesto, frm.txtLog.Text)
    End Sub

    <Fact>
    Public Sub Finestra_ReteDiagnosticaRadiocomando()
        Dim frm As New frmMain
        frm.Show()
        frm.txtIP.Text = "127.0.0.1"
        frm.txtPortaRete.Text = "47290"
        frm.btnApriRete.PerformClick()
        Using peer As New TcpClient("127.0.0.1", 47290)
            cls_Collegamento.AvviaScheda(peer.GetStream(), AddressOf New cls_Scheda({"alimentazione=24", "seriale=77"}).Ricevi)
            Attendi(frm, "Scheda collegata")

            frm.btnDiagnostica.PerformClick()
            Assert.Contains("Alimentazione 24, allarme 0, allarme1 0, allarme2 0, stato STATO_SCONOSCIUTO, manovre 0", frm.txtLog.Text)

            ' la scheda segnala i dati del radiocomando come fa DataReceived, da un altro thread
            Dim evento = CType(GetType(cls_TAUCOMM).GetField("Data_RC_ReadyEvent", Reflection.BindingFlags.NonPublic Or
                                                              Reflection.BindingFlags.Static).GetValue(Nothing), EventHandler)
            Assert.NotNull(evento)
            ThreadPool.QueueUserWorkItem(Sub(stato) evento(Nothing, EventArgs.Empty))
            Attendi(frm, "Dati del radiocomando pronti")
            Attendi(frm, "Seriale 77")

            frm.btnChiudi.PerformClick()
            Assert.Contains("Close: OK", frm.txtLog.Text)
        End Using
        frm.Close()
    End Sub

End Class
