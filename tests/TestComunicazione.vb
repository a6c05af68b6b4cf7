' Job 3 e 5-16: i comandi di cls_TAUCOMM verso lo stand-in della scheda, in rete.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above runs these tests one at a time. They share the static
''' cls_TAUCOMM.iLastError, which Errori_ValoriRifiutati resets and checks.
''' </summary>
Public Class TestComunicazione

    Private Const OK As Int32 = cls_TAUCOMM.OK
    Private Const NOTOK As Int32 = cls_TAUCOMM.NOTOK

    <Fact>
    Public Sub PorteSeriali()
        ' The library must return the same names, in the same order, as SerialPort.GetPortNames.
        Assert.Equal(IO.Ports.SerialPort.GetPortNames(), New cls_TAUCOMM().GetSerialPorts())
    End Sub

    <Fact>
    Public Sub Rete_ParametriEChiusura()
        ' job 5 e 7: un parametro scritto e riletto in rete, poi Close invia "+++"
        Dim lLetto As Int64
        Dim collegamento As New cls_Collegamento
        ' 16 is the highest index the stub holds (iParametri(16) gives 0..16);
        ' Errori_ValoriRifiutati checks that 17 is refused.
        Assert.Equal(OK, collegamento.Comm.WriteParameter(16, &HBEEF))
        Assert.Equal(OK, collegamento.Comm.ReadParameter(16, lLetto))
        Assert.Equal(&HBEEFL, lLetto)

        collegamento.Comm.Close()
        ' Bytes reach lRicevuti asynchronously, so the test polls for up to 5 seconds. It reads
        ' under the list's lock, because another thread appends to it.
        Dim dtLimite As Date = Now.AddSeconds(5)
        Dim sFine As String = ""
        Do Until sFine.EndsWith("+++" & vbCrLf) OrElse Now > dtLimite
            Thread.Sleep(20)
            SyncLock collegamento.lRicevuti
                sFine = Text.Encoding.ASCII.GetString(collegamento.lRicevuti.ToArray())
            End SyncLock
        Loop
        Assert.EndsWith("+++" & vbCrLf, sFine)
        collegamento.Dispose()
    End Sub

    <Fact>
    Public Sub AbilitaDisabilita()
        Using collegamento As New cls_Collegamento
            Assert.Equal(OK, collegamento.Comm.Enable())
            Assert.Equal(OK, collegamento.Comm.Disable())
        End Using
    End Sub

    <Fact>
    Public Sub Ram()
        Dim byLetto As Byte
        Using collegamento As New cls_Collegamento
            Assert.Equal(OK, collegamento.Comm.WriteRam(&H1234, &HAB))
            Assert.Equal(OK, collegamento.Comm.ReadRam(&H1234, byLetto))
            Assert.Equal(&HAB, byLetto)
        End Using
    End Sub

    <Fact>
    Public Sub Flash()
        ' &HFF checks that the top value survives the two-digit, &H20-offset encoding.
        Dim byScritti As Byte() = {1, 2, 3, 4, 5, 6, 7, &HFF}
        Dim byLetti(7) As Byte
        Using collegamento As New cls_Collegamento
            ' The stub's flash array is 8 bytes longer than 65536, so an 8-byte block at any
            ' 4-digit address fits.
            Assert.Equal(OK, collegamento.Comm.WriteFlash(&HA0F0, byScritti))
            Assert.Equal(OK, collegamento.Comm.ReadFlash(&HA0F0, byLetti))
            Assert.Equal(byScritti, byLetti)
        End Using
    End Sub

    <Fact>
    Public Sub EEprom()
        Dim byScritti As Byte() = {&H10, &H20, &H30, &H40, &H50, &H60, &H70, &H80}
        Dim byLetti(7) As Byte
        Using collegamento As New cls_Collegamento
            ' The stub only stores the mode byte; its flash and EEPROM reads and writes do not
            ' depend on it.
            Assert.Equal(OK, collegamento.Comm.SetEEprom(&H41))
            Assert.Equal(OK, collegamento.Comm.GetEEprom())
            Assert.Equal(OK, collegamento.Comm.WriteEEprom(&H200, byScritti))
            Assert.Equal(OK, collegamento.Comm.ReadEEprom(&H200, byLetti))
            Assert.Equal(byScritti, byLetti)
        End Using
    End Sub

    <Fact>
    Public Sub EEpromEstesa()
        ' 223 byte, quanti ne permette il comando
        Dim byScritti As Byte() = Enumerable.Range(1, 223).Select(Function(i) CByte(i)).ToArray()
        ' The stub sends the count as one character offset by &H20, so the largest count is 255 -
        ' 32 = 223.
        Dim byLetti(222) As Byte
        Using collegamento As New cls_Collegamento
            ' &H12345 needs more than 4 hex digits; the stub reads extended addresses as 6 digits.
            Assert.Equal(OK, collegamento.Comm.WriteExtEEprom(&H12345, byScritti, 223))
            Assert.Equal(OK, collegamento.Comm.ReadExtEEprom(&H12345, byLetti, 223))
            Assert.Equal(byScritti, byLetti)
        End Using
    End Sub

    <Fact>
    Public Sub ComandoRemoto()
        Dim byStato As Byte
        Using collegamento As New cls_Collegamento
            Assert.Equal(OK, collegamento.Comm.RemoteCommand(cls_TAUCOMM.PMS_REMOTE_PEDONAL))
            Assert.Equal(OK, collegamento.Comm.RemoteStatus(byStato))
            ' PEDONAL moves the stub to state 6, its STATO_APERTA_PEDONALE.
            Assert.Equal(cls_TAUCOMM.eStatoAutomazione.STATO_APERTA_PEDONALE, CType(byStato, cls_TAUCOMM.eStatoAutomazione))
        End Using
    End Sub

    <Fact>
    Public Sub Radiocomandi()
        Using collegamento As New cls_Collegamento
            Assert.Equal(OK, collegamento.Comm.PersonalizeRadioControl())
            Assert.Equal(OK, collegamento.Comm.SubstituteRadioControl())
            Assert.Equal(OK, collegamento.Comm.ReadRadioData())
            ' The stub sends the serial as two 4-digit words, low first. 74565 = &H12345 goes out
            ' as &H2345, then &H1, and must come back whole. The expected values depend on the
            ' arguments the stub is started with.
            Assert.Equal(74565, collegamento.Comm.iSeriale)
            Assert.Equal(4321, collegamento.Comm.iPin1)
            Assert.Equal(4660, collegamento.Comm.iPin2)
            Assert.Equal(300, collegamento.Comm.iContatore)
            ' Key and type come from one stub word: key 5 with a non-zero type gives &H105, read
            ' as byTasto 5 and bTipo True.
            Assert.Equal(5, collegamento.Comm.byTasto)
            Assert.True(collegamento.Comm.bTipo)
            Assert.Equal(9, collegamento.Comm.iDipswitch)
        End Using
    End Sub

    <Fact>
    Public Sub Diagnostica()
        Using collegamento As New cls_Collegamento
            ' From the stub's unknown state, OPEN and CLOSE each change the state to open or
            ' closed, and each counts once, so uiManovre is 2.
            Assert.Equal(OK, collegamento.Comm.RemoteCommand(cls_TAUCOMM.PMS_REMOTE_OPEN))
            Assert.Equal(OK, collegamento.Comm.RemoteCommand(cls_TAUCOMM.PMS_REMOTE_CLOSE))
            Assert.Equal(OK, collegamento.Comm.Diagnostica())
            Assert.Equal(24, collegamento.Comm.byAlimentazione)
            Assert.Equal(1, collegamento.Comm.byAllarme)
            Assert.Equal(2, collegamento.Comm.byAllarme1)
            Assert.Equal(3, collegamento.Comm.byAllarme2)
            Assert.Equal(CByte(cls_TAUCOMM.eStatoAutomazione.STATO_CHIUSA), collegamento.Comm.byStatoAutomazione)
            Assert.Equal(2, collegamento.Comm.uiManovre)
        End Using
    End Sub

    <Fact>
    Public Sub SalvataggioDati()
        Using collegamento As New cls_Collegamento
            ' The stub answers a bare ACK to this command and to the bootloader command, with no
            ' change of state.
            Assert.Equal(OK, collegamento.Comm.RefreshData())
        End Using
    End Sub

    <Fact>
    Public Sub BootLoader()
        Using collegamento As New cls_Collegamento
            Assert.Equal(OK, collegamento.Comm.EnableBootLoader())
        End Using
    End Sub

    <Fact>
    Public Sub Errori_ValoriRifiutati()
        ' indice di parametro fuori da 0..16, lettura estesa di più di 223 byte, porta inesistente
        Dim comm As New cls_TAUCOMM
        Dim lLetto As Int64
        ' The array has 224 elements, so the request is refused for the count alone.
        Dim byLetti(223) As Byte
        ' This comm was never opened, so both parameter errors arise before anything is sent.
        Assert.Equal(NOTOK, comm.WriteParameter(17, 1))
        Assert.Equal(cls_Collegamento.ERROR_WRONG_PARAMETER, cls_TAUCOMM.iLastError)
        ' The reset makes the next check prove that ReadParameter sets the error itself.
        cls_TAUCOMM.iLastError = 0
        Assert.Equal(NOTOK, comm.ReadParameter(-1, lLetto))
        Assert.Equal(cls_Collegamento.ERROR_WRONG_PARAMETER, cls_TAUCOMM.iLastError)
        Assert.Equal(NOTOK, comm.ReadExtEEprom(0, byLetti, 224))
        ' A failed Open returns 0 rather than 255, the value frmMain treats as success.
        Assert.Equal(0, CInt(comm.Open(99, 9600)))
        Assert.Equal(cls_Collegamento.ERROR_OPEN_PORT, cls_TAUCOMM.iLastError)
    End Sub

End Class
