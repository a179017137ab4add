' Builds the fixed-width text files that an Inter POS terminal reads from its posgenel folder. One
' method rebuilds the product file TEKURUN.DAT from rows already loaded into dataset1; the other
' rebuilds the customer file CARI.DAT from intercariler and its two index files from
' interbarkodidx and interpluidx. Both build the folder path from sPath, an optional drive colon
' and sFile, delete the data file, and reopen it with AppendText so it starts empty. Both clear
' BTBLINTERPOSIDX first, use the class-level counter sayi to number records, and show the Progress
' window for the length of the main loop.
Imports System.Data
Imports System.Data.OleDb
Imports System.IO.File
Imports System.IO.StreamWriter
Imports System.IO
Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Progress window shared by both methods: ShowProgress is called with the row count before
    ''' each main loop and HideProgress after it, so a call to ShowProgress must be matched by
    ''' HideProgress.
    ''' </summary>
    Private WithEvents Progress As frmProgress

#Region "INTER PLU --- INTER POS"


    ''' <summary>
    ''' Rebuilds TEKURUN.DAT from dataset1.Tables(0). Each record is "1", the 6-digit pluno, the
    ''' 20-wide plu, the 20-wide name, the 9-digit price, the 2-digit VAT, the 4-wide unit and the
    ''' weighed flag. BARKOD.IDX and PLUNO.IDX are kept as they are.
    ''' </summary>
    Private Sub dosyaolusturINTER_degisen(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer, ByVal sGramaj As String)
        Dim sdosyadi As String

        Dim StreamWriter1 As StreamWriter

        Dim baglanti1 As OleDbConnection
        Dim command1 As OleDbCommand

        Dim cmbbarkod As New ComboBox
        Dim sekilms As String = ""
        Dim plu, cihaz, Degeradeti, uzunluk, stokadi, stokdetayi, bolge, guncel, stokdurumu, kdv, stokgrubukodu, barkod, sonuc As String
        Dim price, fiyat, birim, tartilan, pluno
        Dim sayac As Integer
        Dim uzunlukmat As Integer

        Dim streamwriterbarkod As StreamWriter
        Dim streamwriterplu As StreamWriter
        Dim pluold As String
        Dim barkodsatir As String = ":"

        Dim stokadikisa As String


        ' A drive letter such as "C" needs a colon (sPath "C" with sFile "\INTER" gives
        ' "C:\INTER\posgenel\..."), but a terminal-server client share already forms a UNC root,
        ' so no colon is inserted and the path becomes "\\tsclient\C\INTER\posgenel\...".
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            barkodsatir = ""
        End If
        sdosyadi = yol("" & sPath & barkodsatir & sFile & "\posgenel\TEKURUN.DAT")
        Dim sdosyadibarkod As String = yol("" & sPath & barkodsatir & sFile & "\posgenel\BARKOD.IDX")
        Dim sdosyadiplu As String = yol("" & sPath & barkodsatir & sFile & "\posgenel\PLUNO.IDX")


        Dim oFI As System.IO.FileInfo
        oFI = New System.IO.FileInfo(sdosyadi)
        ' Deleting first means the later AppendText starts a fresh file rather than adding to the
        ' previous export.
        If oFI.Exists Then
            oFI.Delete()
        End If

        ' AppendText creates a missing file. The two index files are opened but only closed again,
        ' so an existing file keeps its content and a missing one is created empty.
        StreamWriter1 = AppendText(sdosyadi)
        'stokkartlari oku:
        streamwriterbarkod = AppendText(sdosyadibarkod)
        streamwriterplu = AppendText(sdosyadiplu)


        ' sayi is a class field, not a local; it is reset here and increases once per distinct
        ' pluno written.
        sayi = 0
        baglanti1 = New OleDbConnection
        baglanti1.ConnectionString = connection

        command1 = New OleDbCommand
        ' A timeout of 0 makes the command wait without limit, so a long delete on a large table
        ' is not cut off.
        command1.CommandTimeout = 0
        command1.Connection = baglanti1
        baglanti1.Open()

        ' Removes every index row with IND above 0 before the product export; the uncommitted
        ' isolation level lets the delete go ahead without waiting on readers' locks.
        command1.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED DELETE FROM BTBLINTERPOSIDX WHERE IND > 0"
        command1.ExecuteNonQuery()
        baglanti1.Close()
        baglanti1.Open()

        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "İnter Pos Değişen Stoklar Dosyası Oluşturuluyor...")
        Dim say As Integer = 0
        Dim nKdvOrani As String
        Dim sBirimCinsi1 As String

        Dim row As DataRow
        For Each row In dataset1.Tables(0).Rows
            ' Only rows priced above 0 and below 1,000,000,000 are exported, which keeps the price
            ' within the 9-digit field. A row also needs a numeric barcode to get any further.
            If row("FIYAT1") > 0 And row("FIYAT1") < 1000000000 Then
                If IsNumeric(row("sBarkod")) Then

                    barkod = Trim(row("sBarkod"))
                    Dim uz As Integer
                    If IsDBNull(row("sBarkod")) Then
                        uz = 0
                    Else
                        uz = barkod.Length
                    End If

                    ' Setting FIYAT1 to 0 here happens after the price filter, so a "P" unit row
                    ' still passes the filter but is exported with price 0 unless lFiyat supplies
                    ' the price below.
                    If (row("sBirimCinsi1") = "P") Then
                        row("FIYAT1") = 0
                    End If
                    ' For any price type other than 1, a non-zero lFiyat overrides FIYAT1. For
                    ' example, FIYAT1 12.50 and lFiyat 11.00 export 11.00, while lFiyat 0 falls
                    ' back to 12.50.
                    If sFiyattipi <> 1 Then
                        If row("lFiyat") = 0 Then
                            fiyat = row("FIYAT1")
                        Else
                            fiyat = row("lFiyat")
                        End If

                    Else
                        fiyat = row("FIYAT1")
                    End If
                    ' Barcodes shorter than 5 characters are skipped entirely and produce no
                    ' record.
                    If uz >= 5 Then

                        ' The barcode length decides the PLU. 13-, 8- and 6-digit codes and any
                        ' other length from 5 to 14 are used as-is. Exactly 5 digits are prefixed
                        ' with sGramaj and flagged weighed ("E"); for example, sGramaj "27" and
                        ' barcode "12345" give "2712345". Longer than 14 digits are cut to their
                        ' first 13.
                        If Len(barkod) = 13 Then
                            plu = barkod
                            plu = degeruzunlukkontrol(plu, 20)
                            tartilan = "H"

                        ElseIf Len(barkod) = 8 Then
                            plu = barkod
                            plu = degeruzunlukkontrol(plu, 20)
                            tartilan = "H"
                        ElseIf Len(Trim(barkod)) = 5 Then
                            plu = sGramaj
                            plu = plu & barkod
                            plu = degeruzunlukkontrol(plu, 20)
                            tartilan = "E"
                        ElseIf Len(barkod) > 14 Then
                            plu = barkod
                            plu = Strings.Left(plu, 13)
                            plu = degeruzunlukkontrol(plu, 20)
                            tartilan = "H"
                        ElseIf Len(barkod) = 6 Then
                            plu = barkod
                            plu = degeruzunlukkontrol(plu, 20)
                            tartilan = "H"
                        Else
                            plu = barkod
                            plu = degeruzunlukkontrol(plu, 20)
                            tartilan = "H"

                        End If


                        stokadi = " " & UCase(Trim(row("sAciklama").ToString()))

                        ' An empty unit defaults to "ADET" before being fitted to the 4-character
                        ' unit field.
                        birim = UCase(row("sBirimCinsi1"))
                        If birim = "" Then
                            birim = "ADET"
                        End If
                        birim = degeruzunlukkontrol(birim, 4)

                        If birim = "P" Then
                            tartilan = "P"
                        End If

                        kdv = ""
                        ' The VAT field comes from the first two characters of sKdvTipi with any
                        ' dot dropped. "18.00" gives "18", while "8.00" gives "8." and then "8",
                        ' which sayiuzunlukkontrol fills to two characters with "0".
                        kdv = kdv & sayiuzunlukkontrol(Strings.Replace(Strings.Left(row("sKdvTipi"), 2), ".", ""), 2, "0")

                        ' pluno keeps only the last 6 characters of nStokID, so IDs 1000001 and
                        ' 2000001 both become "000001".
                        pluno = UCase(Strings.Right(row("nStokID"), 6))
                        pluno = sayiuzunlukkontrol(pluno, 6, "0")

                        ' Amount in hundredths: both separators are removed, so 12.5 becomes
                        ' "1250" and 1234.5 becomes "123450" in any culture.
                        price = sayiuzunlukkontrol(FormatNumber(fiyat, 2).Replace(".", "").Replace(",", ""), 9, "0")


                        plu = degeruzunlukkontrol(Trim(plu), 20)
                        stokadi = degeruzunlukkontrol(Trim(stokadi), 20)

                        ' The hidden ComboBox serves as a set of pluno values already written. The
                        ' first row with a given pluno wins, and later rows sharing it, such as
                        ' the colliding IDs above, are dropped.
                        If Not cmbbarkod.Items.Contains(pluno) Then
                            sayi = sayi + 1
                            sekilms = sayiuzunlukkontrol(sayi, 6, "0")
                            ' The weighed flag "P" is taken from the trimmed raw sBirimCinsi1
                            ' column rather than from the width-fitted birim value.
                            If Trim(row("sBirimCinsi1").ToString()) = "P" Then
                                tartilan = "P"
                            End If

                            ' The record order is the leading "1", pluno, plu, name, price, VAT,
                            ' unit and weighed flag, with no separators, so each field's width
                            ' fixes the column positions.
                            StreamWriter1.WriteLine(1 & pluno & plu & stokadi & price & kdv & birim & tartilan)

                            cmbbarkod.Items.Add(pluno)
                        End If


                    End If

                End If
            End If
            say = say + 1
        Next

        baglanti1.Close()
        StreamWriter1.Close()
        streamwriterbarkod.Close()
        streamwriterplu.Close()

        ' The ComboBox is never placed on a form, so it is cleared and disposed here once the
        ' duplicate check is done.
        cmbbarkod.Items.Clear()
        cmbbarkod.Dispose()
        cmbbarkod = Nothing

        Progress.HideProgress()

    End Sub

    ''' <summary>
    ''' Rebuilds the customer file and its two index files, writing one CARI.DAT record for each
    ''' customer that is not at or over its credit limit, and recording each written record's line
    ''' number in BTBLINTERPOSIDX.
    ''' </summary>
    Private Sub dosyaolusturINTER_cariler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer, ByVal sKasa As String)

        Dim sayac As Integer
        Dim sahis As String
        Dim teslimal As String
        Dim pluyeni As String = ""
        Dim pluold As String
        Dim barkod As String = ""
        Dim Degeradeti
        Dim stokadi As String
        Dim stokakodu
        Dim fatkismi As String
        Dim bolge As String
        Dim bulunan As String
        Dim dil As String
        Dim kisim
        Dim firmadetay As String = ""


        Dim Degeradeti2
        Dim firma_id As String

        Dim streamwriter1 As StreamWriter
        Dim streamwriterplu As StreamWriter
        Dim streamwriterbarkod As StreamWriter

        Dim sdosyadi As String
        Dim sdosyadibarkod As String
        Dim sdosyadiplu As String
        Dim ds As DataSet
        Dim baglanti As OleDbConnection
        Dim command As OleDbCommand
        Dim row As DataRow
        Dim ehliyetno As String = "1"
        Dim OzelIskontosu As String = ""
        Dim anapara As String = ""
        Dim firmaid As String = ""
        Dim sAciklama1 As String = ""
        Dim sAdres1 As String = ""
        Dim sAdres2 As String = ""
        Dim row2 As String = ""
        Dim uzsatir As String = ""
        Dim oran As String = ""
        Dim stokadi2 As String = ""
        Dim stokdetayi As String = ""
        Dim stokkodu As String = ""
        Dim aciklama As String = ""
        Dim carino As String = ""
        Dim Sonuc As String = ""
        Dim sonuc2 As String = ""
        Dim sonuc3 As String = ""
        Dim carisozlesme As String = ""
        Dim carisozlesme2 As String = ""
        Dim carisozlesme3 As String = ""
        Dim limitvade As String = ""
        Dim cDil As String = ""
        Dim cSehir As String = ""
        Dim cPostaKodu As String = ""
        Dim cVergiDairesi As String = ""
        Dim cVergiNo As String = ""
        Dim Stringmat As String = ""
        Dim bolgekodu As String = ""
        Dim f As String = ""
        Dim verigonder As String = ""
        Dim cBakiye As String = ""
        Dim sonBakiye As String = ""
        Dim adres As String = ""
        Dim adres2 As String = ""
        Dim icerik As String = ""
        Dim nBaslangicBakiyesi
        Dim nCalisanID As String = ""
        Dim cKod As String = ""
        Dim cHizmet As String = ""
        Dim cTur As String = ""
        Dim sOzelNot1 As String = ""
        Dim nFaturaBasimAdedi As String = ""
        Dim batchno As String = ""
        Dim etiket1 As String = ""
        Dim kod As String = ""
        Dim plu As String = ""
        Dim barkodun As String = ""
        Dim plu2 As String = ""
        Dim minstok As String = ""
        Dim Satir As String = ""

        Dim sonadres As String = ""
        Dim sonadres2 As String = ""
        Dim appcari As String = ""

        Dim sNot As String = ""
        Dim carikod As String = ""
        Dim sBanka As String = ""
        Dim sKisiyeKredi As String = ""
        Dim sKartlistesineEkle As String = ""

        Dim nBonusTutar As String = ""

        Dim sMenu As String = ""
        Dim sKrediKarti As String = ""
        Dim cRumuz As String = ""
        Dim barkodsatir As String = ":"


        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            barkodsatir = ""
        End If
        sdosyadi = yol("" & sPath & barkodsatir & sFile & "\posgenel\CARI.DAT")
        sdosyadibarkod = yol("" & sPath & barkodsatir & sFile & "\posgenel\CARINO.IDX")
        sdosyadiplu = yol("" & sPath & barkodsatir & sFile & "\posgenel\CARIKOD.IDX")

        ' For the "Escort" register type, all three files go into the DATA subfolder of posgenel
        ' instead of posgenel itself.
        If sKasa = "Escort" Then
            sdosyadi = yol("" & sPath & barkodsatir & sFile & "\posgenel\DATA\CARI.DAT")
            sdosyadibarkod = yol("" & sPath & barkodsatir & sFile & "\posgenel\DATA\CARINO.IDX")
            sdosyadiplu = yol("" & sPath & barkodsatir & sFile & "\posgenel\DATA\CARIKOD.IDX")
        End If

        Dim oFI As System.IO.FileInfo
        oFI = New System.IO.FileInfo(sdosyadi)
        If oFI.Exists Then
            oFI.Delete()
        End If

        Dim oFIbarkod As System.IO.FileInfo
        oFIbarkod = New System.IO.FileInfo(sdosyadibarkod)
        If oFIbarkod.Exists Then
            oFIbarkod.Delete()
        End If

        Dim oFIplu As System.IO.FileInfo
        oFIplu = New System.IO.FileInfo(sdosyadiplu)
        If oFIplu.Exists Then
            oFIplu.Delete()
        End If

        streamwriter1 = AppendText(sdosyadi)

        'stokkartlari oku:
        streamwriterbarkod = AppendText(sdosyadibarkod)
        streamwriterplu = AppendText(sdosyadiplu)


        sayi = 0
        baglanti = New OleDbConnection
        baglanti.ConnectionString = connection

        command = New OleDbCommand
        command.CommandTimeout = 0
        command.Connection = baglanti
        baglanti.Open()

        ' Unlike the product export, which deletes only rows with IND above 0, this empties the
        ' whole index table before customer rows are inserted.
        command.CommandText = "TRUNCATE TABLE BTBLINTERPOSIDX "
        command.ExecuteNonQuery()
        baglanti.Close()
        baglanti.Open()

        ds = New DataSet
        ds = intercariler()
        ' sayi starts at 1 here, so the first written customer gets SATIR "000001", matching its
        ' line number in CARI.DAT.
        sayi = 1

        Progress.ShowProgress(ds.Tables(0).Rows.Count, KeyCode.Sorgu_sDil("Cari Dosyası Oluşturuluyor...", KeyCode.sDil))

        Dim say As Integer = 0

        For Each row In ds.Tables(0).Rows

            ' The credit limit is normalised in the row itself so that the comparison with lBakiye
            ' further down works on a number.
            row("lKrediLimiti") = sorgu_sayi(row("lKrediLimiti"), 0)

            barkod = degeruzunlukkontrol(Trim(row("sKodu").ToString()), 20)
            stokadi2 = degeruzunlukkontrol(Trim(row("sAciklama")).ToString(), 20)
            sAdres1 = degeruzunlukkontrol(Trim(row("sAdres1").ToString()), 60)
            cVergiDairesi = degeruzunlukkontrol(Trim(row("sVergiDairesi").ToString()), 15)
            cVergiNo = degeruzunlukkontrol(Trim(row("sVergiNo").ToString()), 15)
            OzelIskontosu = sayiuzunlukkontrol(CInt(row("nOzelIskontosu")), 2, "0")

            ' A blank sEhliyetNo becomes "1" and a numeric one is used as an integer. Any other
            ' value leaves ehliyetno unchanged, so it keeps the previous customer's value, or "1"
            ' for the first row.
            If Trim(row("sEhliyetNo")) = "" Then
                ehliyetno = sayiuzunlukkontrol_deger("1", 2, "0")
            ElseIf IsNumeric(row("sEhliyetNo")) Then
                ehliyetno = sayiuzunlukkontrol_deger(CInt(row("sEhliyetNo")), 2, "0")
            End If
            carisozlesme = degeruzunlukkontrol("C", 20)

            uzsatir = sayiuzunlukkontrol(sayi, 6, "0")
            firmaid = ""
            firmadetay = Trim(row("nFirmaID"))
            firmaid = sayiuzunlukkontrol(firmadetay, 6, "0")

            ' A customer with a positive credit limit whose balance has reached it is left out of
            ' the file and the index table. For example, limit 500 with balance 600 is skipped,
            ' limit 500 with balance 200 is written, and a limit of 0 is always written.
            If sorgu_sayi(row("lKrediLimiti"), 0) > 0 And sorgu_sayi(row("lBakiye"), 0) >= row("lKrediLimiti") Then
                'Markette Acik Cari Bakiyesi Kadar Kredi Olan
            Else 'Fazlası Varsa Bunlara

                ' The fixed-width record is "1", the 6-character firm ID, code, name, address, tax
                ' office, tax number, 2-digit discount, 2-digit ehliyetno, then "C" padded with
                ' spaces.
                streamwriter1.WriteLine("1" & firmaid & barkod & stokadi2 & sAdres1 & cVergiDairesi & cVergiNo & OzelIskontosu & ehliyetno & "C                   ")

                command.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO  BTBLINTERPOSIDX (BARKOD, PLU, SATIR) VALUES     (?, ?, ?)"
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@BARKOD", barkod)
                ' PLU stores the untrimmed-width nFirmaID text from firmadetay, not the
                ' zero-filled firmaid written to the file.
                command.Parameters.AddWithValue("@PLU", firmadetay)
                command.Parameters.AddWithValue("@SATIR", uzsatir)
                command.ExecuteNonQuery()

                ' sayi advances only for written customers, so skipped rows leave no gap in SATIR.
                ' With three customers where the second is skipped, SATIR values are 000001 and
                ' 000002.
                sayi = sayi + 1

                say = say + 1
            End If

        Next

        baglanti.Close()

        streamwriter1.Close()

        Progress.HideProgress()

        ' Both index files are filled only after the loop has inserted every index row and
        ' CARI.DAT has been closed. The rows from interbarkodidx go into CARIKOD.IDX as a
        ' 20-character code followed by the second column.
        ds = interbarkodidx()


        For Each row In ds.Tables(0).Rows
            stokakodu = row.Item(0)

            kisim = row.Item(1)

            streamwriterplu.WriteLine(degeruzunlukkontrol(stokakodu, 20) & kisim)

        Next

        streamwriterplu.Close()


        'pluyaz:
        ds = interpluidx()

        For Each row In ds.Tables(0).Rows
            stokakodu = Trim(row.Item(0))
            kisim = row.Item(1)

            streamwriterbarkod.WriteLine(sayiuzunlukkontrol(stokakodu, 6, "0") & kisim)

        Next
        streamwriterbarkod.Close()

    End Sub


#End Region

End Class
