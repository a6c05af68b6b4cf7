' Job 4 e gli errori di comunicazione: la porta seriale, su una coppia di pseudo-terminali di
' socat, con la scheda che risponde sull'altro capo. Mono apre un pseudo-terminale solo con
' LD_PRELOAD=stubs/ptyshim.so, che run-tests.sh imposta.
Public Class TestSeriale

    ' socat, che tiene la coppia di pseudo-terminali della prova in corso
    Private socat As Process

    ' apre la coppia di pseudo-terminali, fa rispondere fRisposta sul capo della scheda e passa a
    ' prova il capo del programma
    Private Sub ConScheda(fRisposta As Func(Of Byte, Byte()), prova As Action(Of String))
        Dim sCartella As String = Path.Combine(Path.GetTempPath(), "galrenia_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCartella)
        Dim sProgramma As String = Path.Combine(sCartella, "programma")
        Dim sScheda As String = Path.Combine(sCartella, "scheda")
        socat = Process.Start("socat", "PTY,raw,echo=0,link=" & sProgramma & " PTY,raw,echo=0,link=" & sScheda)
        Using socat
            Try
                Dim dtLimite As Date = Now.AddSeconds(5)
                Do Until (File.Exists(sProgramma) AndAlso File.Exists(sScheda)) OrElse Now > dtLimite
                    Thread.Sleep(20)
                Loop
                Using porta As New IO.Ports.SerialPort(sScheda, 9600)
                    porta.Open()
                    Dim thrScheda As Thread = cls_Collegamento.AvviaScheda(porta.BaseStream, fRisposta)
                    Try
                        prova(sProgramma)
                    Finally
                        ' la porta della scheda si chiude dopo il suo thread: Mono ne dà il numero (fd)
                        ' al file aperto dopo, e una lettura rimasta in attesa leggerebbe quello
                        ChiudiSocat()
                        Assert.True(thrScheda.Join(5000))
                    End Try
                End Using
            Finally
                ChiudiSocat()
            End Try
        End Using
    End Sub

    Private Sub ChiudiSocat()
        If Not socat.HasExited Then socat.Kill()
        socat.WaitForExit()
    End Sub

    <Fact>
    Public Sub Seriale_AperturaComandiChiusura()
        Dim byLetto As Byte
        ConScheda(AddressOf New cls_Scheda({}).Ricevi,
                  Sub(sPorta)
                      Dim comm As New cls_TAUCOMM
                      Assert.Equal(255, CInt(comm.Open(sPorta, 9600)))
                      Assert.Equal(cls_TAUCOMM.OK, comm.WriteRam(&H10, &H5A))
                      Assert.Equal(cls_TAUCOMM.OK, comm.ReadRam(&H10, byLetto))
                      Assert.Equal(&H5A, byLetto)
                      Assert.Equal(255, CInt(comm.Close()))
                      Assert.Equal(cls_TAUCOMM.NOTOK, comm.Enable())
                  End Sub)
    End Sub

    <Fact>
    Public Sub Errori_NakETimeout()
        ' una scheda che risponde NAK a ogni quadro, poi una che non risponde
        ProvaErrore(Function(byDato) If(byDato = 3, New Byte() {&H15}, Nothing), cls_Collegamento.ERROR_NAK_RECEIVED)
        ProvaErrore(Function(byDato) Nothing, cls_Collegamento.ERROR_TIMEOUT)
    End Sub

    <Fact>
    Public Sub Errori_PortaChiusaDuranteLaLettura()
        ' la porta che sparisce (socat chiuso) mentre il programma attende la risposta: la lettura
        ' finisce con un errore
        Dim byStato As Byte
        ConScheda(Function(byDato) Nothing,
                  Sub(sPorta)
                      Dim comm As New cls_TAUCOMM
                      Assert.Equal(255, CInt(comm.Open(sPorta, 9600)))
                      Dim lettura As Tasks.Task(Of Int32) = Tasks.Task.Run(Function() comm.RemoteStatus(byStato))
                      Thread.Sleep(50)
                      ChiudiSocat()
                      Assert.True(lettura.Wait(5000))
                      Assert.Equal(cls_TAUCOMM.NOTOK, lettura.Result)
                  End Sub)
    End Sub

    Private Sub ProvaErrore(fRisposta As Func(Of Byte, Byte()), iAtteso As Int32)
        Dim byStato As Byte
        ConScheda(fRisposta,
                  Sub(sPorta)
                      Dim comm As New cls_TAUCOMM
                      Assert.Equal(255, CInt(comm.Open(sPorta, 9600)))
                      Assert.Equal(cls_TAUCOMM.NOTOK, comm.Enable())
                      Assert.Equal(iAtteso, cls_TAUCOMM.iLastError)
                      Assert.Equal(cls_TAUCOMM.NOTOK, comm.RemoteStatus(byStato))
                      Assert.Equal(iAtteso, cls_TAUCOMM.iLastError)
                      comm.Close()
                  End Sub)
    End Sub

End Class
