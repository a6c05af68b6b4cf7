' Un cls_TAUCOMM collegato in rete, come fa il programma (OpenNet), a una scheda che risponde
' da un thread del test: lo stand-in di stubs/ o un'altra risposta data dal test.
Friend Class cls_Collegamento
    Implements IDisposable

    Public Const ERROR_WRONG_PARAMETER As Int32 = 2
    Public Const ERROR_TIMEOUT As Int32 = 3
    Public Const ERROR_NAK_RECEIVED As Int32 = 4
    Public Const ERROR_OPEN_PORT As Int32 = 7

    Private Shared iPortaSuccessiva As Int32 = 47310

    Public Comm As New cls_TAUCOMM
    Public Scheda As New cls_Scheda({"seriale=74565", "pin1=4321", "pin2=4660", "contatore=300", "tasto=5", "tipo=1",
                                     "dipswitch=9", "alimentazione=24", "allarme=1", "allarme1=2", "allarme2=3"})
    ' quel che il programma ha inviato alla scheda
    Public lRicevuti As New List(Of Byte)
    Private Peer As TcpClient

    Public Sub New(Optional fRisposta As Func(Of Byte, Byte()) = Nothing)
        If fRisposta Is Nothing Then fRisposta = AddressOf Scheda.Ricevi
        Dim iPorta As Int32 = Interlocked.Increment(iPortaSuccessiva)
        ' OpenNet ascolta sull'indirizzo che riceve, non su quello salvato
        Global.GalreNia.My.Settings.LastIPAddress = ""
        Assert.Equal(255, CInt(Comm.OpenNet("127.0.0.1", iPorta)))
        Peer = New TcpClient("127.0.0.1", iPorta)
        AvviaScheda(Peer.GetStream(), Function(byDato)
                                          SyncLock lRicevuti
                                              lRicevuti.Add(byDato)
                                          End SyncLock
                                          Return fRisposta(byDato)
                                      End Function)
        Dim dtLimite As Date = Now.AddSeconds(5)
        Do Until Comm.bConnect2Net OrElse Now > dtLimite
            Thread.Sleep(20)
        Loop
        Assert.True(Comm.bConnect2Net)
    End Sub

    ' la scheda risponde sul flusso in un thread a parte, finché il flusso resta aperto
    Public Shared Function AvviaScheda(flusso As Stream, fRisposta As Func(Of Byte, Byte())) As Thread
        Dim thrScheda As New Thread(Sub()
                                        Try
                                            Programma.Servi(flusso, flusso, fRisposta)
                                        Catch ex As Exception
                                        End Try
                                    End Sub) With {.IsBackground = True}
        thrScheda.Start()
        Return thrScheda
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Comm.Close()
        Peer.Close()
    End Sub
End Class
