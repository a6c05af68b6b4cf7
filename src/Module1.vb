''' <summary>
''' Reads two XML files into public module state by walking each document node by node and acting on
''' the text of the most recent element. Read_DataFile packs values from a data file into
''' byDataBuffer through a running cursor that each element case advances by the bytes it wrote, and
''' then records the last used index in iDatiInUso. Read_Firmware_File collects each Bin text into
''' tFirmware.tLineaHEX and reads version attributes into tFirmware. Both functions report failures
''' in a message box and return 1. Within the data file, MasterKey must come before ID, NrElementi
''' before its Item elements, and DipSwitch before Bit.
''' </summary>
Module Module1
    Public sVersione As String
    ''' <summary>
    ''' Holds the index of the last byte Read_DataFile wrote, not a count, so it is -1 when no bytes
    ''' were written.
    ''' </summary>
    Public iDatiInUso As Integer
    Public tFirmware As t_Firmware

    ''' <summary>
    ''' Has 8192 bytes, indices 0 to 8191. A data file that needs more throws inside Read_DataFile
    ''' and makes it return 1. The buffer is not cleared between calls, so bytes past the new end
    ''' keep their old values.
    ''' </summary>
    Public byDataBuffer(8191) As Byte
    Public byVersione(1) As Byte
    ''' <summary>
    ''' Stores one Bin text from the firmware file with a carriage return appended.
    ''' </summary>
    Structure t_LineaHEX_cifrata
        Public sBuffer As String
    End Structure

    Structure t_Firmware
        Public iVers_major As Integer
        Public iVers_Minor As Integer
        Public iVers_Release As Integer
        Public tLineaHEX() As t_LineaHEX_cifrata
        ''' <summary>
        ''' Counts the filled entries of tLineaHEX, starting at index 0.
        ''' </summary>
        Public lLinee As Long
    End Structure

    ''' <summary>
    ''' Returns 1 if no Firma text is seen or any step throws, 2 if the last Firma text differs, and
    ''' 0 if it matches. The Firma check does not stop the parse, so the buffer is filled either
    ''' way.
    ''' </summary>
    Public Function Read_DataFile(sFileName As String) As Integer

        Dim reader As System.Xml.XmlTextReader
        Dim iCnt, iNrItem As Integer
        Dim sNomeElemento As String
        Dim sValue As String
        Dim iNrBit, iNrValoriOut, iNrElementi As Integer
        Dim byMatricola(3) As Byte
        Dim iIndiceOutput As Integer

        Try

            reader = New System.Xml.XmlTextReader(sFileName)
            ' With no resolver, the reader does not fetch external resources such as DTDs that the
            ' file refers to.
            reader.XmlResolver = Nothing

            sNomeElemento = ""
            iCnt = 0
            ' The result is 1 if no Firma element appears or the parse fails, 2 if the last Firma
            ' differs from the expected string, and 0 if it matches.
            Read_DataFile = 1

            Do While (reader.Read())

                Select Case reader.NodeType
                    Case Xml.XmlNodeType.Element
                        sNomeElemento = reader.Name

                    Case Xml.XmlNodeType.Text
                        Select Case sNomeElemento
                            Case "Firma"
                                ' --------------------- FIRMA ------------------
                                sValue = reader.Value

                                If sValue <> "LANTAFEN" Then
                                    Read_DataFile = 2
                                Else
                                    Read_DataFile = 0
                                End If

                            Case "Versione"
                                ' --------------------- VERSIONE ------------------
                                sValue = reader.Value
                                ' Val reads the leading number and stops at the comma, so "3,12"
                                ' gives 3 here and 12 after the Substring. If there is no comma,
                                ' IndexOf returns -1, Substring(0) keeps the whole string, and the
                                ' second byte repeats the first. A value outside 0 to 255 makes
                                ' CByte throw.
                                byVersione(0) = CByte(Val(sValue))
                                ' leggi la riga. Il secondo elemento la versione è dopo la virgola
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byVersione(1) = CByte(Val(sValue))
                                byDataBuffer(iCnt) = byVersione(0)
                                byDataBuffer(iCnt + 1) = byVersione(1)
                                iCnt = iCnt + 2
                                ' Str puts a leading space before non-negative numbers, so
                                ' versions 3 and 12 give " 3. 12".
                                sVersione = Str(byVersione(0)) & "." & Str(byVersione(1))

                            Case "MasterKey"
                                ' --------------------- MASTER KEY ------------------
                                sValue = reader.Value
                                ' The four key bytes go only into the local byMatricola and reach
                                ' the buffer when an ID element is read. If ID comes first, its
                                ' first four bytes are zero.
                                byMatricola(0) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byMatricola(1) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byMatricola(2) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byMatricola(3) = CByte(Val(sValue))

                            Case "ID"
                                ' ------------ Id -----------------
                                sValue = reader.Value
                                ' il byte piu significativo è il primo
                                byDataBuffer(iCnt) = byMatricola(0)
                                byDataBuffer(iCnt + 1) = byMatricola(1)
                                byDataBuffer(iCnt + 2) = byMatricola(2)
                                byDataBuffer(iCnt + 3) = byMatricola(3)

                                byDataBuffer(iCnt + 4) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byDataBuffer(iCnt + 5) = CByte(Val(sValue))
                                iCnt = iCnt + 6

                            Case "Nome"
                                ' ------------ Nome -----------------
                                Dim byIndice As Byte
                                byIndice = 0
                                sValue = reader.Value
                                ' Nome is a fixed 12-byte field. "ABC" stores 65, 66, 67 and then
                                ' nine zeros, and a longer name is cut to 12 characters.
                                For byIndice = 0 To 11
                                    If byIndice < Len(sValue) Then
                                        byDataBuffer(iCnt + byIndice) = CByte(AscW(sValue(byIndice)))
                                    Else
                                        byDataBuffer(iCnt + byIndice) = 0
                                    End If
                                Next
                                iCnt = iCnt + 12

                            Case "Tabelle"
                                ' ------------ Tabelle -----------------
                                sValue = reader.Value
                                byDataBuffer(iCnt) = CByte(Val(sValue))
                                iCnt = iCnt + 1

                            Case "Tabella"
                                sValue = reader.Value
                                ' numero della tabella composto da k lettera e poi numero
                                byDataBuffer(iCnt) = CByte(AscW(sValue(0)))
                                byDataBuffer(iCnt + 1) = CByte(AscW(sValue(1)) - AscW("0"))
                                iCnt = iCnt + 2

                            Case "Address"
                                sValue = reader.Value
                                byDataBuffer(iCnt + 0) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byDataBuffer(iCnt + 1) = CByte(Val(sValue))
                                iCnt = iCnt + 2

                            Case "Specifiche"
                                sValue = reader.Value
                                byDataBuffer(iCnt + 0) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byDataBuffer(iCnt + 1) = CByte(Val(sValue))
                                iCnt = iCnt + 2

                            Case "NrElementi"
                                sValue = reader.Value
                                ' Resetting the counter here means each Item is checked against
                                ' the NrElementi count that most recently came before it.
                                iNrItem = 0
                                byDataBuffer(iCnt) = CByte(Val(sValue))
                                iNrElementi = byDataBuffer(iCnt)
                                iCnt = iCnt + 1

                            Case "Item"
                                sValue = reader.Value
                                byDataBuffer(iCnt + 0) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byDataBuffer(iCnt + 1) = CByte(Val(sValue))
                                iNrItem = iNrItem + 1

                                ' An extra Item only shows a message. Its bytes are still written
                                ' and the return code does not change.
                                If iNrItem > iNrElementi Then
                                    MsgBox("Errore sul file dati")
                                End If
                                iCnt = iCnt + 2

                            Case "DipSwitch"
                                sValue = reader.Value
                                byDataBuffer(iCnt) = CByte(AscW(sValue(0)))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byDataBuffer(iCnt + 1) = CByte(Val(sValue))
                                ' The raw count stays in the buffer, but the Bit element reads at
                                ' most 16 values. For example, "A,20" stores 65 and 20, yet the
                                ' next Bit reads 16 values.
                                iNrBit = byDataBuffer(iCnt + 1)

                                If iNrBit > 16 Then
                                    iNrBit = 16
                                End If
                                iCnt = iCnt + 2

                            Case "Bit"
                                Dim byIndice As Byte
                                byIndice = 0
                                sValue = reader.Value
                                ' All iNrBit values come from one Bit text, with iNrBit taken from the
                                ' last DipSwitch.
                                If iNrBit <> 0 Then
                                    For byIndice = 0 To iNrBit - 1
                                        ' Each pass takes one comma-separated value. Once no comma
                                        ' is left, Substring(0) leaves the string unchanged, so
                                        ' the last value is repeated for the remaining bits.
                                        byDataBuffer(iCnt) = CByte(Val(sValue))
                                        sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                        iCnt = iCnt + 1
                                    Next
                                End If

                            ' The layout is letter, count, then count values. For example,
                            ' "B,3,1,2,3" writes 66, 3, 1, 2, 3, and the cursor advances by 5.
                            Case "Output"
                                sValue = reader.Value
                                byDataBuffer(iCnt) = CByte(AscW(sValue(0)))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                byDataBuffer(iCnt + 1) = CByte(Val(sValue))
                                Dim byNrOut As Byte = byDataBuffer(iCnt + 1)
                                iCnt = iCnt + 2
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                For iIndiceOutput = 0 To byNrOut - 1
                                    byDataBuffer(iCnt) = CByte(Val(sValue))
                                    sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                    iCnt = iCnt + 1
                                Next

                            Case "Out"
                                Dim iIndice As Integer
                                iIndice = 0
                                sValue = reader.Value
                                ' Layout: letter, one value, count iNrValoriOut, then iNrValoriOut values.
                                byDataBuffer(iCnt) = CByte(AscW(sValue(0)))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                iCnt = iCnt + 1
                                ' For example, "C,7,2,4,5" writes 67, then 7, then the count 2,
                                ' then the values 4 and 5.
                                byDataBuffer(iCnt) = CByte(Val(sValue))
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                iNrValoriOut = CInt(Val(sValue))
                                iCnt = iCnt + 1
                                byDataBuffer(iCnt) = CByte(iNrValoriOut)
                                sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                iCnt = iCnt + 1
                                For iIndice = 0 To iNrValoriOut - 1
                                    byDataBuffer(iCnt) = CByte(Val(sValue))
                                    sValue = sValue.Substring(sValue.IndexOf(",") + 1)
                                    iCnt = iCnt + 1
                                Next

                        End Select
                End Select
            Loop

            ' An exception skips this line, so iDatiInUso keeps its value from the previous call.
            iDatiInUso = iCnt - 1

        Catch e As Exception
            MsgBox("errore su" & sFileName & vbCrLf & e.Message)
            ' A failure returns 1 even if a matching Firma was already read.
            Read_DataFile = 1
        Finally
            ' If the reader constructor threw, reader is still Nothing and there is nothing to
            ' close.
            If Not reader Is Nothing Then reader.Close()
        End Try


    End Function
    ''' <summary>
    ''' Returns 0 on success and 1 if anything throws during the read.
    ''' </summary>
    Public Function Read_Firmware_File(sNomeFile As String) As Integer

        Dim reader As System.Xml.XmlTextReader
        Dim sNomeElemento As String
        Dim lLinea As Long

        Read_Firmware_File = 0



        lLinea = 0
        Try
            ' ReDim creates 65536 fresh entries on each call, which drops earlier lines. A file
            ' with more Bin texts than that throws and returns 1.
            ReDim tFirmware.tLineaHEX(65535)

            reader = New System.Xml.XmlTextReader(sNomeFile)
            reader.XmlResolver = Nothing
            sNomeElemento = ""
            Do While (reader.Read())

                Select Case reader.NodeType
                    Case Xml.XmlNodeType.Element
                        sNomeElemento = reader.Name
                        If reader.HasAttributes Then

                            ' il metodo MoveToNextAttribute legge l'attributo
                            ' nella posizione immediatamente successiva nella raccolta.
                            ' si chiude con condizione false
                            Do While reader.MoveToNextAttribute()

                                If reader.Name = "Vers_major" Then
                                    tFirmware.iVers_major = CInt(reader.Value)

                                End If

                                If reader.Name = "Vers_minor" Then
                                    tFirmware.iVers_Minor = CInt(reader.Value)

                                End If

                                If reader.Name = "Vers_release" Then
                                    tFirmware.iVers_Release = CInt(reader.Value)

                                End If
                            Loop
                        End If

                    Case Xml.XmlNodeType.Text                        'The content of the element.

                        If sNomeElemento = "Bin" Then
                            ' Each Bin text becomes one entry, so the entries stay in the order
                            ' they appear in the file.
                            tFirmware.tLineaHEX(lLinea).sBuffer = reader.Value
                            tFirmware.tLineaHEX(lLinea).sBuffer += vbCr
                            lLinea += 1
                        End If
                End Select
            Loop

        Catch e As Exception
            MsgBox("errore su " & sNomeFile & vbCrLf & e.Message)
            Read_Firmware_File = 1
        Finally
            If Not reader Is Nothing Then reader.Close()
        End Try

        ' This assignment runs after a failure as well, so lLinee counts the lines stored before
        ' the exception.
        tFirmware.lLinee = lLinea

    End Function
End Module
