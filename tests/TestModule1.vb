' Job 1 e 2: lettura del file dati e del file firmware (Module1).
Public Class TestModule1

    Private Function ScriviFile(sTesto As String) As String
        ' Each call creates a new temp file, which is left in place.
        Dim sNome As String = Path.GetTempFileName()
        File.WriteAllText(sNome, sTesto)
        Return sNome
    End Function

    <Fact>
    Public Sub FileDati_Completo()
        Dim sNome = ScriviFile("<Dati><Firma>LANTAFEN</Firma><Versione>3,7</Versione>" &
            "<MasterKey>1,2,3,4</MasterKey><ID>5,6</ID><Nome>Cancello</Nome><Tabelle>1</Tabelle>" &
            "<Tabella>K2</Tabella><Address>16,32</Address><Specifiche>7,8</Specifiche>" &
            "<NrElementi>2</NrElementi><Item>9,10</Item><Item>11,12</Item><DipSwitch>D,3</DipSwitch>" &
            "<Bit>1,0,1</Bit><Output>O,2,5,6</Output><Out>U,4,2,7,8</Out></Dati>")

        Assert.Equal(0, Module1.Read_DataFile(sNome))

        ' Expected layout: the version, key and ID numbers as bytes, then "Cancello" followed by
        ' four zeros (12 bytes). Letters in Tabella, DipSwitch, Output and Out are stored as their
        ' character codes, followed by the numbers. That is 46 bytes in all.
        Dim byAttesi As Byte() = {3, 7, 1, 2, 3, 4, 5, 6,
            AscW("C"), AscW("a"), AscW("n"), AscW("c"), AscW("e"), AscW("l"), AscW("l"), AscW("o"), 0, 0, 0, 0,
            1, AscW("K"), 2, 16, 32, 7, 8, 2, 9, 10, 11, 12, AscW("D"), 3, 1, 0, 1,
            AscW("O"), 2, 5, 6, AscW("U"), 4, 2, 7, 8}
        Assert.Equal(byAttesi, Module1.byDataBuffer.Take(byAttesi.Length).ToArray())
        ' iDatiInUso is the index of the last byte written, 45 here, not a count.
        Assert.Equal(byAttesi.Length - 1, Module1.iDatiInUso)
        ' Each version number comes out with a leading space: 3,7 becomes " 3. 7".
        Assert.Equal(" 3. 7", Module1.sVersione)
    End Sub

    <Fact>
    Public Sub FileDati_Firma()
        ' un'altra firma dà 2, nessuna firma dà 1
        Assert.Equal(2, Module1.Read_DataFile(ScriviFile("<Dati><Firma>ALTRA</Firma></Dati>")))
        ' A version with no signature still gives 1.
        Assert.Equal(1, Module1.Read_DataFile(ScriviFile("<Dati><Versione>1,2</Versione></Dati>")))
    End Sub

    <Fact>
    Public Sub FileDati_Illeggibile()
        Using chiudi As New cls_ChiudiMessaggi
            ' A missing file gives 1. The following check requires that iChiusi rose, so the
            ' failure went through the helper.
            Assert.Equal(1, Module1.Read_DataFile(Path.Combine(Path.GetTempPath(), "nessun_file_galrenia.xml")))
            Assert.True(chiudi.iChiusi > 0)
            ' un valore fuori da 0..255 dopo una firma giusta: la lettura fallisce
            Assert.Equal(1, Module1.Read_DataFile(ScriviFile("<Dati><Firma>LANTAFEN</Firma><Versione>300,1</Versione></Dati>")))
        End Using
    End Sub

    <Fact>
    Public Sub FileDati_TroppiItem()
        Using chiudi As New cls_ChiudiMessaggi
            Dim sNome = ScriviFile("<Dati><Firma>LANTAFEN</Firma><NrElementi>1</NrElementi>" &
                                   "<Item>1,2</Item><Item>3,4</Item></Dati>")
            ' NrElementi says 1, yet both Items are stored and the result is still 0: the buffer
            ' holds 1, 1, 2, 3, 4 and iDatiInUso is 4.
            Assert.Equal(0, Module1.Read_DataFile(sNome))
            Assert.True(chiudi.iChiusi > 0)
        End Using
        Assert.Equal(New Byte() {1, 1, 2, 3, 4}, Module1.byDataBuffer.Take(5).ToArray())
        Assert.Equal(4, Module1.iDatiInUso)
    End Sub

    <Fact>
    Public Sub FileDati_OutSenzaValori()
        Using New cls_ChiudiMessaggi
            ' Out with zero values stores only 'U', 4, 0, so Tabelle's 9 follows at index 3.
            Assert.Equal(0, Module1.Read_DataFile(ScriviFile("<Dati><Firma>LANTAFEN</Firma><Out>U,4,0</Out><Tabelle>9</Tabelle></Dati>")))
        End Using
        Assert.Equal(New Byte() {AscW("U"), 4, 0, 9}, Module1.byDataBuffer.Take(4).ToArray())
        Assert.Equal(3, Module1.iDatiInUso)
    End Sub

    <Fact>
    Public Sub FileFirmware()
        ' Three Bin lines give lLinee 3. Each line is kept as written plus a trailing vbCr, even
        ' the short ":0400".
        Dim sNome = ScriviFile("<Firmware Vers_major=""2"" Vers_minor=""5"" Vers_release=""11"">" &
                               "<Bin>:10000000AB</Bin><Bin>:00000001FF</Bin><Bin>:0400</Bin></Firmware>")

        Assert.Equal(0, Module1.Read_Firmware_File(sNome))
        Assert.Equal(2, Module1.tFirmware.iVers_major)
        Assert.Equal(5, Module1.tFirmware.iVers_Minor)
        Assert.Equal(11, Module1.tFirmware.iVers_Release)
        Assert.Equal(3L, Module1.tFirmware.lLinee)
        Assert.Equal(":10000000AB" & vbCr, Module1.tFirmware.tLineaHEX(0).sBuffer)
        Assert.Equal(":0400" & vbCr, Module1.tFirmware.tLineaHEX(2).sBuffer)
        ' il file non resta aperto
        Using New FileStream(sNome, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    <Fact>
    Public Sub FileFirmware_VersioneNonNumerica()
        Using chiudi As New cls_ChiudiMessaggi
            ' A non-numeric Vers_major makes the read return 1.
            Assert.Equal(1, Module1.Read_Firmware_File(ScriviFile("<Firmware Vers_major=""x""><Bin>:00</Bin></Firmware>")))
            Assert.True(chiudi.iChiusi > 0)
        End Using
    End Sub

End Class
