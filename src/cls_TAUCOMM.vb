Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.IO.Ports
Imports System.Timers


Public Class cls_TAUCOMM


    Public Const OK As Int32 = 1
    Public Const NOTOK As Int32 = -2

    Private Const STX As Int32 = &H2S
    Private Const ETX As Int32 = &H3S
    Private Const ACK As Int32 = &H6S
    Private Const NAK As Int32 = &H15S
    Private Const BELL As Int32 = &H7S
    Private Const OFFSET_DATI As Int32 = 32
    ' comando abilitazione relativo al seriale corrente
    Private Const CMD_ENABLE As Int32 = &H40S
    ' comando disabilitazione coppia seriale inviato
    Private Const CMD_DISABLE As Int32 = &H44S
    ' comando lettura parametro dalla ram
    Private Const CMD_READ_PARAMETER As Int32 = &H50S
    ' comando scrittura parametro nella ram
    Private Const CMD_WRITE_PARAMETER As Int32 = &H54S
    'Comando personalizzazione radiocomando
    Private Const CMD_PERSONALIZE_RP As Int32 = &H60S
    'Comando sostituzione radiocomando
    Private Const CMD_SUBSTITUTE_RP As Int32 = &H64S
    'Comando leggi dati attuali su radiocomando
    Private Const CMD_READ_RADIOCONTROL As Int32 = &H70S
    ' comando lettura dati da Flash
    Private Const CMD_READ_FLASH As Int32 = &H61S
    ' comando scrittura dati su Flash
    Private Const CMD_WRITE_FLASH As Int32 = &H63S
    ' comando lettura da RAM
    Private Const CMD_READ_RAM As Int32 = &H71S
    ' comando scrittura in RAM
    Private Const CMD_WRITE_RAM As Int32 = &H73S
    ' comando richiede i settaggi e la mappa di utilizzo dei canali eeprom
    Private Const CMD_GET_EEPROM As Int32 = &H80S
    ' comando setta le impostazioni della eeprom
    Private Const CMD_SET_EEPROM As Int32 = &H82S
    ' comando lettura da eeprom
    Private Const CMD_READ_EEPROM As Int32 = &H81S
    ' comando scrittura su eeprom
    Private Const CMD_WRITE_EEPROM As Int32 = &H83S
    ' comando lettura estensione eeprom 2720 celle
    Private Const CMD_READ_EXT_EEPROM As Int32 = &H84S
    ' comando scrittura estensione eeprom 
    Private Const CMD_WRITE_EXT_EEPROM As Int32 = &H85S


    ' comando singolo 
    Private Const CMD_REMOTE_COMMAND As Int32 = &H10S
    ' comando richiesta di status
    Private Const CMD_REMOTE_STATUS As Int32 = &H11S
    ' comando richiedi lo stato della combinazione corrente
    Private Const CMD_DIAGNOSTIC As Int32 = &H13S
    ' comando richiesta di scrittura parametri su memoria non volatile
    Private Const CMD_REFRESH_DATA As Int32 = &H14S
    'Comando entra in modalita bootloader
    Private Const CMD_ENABLE_BOOTLOADER As Int32 = &H77S

    ' errori
    Private Const MAX_PARAMETERS As Int32 = 16
    Private Const TIMEOUT_SCRITTURA As Int32 = 100
    Private Const TIMEOUT_LETTURA As Int32 = 100
    Private Const TIMEOUT_SCRITTURA_EEPROM As Int32 = 300
    Private Const TIMEOUT_15_SECONDI As Int32 = 15000
    Private Const TIMEOUT_300_SECONDI As Int32 = 300000
    Private Const MAX_TENTATIVI As Int32 = 5
    ' buffer di ricezione: basta per la risposta più lunga, ReadExtEEprom di 223 byte
    ' (STX, 6 cifre di indirizzo, 2 cifre per byte, ETX, CRC: 455 byte)
    Private Const DIM_BUFFER_RICEZIONE As Int32 = 455
    Private Const ERROR_WRONG_PARAMETER As Int32 = 2
    Private Const ERROR_TIMEOUT As Int32 = 3
    Private Const ERROR_NAK_RECEIVED As Int32 = 4
    Private Const ERROR_WRONG_CRC As Int32 = 5
    Private Const ERROR_BUFF_OVERFLOW As Int32 = 6
    Private Const ERROR_OPEN_PORT As Int32 = 7
    Private Const ERROR_CLOSE_PORT As Int32 = 8
    Private Const ERROR_WRITE_METODE As Int32 = 9
    Private Const ERROR_READ_METODE As Int32 = 10
    Private Const ERROR_READ_UNKNOW As Int32 = 11
    Private Const ERROR_IP_ADDRESS As Int32 = 12
    Private Const ERROR_NO_NET As Int32 = 13

    'Valori per MODELLO STATO AUTOMAZIONE
    Public Enum eStatoAutomazione
        STATO_SCONOSCIUTO = 0
        STATO_APERTA = 1
        STATO_CHIUSA = 2
        STATO_STA_APRENDO = 3
        STATO_STA_CHIUDENDO = 4
        STATO_IN_PAUSA = 5
        STATO_APERTA_PEDONALE = 6
        STATO_IN_ATTESA = 7
    End Enum


    ' dati relativi alla combinazione seriale per Radio Mobile
    Private _iSeriale As Int32
    Private _iPin1 As Int32
    Private _iPin2 As Int32
    Private _iContatore As Int32
    Private _iDipswitch As Int32

    ' variabili diagnostiche
    Private _bTipo As Boolean
    Private _byTasto As Byte
    Private _byAlimentazione As Byte
    Private _byAllarme As Byte
    Private _byAllarme1 As Byte
    Private _byAllarme2 As Byte
    Private _byStatoAutomazione As Byte
    Private _uiManovre As UInt16


    ' costanti comnandi remoti
    Public Const PMS_REMOTE_OPEN As Int32 = &H20S
    Public Const PMS_REMOTE_CLOSE As Int32 = &H21S
    Public Const PMS_REMOTE_STOP As Int32 = &H22S
    Public Const PMS_REMOTE_REVERSE As Int32 = &H23S
    Public Const PMS_REMOTE_PP As Int32 = &H24S
    Public Const PMS_REMOTE_PEDONAL As Int32 = &H25S
    Public Const PMS_REMOTE_START As Int32 = &H26S
    Public Const PMS_REMOTE_SETUP As Int32 = &H27S
    Public Const PMS_REMOTE_RESET As Int32 = &H28S

    ' struttura trasmissione
    Private Structure FRAME
        ' buffer dati
        Dim Buffer() As Byte
        ' lunghezza dati
        Dim iLunghezza As Int32
    End Structure

    ' strutture globali di trasmissione
    Private Messaggio As FRAME

    Private Shared _iLastError As Int32

    Private Shared ComPort As SerialPort
    Private Listener As TcpListener
    Private Client As TcpClient
    Private NetStream As NetworkStream

    'Property relative al COM PORT
    Public Property iSeriale() As Int32
        Get
            Return _iSeriale
        End Get
        Set(ByVal value As Int32)
            _iSeriale = value
        End Set
    End Property
    Public Property iPin1() As Int32
        Get
            Return _iPin1
        End Get
        Set(ByVal value As Int32)
            _iPin1 = value
        End Set
    End Property
    Public Property iPin2() As Int32
        Get
            Return _iPin2
        End Get
        Set(ByVal value As Int32)
            _iPin2 = value
        End Set
    End Property
    Public Property iContatore() As Int32
        Get
            Return _iContatore
        End Get
        Set(ByVal value As Int32)
            _iContatore = value
        End Set
    End Property
    Public Property iDipswitch() As Int32
        Get
            Return _iDipswitch
        End Get
        Set(ByVal value As Int32)
            _iDipswitch = value
        End Set
    End Property
    Public Property bTipo() As Boolean
        Get
            Return _bTipo
        End Get
        Set(ByVal value As Boolean)
            _bTipo = value
        End Set
    End Property
    Public Property byTasto() As Byte
        Get
            Return _byTasto
        End Get
        Set(ByVal value As Byte)
            _byTasto = value
        End Set
    End Property
    Public Property byAlimentazione() As Byte
        Get
            Return _byAlimentazione
        End Get
        Set(ByVal value As Byte)
            _byAlimentazione = value
        End Set
    End Property
    Public Property byAllarme() As Byte
        Get
            Return _byAllarme
        End Get
        Set(ByVal value As Byte)
            _byAllarme = value
        End Set
    End Property
    Public Property byAllarme1() As Byte
        Get
            Return _byAllarme1
        End Get
        Set(ByVal value As Byte)
            _byAllarme1 = value
        End Set
    End Property
    Public Property byAllarme2() As Byte
        Get
            Return _byAllarme2
        End Get
        Set(ByVal value As Byte)
            _byAllarme2 = value
        End Set
    End Property
    Public Property byStatoAutomazione() As Byte
        Get
            Return _byStatoAutomazione
        End Get
        Set(ByVal value As Byte)
            _byStatoAutomazione = value
        End Set
    End Property
    Public Property uiManovre() As UInt16
        Get
            Return _uiManovre
        End Get
        Set(ByVal value As UInt16)
            _uiManovre = value
        End Set
    End Property

    Public Shared Property iLastError() As Int32
        Get
            Return _iLastError
        End Get
        Set(ByVal value As Int32)
            _iLastError = value
        End Set
    End Property


    Public Shared Event Data_RC_Ready As EventHandler
    Private WithEvents tmrConnections As New Timers.Timer With {.Enabled = False}
    Private WithEvents tmrData As New Timers.Timer With {.Enabled = False}
    Private WithEvents tmrTimeout As New Timers.Timer With {.Enabled = False}

    Private _bConnect2Net As Boolean
    Private bDataReady As Boolean
    Private bTimeout As Boolean
    Private byBufferNet() As Byte
    Private iIndexNet As Int32
    Public Property bConnect2Net() As Boolean
        Get
            Return _bConnect2Net
        End Get
        Set(ByVal value As Boolean)
            _bConnect2Net = value
        End Set
    End Property

    ' metodi generali

    Public Function GetSerialPorts() As String()

        Return SerialPort.GetPortNames
    End Function

    ' apertura porta
    ' iSeriale : numero di comseriale da aprire
    ' iBaudRate: baudrate di trasmissione
    ' ritorna:
    '0 in caso di errore
    '255 per procedura completata
    Public Function Open(ByVal iSeriale As Int32, ByVal iBaudRate As Int32) As Byte

        Try

            ComPort = New SerialPort("com" & iSeriale, iBaudRate, Parity.None, 8, StopBits.One)
            ComPort.Open()
            Open = 255

            AddHandler ComPort.DataReceived, AddressOf DataReceivedHandler

        Catch ex As Exception

            iLastError = ERROR_OPEN_PORT
            Open = 0
        End Try

    End Function

    Public Function Open(ByVal sSeriale As String, ByVal iBaudRate As Int32) As Byte

        Try

            ComPort = New SerialPort(sSeriale, iBaudRate, Parity.None, 8, StopBits.One)
            ComPort.Open()
            Open = 255

            AddHandler ComPort.DataReceived, AddressOf DataReceivedHandler

        Catch ex As Exception

            iLastError = ERROR_OPEN_PORT
            Open = 0
        End Try

    End Function

    Public Function OpenNet(ByVal sIPAddress As String, ByVal iPorta As Int32) As Byte

        ' toglie i gestori di un OpenNet precedente, così ognuno è collegato una volta sola
        RemoveHandler tmrTimeout.Elapsed, AddressOf On_TmrTimeout_Event
        RemoveHandler tmrConnections.Elapsed, AddressOf On_TmrConnections_Event
        RemoveHandler tmrData.Elapsed, AddressOf On_TmrData_Event
        AddHandler tmrTimeout.Elapsed, AddressOf On_TmrTimeout_Event
        AddHandler tmrConnections.Elapsed, AddressOf On_TmrConnections_Event
        AddHandler tmrData.Elapsed, AddressOf On_TmrData_Event

        tmrConnections.Interval = TIMEOUT_LETTURA
        ' legge la rete più spesso di quanto si attende una risposta, così la si legge prima del timeout
        tmrData.Interval = TIMEOUT_LETTURA \ 10

        tmrConnections.Enabled = False
        tmrData.Enabled = False
        bConnect2Net = False

        Dim addr As IPAddress
        If Not IPAddress.TryParse(sIPAddress, addr) Then
            iLastError = ERROR_IP_ADDRESS
            Return 0
        End If

        Try

            If Not Listener Is Nothing Then Listener.Stop()
            Listener = New TcpListener(addr, iPorta)
            Listener.Start()
            tmrConnections.Interval = TIMEOUT_LETTURA
            tmrConnections.Start()
            Return 255
        Catch ex As Exception
            iLastError = ERROR_NO_NET
            Return 0
        End Try

    End Function

    ' chiusura porta
    ' ritorna:
    ' 255 per procedura completata
    Public Function Close() As Byte

        If bConnect2Net Then

            Try

                Dim sAT As String = ("+++" + Chr(13) + Chr(10))
                Dim OutStream As Byte() = System.Text.Encoding.UTF8.GetBytes(sAT)
                NetStream.Write(OutStream, 0, OutStream.Length)

                Listener.Stop()
                tmrData.Stop()
                Client.Close()

            Catch ex As Exception


            End Try

        Else
            Try

                RemoveHandler ComPort.DataReceived, AddressOf DataReceivedHandler
                ComPort.Close()

            Catch ex As Exception

                iLastError = ERROR_CLOSE_PORT

            End Try

        End If

        Return 255
    End Function

    ' estrae il carattere ascii di una word
    Private Sub GetHiLoByte(ByVal wparam As Int64, ByRef LoByte As Byte, ByRef HiByte As Byte)

        LoByte = wparam And &HFFS
        HiByte = (wparam \ &H100S) And &HFFS

    End Sub

    ' ricompone il valore integer della stringa ascii composta da 4 bytes
    Private Function MakeInteger(ByVal bDati() As Byte, ByVal byOfs As Byte) As Int64

        MakeInteger = CInt(bDati(0 + byOfs)) * &H1000S + CInt(bDati(1 + byOfs)) * &H100S + CInt(bDati(2 + byOfs)) * &H10S + bDati(3 + byOfs)

    End Function

    ' calcola il crc del buffer di trasmissione
    Private Sub Calcola_CRC()

        Dim iIndice As Int32
        Dim byStato As Byte
        Dim byCRC As Byte

        byCRC = 0

        For iIndice = 0 To (Messaggio.iLunghezza - 2)

            byCRC = byCRC Xor Messaggio.Buffer(iIndice)

            For byStato = 0 To 7

                If (byCRC And &H1S) Then

                    byCRC = CInt(Int(byCRC / 2)) Xor &H8CS

                Else

                    byCRC = CInt(Int(byCRC / 2))

                End If

            Next byStato

        Next iIndice

        Messaggio.Buffer(Messaggio.iLunghezza - 1) = byCRC

    End Sub

    ' verifica crc della stringa da leggere
    ' Parametri:
    ' bBuffer buffer dove memorizzare i dati
    ' iNrDati nr di bytes da leggere
    Private Function Verifica_CRC(ByVal bBuffer() As Byte, ByVal iNrDati As Int32)

        Dim byCRC As Byte
        Dim byStato As Int32
        Dim i As Int32

        byCRC = 0

        For i = 0 To (iNrDati - 1)

            byCRC = byCRC Xor bBuffer(i)

            ' effetutua gli 8 cicli CRC
            For byStato = 0 To 7

                If (byCRC And &H1S) Then

                    byCRC = CInt(Int(byCRC / 2)) Xor &H8CS

                Else

                    byCRC = CInt(Int(byCRC / 2))

                End If

            Next byStato

        Next i

        ' verifica crc
        If (byCRC = bBuffer(iNrDati)) Then

            Verifica_CRC = OK

        Else

            Verifica_CRC = NOTOK

        End If

    End Function

    ' scrittura dati sulla porta
    ' Parametri:
    ' iMsecTimeOut tempo di timeout lettura/scrittura
    ' byte2Write nr di bytes da scrivere
    ' ritornano:
    ' -2 in caso non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Private Function Scrittura(ByVal iMSecTimeOut As Int32, ByVal iByte2Write As Int32) As Int32

        If bConnect2Net Then
            Scrittura = ScritturaNet(iMSecTimeOut, iByte2Write)
        Else
            Scrittura = ScritturaCom(iMSecTimeOut, iByte2Write)
        End If

    End Function

    Private Function ScritturaCom(ByVal iMSecTimeOut As Int32, ByVal iByte2Write As Int32) As Int32

        Dim byDatoLetto As Byte
        Dim iTentativi As Int32
        Dim bOutDoWhile As Boolean

        ' tentativi in caso di errore
        iTentativi = MAX_TENTATIVI
        iLastError = 0L
        ScritturaCom = NOTOK
        bOutDoWhile = True

        ' disabilita l'handler per il trattamento dei dati 
        ' sulla seriale, gestisco in modo sincrono la lettura/scrittura
        RemoveHandler ComPort.DataReceived, AddressOf DataReceivedHandler

        Try

            ComPort.ReadTimeout = iMSecTimeOut
            ComPort.WriteTimeout = iMSecTimeOut

            Do

                ' pulisce la seriale
                ComPort.DiscardInBuffer()
                ' scrive il comando
                ComPort.Write(Messaggio.Buffer, 0, iByte2Write)
                ' ripristino condizioni di uscita dal dowhile
                bOutDoWhile = True
                Try

                    ' attende la risposta
                    Do

                        byDatoLetto = CType(ComPort.ReadByte, Byte)

                        ' ok ricevuto ack
                        If (byDatoLetto = ACK) Then

                            ScritturaCom = OK
                            bOutDoWhile = False

                            'Errore nak
                        ElseIf (byDatoLetto = NAK) Then

                            ' ha ricevuto un nak
                            iLastError = ERROR_NAK_RECEIVED
                            bOutDoWhile = False

                        End If

                        ' condizione di uscita
                    Loop While bOutDoWhile


                Catch ex As TimeoutException

                    ' errore nelle istruzioni di scrittura
                    iLastError = ERROR_TIMEOUT

                Catch ex As Exception

                    ' errore nelle istruzioni di scrittura
                    iLastError = ERROR_WRITE_METODE

                End Try


                'riabilita per uscita dal do while esterno
                If (ScritturaCom = OK) Then

                    iTentativi = 0

                Else

                    iTentativi = iTentativi - 1

                End If

            Loop While iTentativi

        Catch ex As Exception

            ' errore nelle istruzioni di scrittura
            iLastError = ERROR_WRITE_METODE

        End Try

        ' riabilita la lettura dati asincrona
        AddHandler ComPort.DataReceived, AddressOf DataReceivedHandler

    End Function

    Private Function ScritturaNet(ByVal iMSecTimeOut As Int32, ByVal iByte2Write As Int32) As Int32

        Dim iTentativi As Int32
        Dim bOutDoWhile As Boolean
        ' tentativi in caso di errore
        iTentativi = MAX_TENTATIVI
        iLastError = 0L
        ScritturaNet = NOTOK
        bOutDoWhile = True

        tmrTimeout.Interval = iMSecTimeOut

        Try

            Do

                byBufferNet = Nothing
                iIndexNet = 0
                bDataReady = False
                NetStream.Write(Messaggio.Buffer, 0, iByte2Write)

                ' ripristino condizioni di uscita
                tmrTimeout.Start()
                bTimeout = False
                bOutDoWhile = True

                Do
                    If bDataReady Then

                        ' ok ricevuto ack
                        If (byBufferNet(0) = ACK) Then
                            ScritturaNet = OK
                            bOutDoWhile = False

                            'Errore nak
                        ElseIf (byBufferNet(0) = NAK) Then
                            ' ha ricevuto un nak
                            iLastError = ERROR_NAK_RECEIVED
                            bOutDoWhile = False
                        End If
                    End If

                    If bTimeout Then
                        iLastError = ERROR_TIMEOUT
                        tmrTimeout.Start()
                        bTimeout = False
                        bOutDoWhile = False
                    End If


                Loop While bOutDoWhile
                tmrTimeout.Stop()


                'riabilita per uscita dal do while esterno
                If (ScritturaNet = OK) Then

                    iTentativi = 0

                Else

                    iTentativi = iTentativi - 1

                End If

            Loop While iTentativi

        Catch ex As Exception

            ' errore nelle istruzioni di scrittura
            iLastError = ERROR_WRITE_METODE

        End Try

    End Function


    ' lettura dati dalla porta
    ' Parametri:
    ' iMsecTimeOut tempo di timeout lettura/scrittura
    ' byte2Write nr di bytes da scrivere
    ' bDati buffer dei dati letti
    ' ritornano:
    ' -2 in caso non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata

    Private Function Lettura(ByVal iMSecTimeOut As Int32, ByVal iByte2Write As Int32, ByRef Dati() As Byte) As Int32

        If bConnect2Net Then
            Lettura = LetturaNet(iMSecTimeOut, iByte2Write, Dati)
        Else
            Lettura = LetturaCom(iMSecTimeOut, iByte2Write, Dati)
        End If
    End Function

    Private Function LetturaCom(ByVal iMSecTimeOut As Int32, ByVal iByte2Write As Int32, ByRef Dati() As Byte) As Int32

        Dim i As Int32
        Dim bLeggiNext As Boolean
        Dim bInizioInporto As Boolean
        Dim iTentativi As Int32
        Dim iByteLetto As Int32
        Dim bOutDoWhile As Boolean
        Dim byDatoLetto As Byte
        Dim byBuff(DIM_BUFFER_RICEZIONE) As Byte

        ' disabilita l'handler per il trattamento dei dati 
        ' sulla seriale, gestisco in modo sincrono la lettura/scrittura
        RemoveHandler ComPort.DataReceived, AddressOf DataReceivedHandler

        iLastError = 0L
        LetturaCom = NOTOK
        iTentativi = MAX_TENTATIVI
        iByteLetto = NOTOK

        Try

            Do

                ' pulisce la seriale
                ComPort.DiscardInBuffer()

                ' inizializza le variabili di stato
                bLeggiNext = False
                bInizioInporto = False

                ComPort.ReadTimeout = iMSecTimeOut
                ComPort.WriteTimeout = iMSecTimeOut

                ' scrive il comando
                ComPort.Write(Messaggio.Buffer, 0, iByte2Write)

                ' attende la risposta
                bOutDoWhile = True

                Do

                    Try

                        byDatoLetto = CType(ComPort.ReadByte, Byte)

                        ' errore nak
                        If ((byDatoLetto = NAK) And (Not bInizioInporto)) Then

                            ' ha ricevuto un nak
                            iLastError = ERROR_NAK_RECEIVED
                            bOutDoWhile = False

                        ElseIf ((byDatoLetto = STX) And (Not bLeggiNext)) Then

                            ' inizio pacchetto
                            bInizioInporto = True
                            i = 0

                        End If

                        ' se si sono verificati errori o nak, 
                        ' segue questa via
                        If (bInizioInporto And bOutDoWhile) Then

                            byBuff(i) = byDatoLetto

                            ' ricerca inizio pacchetto
                            If (Not bLeggiNext) Then

                                If (byBuff(i) = ETX) Then

                                    bLeggiNext = True

                                End If

                            Else

                                ' ha letto tutto il quadro.
                                If (Verifica_CRC(byBuff, i) = OK) Then

                                    ' crc ok, trasferisce i parametri letti dalla scheda
                                    For iByteLetto = 1 To (i - 2)

                                        Dati(iByteLetto - 1) = byBuff(iByteLetto) - OFFSET_DATI

                                    Next iByteLetto

                                    bOutDoWhile = False
                                    iTentativi = OK
                                    LetturaCom = OK

                                Else

                                    iLastError = ERROR_WRONG_CRC

                                End If

                            End If

                            ' incrementa l'indice
                            i = i + 1
                            If (i > DIM_BUFFER_RICEZIONE) Then

                                ' errore di buffer overflow
                                iLastError = ERROR_BUFF_OVERFLOW
                                bOutDoWhile = False
                                iTentativi = OK

                            End If

                        End If

                    Catch ex As TimeoutException

                        ' timeout scaduto
                        iLastError = ERROR_TIMEOUT
                        bOutDoWhile = False

                    Catch ex As Exception

                        iLastError = ERROR_READ_METODE
                        bOutDoWhile = False

                    End Try

                Loop While bOutDoWhile

                iTentativi = iTentativi - 1

            Loop While iTentativi

        Catch ex As Exception

            iLastError = ERROR_READ_METODE

        End Try

        ' ri abilita l'handler
        AddHandler ComPort.DataReceived, AddressOf DataReceivedHandler

    End Function

    Private Function LetturaNet(ByVal iMSecTimeOut As Int32, ByVal iByte2Write As Int32, ByRef Dati() As Byte) As Int32

        Dim i As Int32
        Dim bLeggiNext As Boolean
        Dim bInizioInporto As Boolean
        Dim iTentativi As Int32
        Dim iByteLetto As Int32
        Dim bOutDoWhile As Boolean
        Dim bOutBuffer As Boolean
        Dim byBuff(DIM_BUFFER_RICEZIONE) As Byte
        Dim byIndex As Int32

        iLastError = 0L
        LetturaNet = NOTOK
        iTentativi = MAX_TENTATIVI
        iByteLetto = NOTOK
        tmrTimeout.Interval = iMSecTimeOut

        Try

            Do


                ' inizializza le variabili di stato
                bLeggiNext = False
                bInizioInporto = False
                byBufferNet = Nothing
                iIndexNet = 0
                bDataReady = False
                NetStream.Write(Messaggio.Buffer, 0, iByte2Write)

                ' attende la risposta
                tmrTimeout.Start()
                bTimeout = False

                byIndex = 0
                bOutBuffer = True
                bOutDoWhile = True
                Do

                    ' errore nak
                    If bDataReady Then
                        Do While bOutBuffer AndAlso byIndex < iIndexNet

                            If ((byBufferNet(byIndex) = NAK) And (Not bInizioInporto)) Then

                                ' ha ricevuto un nak
                                iLastError = ERROR_NAK_RECEIVED
                                bOutBuffer = False
                                bOutDoWhile = False

                            End If

                            If ((byBufferNet(byIndex) = STX) And (Not bLeggiNext)) Then

                                ' inizio pacchetto
                                bInizioInporto = True
                                i = 0

                            End If

                            ' se si sono verificati errori o nak, 
                            ' segue questa via
                            If (bInizioInporto And bOutDoWhile) Then

                                byBuff(i) = byBufferNet(byIndex)

                                ' ricerca inizio pacchetto
                                If (Not bLeggiNext) Then

                                    If (byBuff(i) = ETX) Then

                                        bLeggiNext = True

                                    End If

                                Else

                                    ' ha letto tutto il quadro.
                                    If (Verifica_CRC(byBuff, i) = OK) Then

                                        ' crc ok, trasferisce i parametri letti dalla scheda
                                        For iByteLetto = 1 To (i - 2)

                                            Dati(iByteLetto - 1) = byBuff(iByteLetto) - OFFSET_DATI

                                        Next iByteLetto

                                        bOutBuffer = False
                                        bOutDoWhile = False
                                        iTentativi = OK
                                        LetturaNet = OK

                                    Else

                                        iLastError = ERROR_WRONG_CRC

                                    End If

                                End If

                                ' incrementa l'indice
                                i = i + 1

                                If (i > DIM_BUFFER_RICEZIONE) Then

                                    ' errore di buffer overflow
                                    bOutBuffer = False
                                    iLastError = ERROR_BUFF_OVERFLOW
                                    bOutDoWhile = False
                                    iTentativi = OK

                                End If

                            End If

                            byIndex = byIndex + 1

                        Loop
                    End If

                    If bOutDoWhile AndAlso bTimeout Then
                        ' timeout scaduto
                        iLastError = ERROR_TIMEOUT
                        bTimeout = False
                        bOutDoWhile = False
                    End If
                Loop While bOutDoWhile
                tmrTimeout.Stop()

                iTentativi = iTentativi - 1

            Loop While iTentativi

        Catch ex As Exception

            iLastError = ERROR_READ_METODE

        End Try

    End Function

    ' comando di abilitazione
    ' ritorna:
    ' -2 se si è verificato un errore nella trasmissione
    ' -3 se si è verificato un time out in trasmissione/ricezione
    '  6 se abilitazione completata
    '  2 se l'id non è presente sul ricevitore radio
    Public Function Enable() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_ENABLE
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        Enable = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function

    ' comando di disabilitazione
    ' ritorna:
    ' -2 se si è verificato un errore nella trasmissione
    ' -3 se si è verificato un time out in trasmissione/ricezione
    '  1 se disabilitazione completato
    Public Function Disable() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_DISABLE
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        Disable = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function


    ' comando di scrittura dati su Flash
    ' Parametri:
    ' lAddress indirizzo destinazione dei dati verranno letti byPar1 bytes
    ' bDati buffer dove mettere i bytes letti dalla flash
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function WriteFlash(ByVal lAddress As Int64, ByVal bDati() As Byte) As Int32

        Dim iIndice As Int32
        Dim byLo As Byte
        Dim byHi As Byte

        GetHiLoByte(lAddress, byLo, byHi)
        Messaggio.iLunghezza = 24
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_WRITE_FLASH

        Messaggio.Buffer(2) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byHi And &HFS) + OFFSET_DATI

        Messaggio.Buffer(4) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byLo And &HFS) + OFFSET_DATI

        iIndice = 6

        For iDato As Int32 = 0 To 7

            Messaggio.Buffer(iIndice) = Int(bDati(iDato) / 16) + OFFSET_DATI
            iIndice = iIndice + 1
            Messaggio.Buffer(iIndice) = (bDati(iDato) And &HFS) + OFFSET_DATI
            iIndice = iIndice + 1

        Next

        Messaggio.Buffer(iIndice) = ETX
        Calcola_CRC()
        WriteFlash = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function


    ' comando di lettura dati dalla Flash
    ' Parametri:
    ' lAddress indirizzo destinazione dove memorizzare i dati
    ' bDati buffer dove mettere i bytes letti dalla flash
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function ReadFlash(ByVal lAddress As Int64, ByRef bDati() As Byte) As Int32

        Dim i As Int32, j As Int32
        Dim byLo As Byte
        Dim byHi As Byte
        Dim bTemp(22) As Byte

        GetHiLoByte(lAddress, byLo, byHi)
        Messaggio.iLunghezza = 8
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_READ_FLASH

        Messaggio.Buffer(2) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byHi And &HFS) + OFFSET_DATI

        Messaggio.Buffer(4) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byLo And &HFS) + OFFSET_DATI

        Messaggio.Buffer(6) = ETX

        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, bTemp) Then

            ReadFlash = OK
            lAddress = MakeInteger(bTemp, 0)
            j = 0

            For i = 4 To 19 Step 2

                bDati(j) = bTemp(i) * 16 + bTemp(i + 1)
                j = j + 1

            Next i

        Else

            ReadFlash = NOTOK

        End If

    End Function

    ' comando di scrittura dati sulla Ram
    ' Parametri:
    ' lAddress indirizzo destinazione dei dati
    ' byParameter byte da scrivere
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function WriteRam(ByVal lAddress As Int64, ByVal byParameter As Byte) As Int32

        Dim byLo As Byte
        Dim byHi As Byte

        Messaggio.iLunghezza = 10
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_WRITE_RAM
        GetHiLoByte(lAddress, byLo, byHi)
        Messaggio.Buffer(2) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byHi And &HFS) + OFFSET_DATI
        Messaggio.Buffer(4) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byLo And &HFS) + OFFSET_DATI
        Messaggio.Buffer(6) = Int(byParameter / 16) + OFFSET_DATI
        Messaggio.Buffer(7) = (byParameter And &HFS) + OFFSET_DATI
        Messaggio.Buffer(8) = ETX

        Calcola_CRC()
        WriteRam = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function

    ' comando di lettura dati dalla Ram
    ' Parametri:
    ' lAddress indirizzo destinazione dove memorizzare i dati
    ' byParameter ricezione byte dalla ram
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function ReadRam(ByVal lAddress As Int64, ByRef byParameter As Byte) As Int32

        Dim iLo As Byte, iHI As Byte
        Dim bTemp(2) As Byte

        Messaggio.iLunghezza = 8
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_READ_RAM
        GetHiLoByte(lAddress, iLo, iHI)
        Messaggio.Buffer(2) = Int(iHI / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (iHI And &HFS) + OFFSET_DATI
        Messaggio.Buffer(4) = Int(iLo / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (iLo And &HFS) + OFFSET_DATI
        Messaggio.Buffer(6) = ETX

        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, bTemp) Then

            ReadRam = OK
            byParameter = bTemp(0) * 16 + bTemp(1)

        Else

            ReadRam = NOTOK

        End If

    End Function

    ' comando richiesta impostazioni eeprom
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function GetEEprom() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_GET_EEPROM
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        GetEEprom = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function

    ' comando setta modalità mappa eeprom
    ' Parametri:
    ' bMode:
    ' &H40S Default Mode
    ' &H41S Extended Mode
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function SetEEprom(ByVal bMode As Byte) As Int32

        Messaggio.iLunghezza = 5
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_SET_EEPROM
        Messaggio.Buffer(2) = bMode + &H20S
        Messaggio.Buffer(3) = ETX
        Calcola_CRC()
        SetEEprom = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function


    ' comando di lettura dati dalla eeprom
    ' Parametri:
    ' lAddress indirizzo destinazione dove memorizzare i dati
    ' bDati buffer dove mettere i bytes letti dalla eeprom
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function ReadEEprom(ByVal lAddress As Int64, ByRef bDati() As Byte) As Int32

        Dim i As Int32, j As Int32
        Dim byLo As Byte
        Dim byHi As Byte
        Dim bTemp(22) As Byte

        GetHiLoByte(lAddress, byLo, byHi)
        Messaggio.iLunghezza = 8
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_READ_EEPROM

        Messaggio.Buffer(2) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byHi And &HFS) + OFFSET_DATI
        Messaggio.Buffer(4) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byLo And &HFS) + OFFSET_DATI
        Messaggio.Buffer(6) = ETX

        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, bTemp) Then

            ReadEEprom = OK
            lAddress = MakeInteger(bTemp, 0)
            j = 0

            For i = 4 To 19 Step 2

                bDati(j) = bTemp(i) * 16 + bTemp(i + 1)
                j = j + 1

            Next i

            ReadEEprom = OK

        Else

            ReadEEprom = NOTOK

        End If

    End Function

    ' comando di scrittura dati sulla eeprom
    ' Parametri:
    ' lAddress indirizzo destinazione dei dati verranno letti byPar1 bytes
    ' bDati buffer dove sono i bytes da scrivere sulla eeprom
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function WriteEEprom(ByVal lAddress As Int64, ByVal bDati() As Byte) As Int32

        Dim iIndice As Int32
        Dim byLo As Byte
        Dim byHi As Byte

        GetHiLoByte(lAddress, byLo, byHi)
        Messaggio.iLunghezza = 24
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_WRITE_EEPROM

        Messaggio.Buffer(2) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byHi And &HFS) + OFFSET_DATI

        Messaggio.Buffer(4) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byLo And &HFS) + OFFSET_DATI

        iIndice = 6

        For iDato As Int32 = 0 To 7

            Messaggio.Buffer(iIndice) = Int(bDati(iDato) / 16) + OFFSET_DATI
            iIndice = iIndice + 1
            Messaggio.Buffer(iIndice) = (bDati(iDato) And &HFS) + OFFSET_DATI
            iIndice = iIndice + 1

        Next

        Messaggio.Buffer(iIndice) = ETX

        Calcola_CRC()
        WriteEEprom = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function
    ' comando di lettura estensione dati dalla eeprom
    ' Parametri:
    ' lAddress indirizzo destinazione dove scrivere i dati
    ' bNrDati nr di dati in bufferDati da leggere dalla eeprom
    ' bDati buffer dove sono i bytes da scrivere sulla eeprom
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function ReadExtEEprom(ByVal lAddress As Int64, ByRef bDati() As Byte, ByVal byByte2Read As Byte) As Int32


        Dim i As Int32, j As Int32
        Dim byLo As Byte
        Dim byHi As Byte
        Dim byTerzoByte As Byte
        Dim byBuffer() As Byte

        ReDim byBuffer(6 + (byByte2Read * 2))


        'Il comando prevede di leggere max 223 parametri
        If byByte2Read > 223 Then
            'Errore
            ReadExtEEprom = NOTOK
            Exit Function
        End If


        byLo = lAddress And &HFFS
        byHi = (lAddress And &HFF00) / &H100S
        byTerzoByte = (lAddress And &HFF0000) / &H10000


        Messaggio.iLunghezza = 11
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_READ_EXT_EEPROM

        Messaggio.Buffer(2) = Int(byTerzoByte / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byTerzoByte And &HFS) + OFFSET_DATI
        Messaggio.Buffer(4) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byHi And &HFS) + OFFSET_DATI
        Messaggio.Buffer(6) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(7) = (byLo And &HFS) + OFFSET_DATI

        Messaggio.Buffer(8) = byByte2Read + OFFSET_DATI

        Messaggio.Buffer(9) = ETX

        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, byBuffer) Then

            j = 0

            For i = 6 To ((6 + (byByte2Read * 2)) - 1) Step 2

                bDati(j) = (byBuffer(i) * 16) + byBuffer(i + 1)
                j = j + 1

            Next i

            ReadExtEEprom = OK

        Else

            ReadExtEEprom = NOTOK

        End If

    End Function

    ' comando di scrittura in estesa dati sulla eeprom
    ' Parametri:
    ' lAddress indirizzo destinazione dei dati verranno letti byPar1 bytes
    ' bNrDati nr di dati in bufferDati letto dalla flash
    ' bDati buffer dove sono i bytes da scrivere sulla eeprom
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function WriteExtEEprom(ByVal lAddress As Int64, ByVal bDati() As Byte, ByVal byByte2Write As Byte) As Int32

        Dim i As Int32, j As Int32
        Dim byLo As Byte
        Dim byHi As Byte
        Dim byTerzoByte As Byte


        byLo = lAddress And &HFFS
        byHi = (lAddress And &HFF00) / &H100S
        byTerzoByte = (lAddress And &HFF0000) / &H10000


        Messaggio.iLunghezza = 11 + (byByte2Write * 2)
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_WRITE_EXT_EEPROM

        Messaggio.Buffer(2) = Int(byTerzoByte / 16) + OFFSET_DATI
        Messaggio.Buffer(3) = (byTerzoByte And &HFS) + OFFSET_DATI
        Messaggio.Buffer(4) = Int(byHi / 16) + OFFSET_DATI
        Messaggio.Buffer(5) = (byHi And &HFS) + OFFSET_DATI
        Messaggio.Buffer(6) = Int(byLo / 16) + OFFSET_DATI
        Messaggio.Buffer(7) = (byLo And &HFS) + OFFSET_DATI

        Messaggio.Buffer(8) = byByte2Write + OFFSET_DATI

        j = 9

        For i = 0 To byByte2Write - 1

            Messaggio.Buffer(j) = Int(bDati(i) / 16) + OFFSET_DATI
            j = j + 1
            Messaggio.Buffer(j) = (bDati(i) And &HFS) + OFFSET_DATI
            j = j + 1

        Next

        Messaggio.Buffer(j) = ETX

        Calcola_CRC()
        WriteExtEEprom = Scrittura(TIMEOUT_SCRITTURA_EEPROM, Messaggio.iLunghezza)

    End Function

    ' comando remoto
    ' Parametri:
    ' bComando codice comando
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function RemoteCommand(ByVal byComando As Byte) As Int32

        Messaggio.iLunghezza = 5
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_REMOTE_COMMAND
        Messaggio.Buffer(2) = byComando
        Messaggio.Buffer(3) = ETX
        Calcola_CRC()
        RemoteCommand = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

    End Function

    ' comando di richiesta stazionamento
    ' bStato ricezione byte
    '
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function RemoteStatus(ByRef byStato As Byte) As Int32

        Dim bTemp(2) As Byte

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_REMOTE_STATUS
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, bTemp) Then

            byStato = bTemp(0)
            RemoteStatus = OK

        Else

            RemoteStatus = NOTOK

        End If

    End Function

    ' comando di scrizione dei parametri
    ' Parametri:
    ' iPosizione limite corsa
    ' lvalore del parametro
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function WriteParameter(ByVal iIndice As Int32, ByVal lParameter As Int64) As Int32

        Dim byLo As Byte
        Dim byHi As Byte

        If ((iIndice < 0) Or (iIndice > MAX_PARAMETERS)) Then

            iLastError = ERROR_WRONG_PARAMETER
            WriteParameter = NOTOK

        Else

            Messaggio.iLunghezza = 9
            ReDim Messaggio.Buffer(Messaggio.iLunghezza)
            GetHiLoByte(lParameter, byLo, byHi)
            Messaggio.Buffer(0) = STX
            Messaggio.Buffer(1) = CMD_WRITE_PARAMETER
            Messaggio.Buffer(2) = iIndice + OFFSET_DATI

            Messaggio.Buffer(3) = Int(byHi / 16) + OFFSET_DATI
            Messaggio.Buffer(4) = (byHi And &HFS) + OFFSET_DATI

            Messaggio.Buffer(5) = Int(byLo / 16) + OFFSET_DATI
            Messaggio.Buffer(6) = (byLo And &HFS) + OFFSET_DATI

            Messaggio.Buffer(7) = ETX
            Calcola_CRC()
            WriteParameter = Scrittura(TIMEOUT_SCRITTURA, Messaggio.iLunghezza)

        End If

    End Function

    ' comando di lettura di un parametro
    '                     aIndice
    ' lEeprom puntatore struttura dati
    ' ritorna:
    ' -2 in caso il nr di parametri ecceda quello permesso o non ci sia stata risposta dalla scheda ecc
    '  1 per operazione completata
    Public Function ReadParameter(ByVal iIndice As Int32, ByRef lParameter As Int64) As Int32

        Dim bTemp(4) As Byte

        If ((iIndice < 0) Or (iIndice > MAX_PARAMETERS)) Then

            iLastError = ERROR_WRONG_PARAMETER
            ReadParameter = NOTOK

        Else

            Messaggio.iLunghezza = 5
            ReDim Messaggio.Buffer(Messaggio.iLunghezza)
            Messaggio.Buffer(0) = STX
            Messaggio.Buffer(1) = CMD_READ_PARAMETER
            Messaggio.Buffer(2) = iIndice + OFFSET_DATI
            Messaggio.Buffer(3) = ETX
            Calcola_CRC()

            If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza + 1, bTemp) Then

                lParameter = MakeInteger(bTemp, 0)
                ReadParameter = OK

            Else

                ReadParameter = NOTOK

            End If

        End If

    End Function

    ' comando di personalizzazione RadioControllo
    ' ritorna:
    ' -2 se si è verificato un errore nella trasmissione
    ' -3 se si è verificato un time out in trasmissione/ricezione
    '  6 se personalizazzione completata
    Public Function PersonalizeRadioControl() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_PERSONALIZE_RP
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        PersonalizeRadioControl = Scrittura(TIMEOUT_300_SECONDI, Messaggio.iLunghezza)

    End Function

    ' comando di substituzione RadioControllo
    ' ritorna:
    ' -2 se si è verificato un errore nella trasmissione
    ' -3 se si è verificato un time out in trasmissione/ricezione
    '  6 se substituzione completata
    Public Function SubstituteRadioControl() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_SUBSTITUTE_RP
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        SubstituteRadioControl = Scrittura(TIMEOUT_300_SECONDI, Messaggio.iLunghezza)

    End Function

    ' comando richiedi lo stato della combinazione corrente
    ' ritorna ser se occupato
    Public Function ReadRadioData() As Int32

        Dim lTemp As Int64
        Dim bTemp(32) As Byte

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_READ_RADIOCONTROL
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, bTemp) Then
            lTemp = MakeInteger(bTemp, 4)
            iSeriale = lTemp * &H10000 + MakeInteger(bTemp, 0)
            iPin1 = MakeInteger(bTemp, 8)
            iPin2 = MakeInteger(bTemp, 12)
            iContatore = MakeInteger(bTemp, 16)
            lTemp = MakeInteger(bTemp, 20)
            byTasto = lTemp And &HFFS

            If ((lTemp And &H100S) <> 0) Then

                bTipo = True

            Else

                bTipo = False

            End If

            iDipswitch = MakeInteger(bTemp, 24)
            ReadRadioData = OK

        Else

            ReadRadioData = NOTOK

        End If

    End Function

    ' comando richiedi lo stato della combinazione corrente
    ' ritorna 1 se occupato
    Public Function Diagnostica() As Int32

        Dim bTemp(31) As Byte

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_DIAGNOSTIC
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()

        If OK = Lettura(TIMEOUT_LETTURA, Messaggio.iLunghezza, bTemp) Then

            byAlimentazione = bTemp(0) * &H10S + bTemp(1)
            byAllarme = bTemp(2) * &H10S + bTemp(3)
            byAllarme1 = bTemp(4) * &H10S + bTemp(5)
            byAllarme2 = bTemp(6) * &H10S + bTemp(7)
            byStatoAutomazione = bTemp(8) * &H10S + bTemp(9)
            uiManovre = bTemp(12) * &H10S + bTemp(13)
            uiManovre = uiManovre * &H100S
            uiManovre = uiManovre + bTemp(10) * &H10S + bTemp(11)

            Diagnostica = OK

        Else

            Diagnostica = NOTOK

        End If

    End Function


    ' comando di richiesta aggiornamento dati in ram/eeprom
    ' ritorna:
    ' -2 se si è verificato un errore nella trasmissione
    ' -3 se si è verificato un time out in trasmissione/ricezione
    '  6 se abilitazione completata
    Public Function RefreshData() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_REFRESH_DATA
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        RefreshData = Scrittura(TIMEOUT_300_SECONDI, Messaggio.iLunghezza)

    End Function


    ' comando di entrata in bootloader
    ' ritorna:
    ' -2 se si è verificato un errore nella trasmissione
    ' -3 se si è verificato un time out in trasmissione/ricezione
    '  6 se per5azione  completata
    Public Function EnableBootLoader() As Int32

        Messaggio.iLunghezza = 4
        ReDim Messaggio.Buffer(Messaggio.iLunghezza)
        Messaggio.Buffer(0) = STX
        Messaggio.Buffer(1) = CMD_ENABLE_BOOTLOADER
        Messaggio.Buffer(2) = ETX
        Calcola_CRC()
        EnableBootLoader = Scrittura(TIMEOUT_300_SECONDI, Messaggio.iLunghezza)

    End Function

    Private Shared Sub DataReceivedHandler(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)

        Dim ser_port As SerialPort = DirectCast(sender, SerialPort)

        Try

            If ser_port.ReadByte = BELL Then

                RaiseEvent Data_RC_Ready(ser_port, EventArgs.Empty)

            End If

        Catch ex As Exception

        End Try


    End Sub

    Private Sub On_TmrConnections_Event(ByVal source As Object, ByVal e As Timers.ElapsedEventArgs)

        If Listener.Pending() Then

            tmrConnections.Stop()

            Try

                Client = Listener.AcceptTcpClient()
                Listener.Stop()

                NetStream = Client.GetStream

                tmrData.Start()
                bConnect2Net = True

            Catch ex As Exception

                Listener.Stop()
                Listener.Start()

                tmrConnections.Start()

            End Try

        End If

    End Sub

    Private Sub On_TmrData_Event(source As Object, e As ElapsedEventArgs)

        tmrData.Stop()

        Try

            If Client.Available > 0 Then

                Dim byDati(Client.Available - 1) As Byte
                NetStream.Read(byDati, 0, byDati.Length)
                ReDim Preserve byBufferNet(iIndexNet + byDati.Length)
                byDati.CopyTo(byBufferNet, iIndexNet)
                iIndexNet = iIndexNet + byDati.Length
                bDataReady = True
            End If
        Catch ex As Exception

        End Try

        tmrData.Start()

    End Sub

    Private Sub On_TmrTimeout_Event(ByVal source As Object, ByVal e As Timers.ElapsedEventArgs)

        tmrTimeout.Stop()
        bTimeout = True

    End Sub

End Class
