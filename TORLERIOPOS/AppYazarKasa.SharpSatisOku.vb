' Imports end-of-day sales files written by cash registers and opens report forms. SHARP_GUNSONU
' and HUGIN_GUNSONU check for the export files and pass each one they find to SHARP_satisoku_EAN
' (82-character barcode lines) or SHARP_satisoku_PLU (71-character PLU lines). Both readers make
' two passes over a file. The first pass counts lines of the expected length for a wait dialog.
' The second parses each such line into unit price, quantity and amount and writes it through
' intersatiskayit as record type 3, then closes the batch with a type 9 record and a type 11
' record that carry the summed amount. The INTER_ciro methods fill selection forms and show report
' forms built from the intercirosaatlik, intercirokasiyer and intercirokdv data sets.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports TORLERIO_POS.brkdutil
Imports System.IO
Imports DevExpress.XtraEditors
Imports TORLERIO_POS.KeyCode
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraCharts
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class AppYazarKasa
    Dim tarih2 As Object
    ''' <summary>
    ''' Writes one sale record per 82-character line of dosya, then the two closing records.
    ''' File.OpenText throws if the file is missing, which is why the callers check Exists first.
    ''' sGramaj is the three-character barcode prefix that selects the 5-character stock code.
    ''' nStatus and sKullanici go unchanged into every intersatiskayit call.
    ''' </summary>
    Sub SHARP_satisoku_EAN(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String)

        status = False
        Dim cmd As OleDb.OleDbCommand
        Dim cn As OleDb.OleDbConnection
        Dim dlgmsg As brkdutil.WaitDlgFrm
        Dim cspos As String
        Dim sbsiz As String
        Dim nsutar As String
        Dim nadet As String
        Dim nsrn As String
        Dim sgck As String
        Dim ccm As Decimal
        Dim bdtoplam As Decimal
        Dim tbm As Decimal
        Dim bdtutar As Decimal
        Dim sHarTip As String
        Dim nekdipret As Boolean
        Dim nindirimfisi As Boolean
        Dim nvdorn As Boolean
        Dim sIS_tip As String
        Dim nStokID As Integer
        Dim sCins As String
        Dim sBarkod As String
        Dim sAciklama As String
        Dim dTutar As Decimal
        Dim nIskonto As Decimal
        Dim nBrutTutar As Decimal
        Dim nIskontolar As Decimal
        Dim nMarj As Decimal
        Dim nSayac As Integer
        Dim byt As Byte()
        Dim sEan2 As String
        Dim nsay As Integer
        Dim ssbarno As String
        Dim PATH1 As String
        Dim nDid As Integer
        Dim nDsrs As Integer
        Dim nDkdv As String
        Dim nDislmtarih1 As String
        Dim nDislmtarih2 As String
        Dim nFsrs As Integer
        Dim Din As String
        Dim nArtikel As String
        Dim sSay As String
        Dim sIsme As String
        Dim nParami As String
        Dim objFullFilePath2 As System.IO.StreamReader
        Dim objFile As System.IO.StreamReader
        PATH1 = dosya

        ' Two independent readers are opened on the same file. objFile serves only the counting
        ' pass, and objFullFilePath2 starts again from the top for parsing.
        objFullFilePath2 = System.IO.File.OpenText(PATH1)
        objFile = System.IO.File.OpenText(PATH1)
        sIS_tip = ""
        nsrn = ""
        sSay = ""
        sbsiz = 0
        cspos = ""
        nDid = 0
        nDkdv = "P"
        nDsrs = 0
        ' These defaults are replaced only when a valid line is processed. If no line is 82
        ' characters long, the closing records are written with these dates and with empty
        ' sIS_tip, nsrn and cspos.
        nDislmtarih1 = "01/01/1900"
        nDislmtarih2 = "01/01/1900"
        sEan2 = ""
        nFsrs = 3
        nStokID = 0
        sCins = ""
        sBarkod = ""
        sAciklama = ""
        nsutar = ""
        nadet = ""
        dTutar = 0
        nIskontolar = 0
        ccm = 0
        tbm = 0
        sIsme = "TOP"
        nIskonto = 0
        nMarj = 0
        bdtoplam = 0
        sHarTip = "01"
        nParami = "NAK"
        nBrutTutar = 0
        nekdipret = True
        nvdorn = False
        nindirimfisi = False
        bdtutar = 0
        nSayac = 0
        nsay = 0

        ' Counts only lines of exactly 82 characters, so the wait dialog shows how many sale lines
        ' will be parsed. nSayac counts the same lines and appears only in the error message.
        Do While objFile.Peek() > -1
            Din = objFile.ReadLine()
            Try
                If Len(Din) = 82 Then
                    nsay = nsay + 1
                    nSayac = nSayac + 1
                End If
            Catch ex As Exception
                DevExpress.XtraEditors.XtraMessageBox.Show(dosya.ToString & KeyCode.Sorgu_sDil("Isimli Dosyada ", KeyCode.sDil) & nSayac & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        Loop
        objFile.Close()
        dlgmsg = New brkdutil.WaitDlgFrm("Toplam Satır :" & nsay)
        ' From here nsay numbers every physical line, including those skipped for their length.
        ' For example, a header line of another length makes the first sale line number 2, and
        ' that number becomes nsrn and appears in error messages.
        nsay = 0
        cmd = New OleDb.OleDbCommand
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = AppYazarKasa.connection
        cmd.CommandTimeout = 0
        cmd.Connection = cn
        Do While objFullFilePath2.Peek() > -1
            nsay = nsay + 1
            nArtikel = objFullFilePath2.ReadLine
            Try
                If Len(nArtikel) = 82 Then
                    ' The text is round-tripped through UTF-7, and then each listed character is
                    ' replaced by a Turkish letter. Each replacement is one character for one
                    ' character, so the line stays 82 long and the fixed column offsets below stay
                    ' valid.
                    byt = System.Text.Encoding.UTF7.GetBytes(nArtikel)
                    nArtikel = System.Text.Encoding.UTF7.GetString(byt)
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "€", "Ç")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "¦", "Ğ")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "˜", "İ")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, ChrW(&H9E), "Ş")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "š", "Ü")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "™", "Ö")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "‡", "ç")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "§", "ğ")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "i", "i")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "Ÿ", "ş")
                    nArtikel = Microsoft.VisualBasic.Replace(nArtikel, ChrW(&H81), "ü")
                    nDid = 1
                    sIS_tip = "D" & nDid
                    cspos = kasa
                    ' Today() and Now become current-culture strings because the variables are
                    ' Strings. They are set on every valid line, so the closing records carry the
                    ' values from the last one.
                    nDislmtarih1 = Today()
                    nDislmtarih2 = Now
                    sSay = nsay
                    Dim xbarkod, xgramaj As String
                    ' The barcode field is columns 0 to 13, trimmed. Leading spaces are removed
                    ' before the prefix is read, and a trimmed value shorter than 14 characters
                    ' makes Substring(1, 13) throw, so the line is reported and skipped.
                    xbarkod = Trim(nArtikel.Substring(0, 14))
                    xgramaj = sGramaj
                    ' Picks the stock code from the first three barcode characters. A prefix equal
                    ' to sGramaj gives 5 characters from offset 3, 500 gives 6 characters from
                    ' offset 7, 100 gives 8 characters from offset 6, and other prefixes give 13
                    ' characters from offset 1. Comparing
                    ' with 100 and 500 converts the prefix to a number, and And evaluates every
                    ' part, so a non-numeric prefix throws and the line is reported and skipped.
                    If Trim(xbarkod.Substring(0, 3)) <> xgramaj And Trim(xbarkod.Substring(0, 3)) <> 100 And Trim(xbarkod.Substring(0, 3)) <> 500 Then
                        ' Example: the field "08690000012345" has prefix "086" and yields
                        ' "8690000012345".
                        sBarkod = Trim(xbarkod.Substring(1, 13))
                    ElseIf Trim(xbarkod.Substring(0, 3)) = xgramaj Then
                        ' Example: with sGramaj "270", the field "2701234500125" yields "12345".
                        sBarkod = Trim(xbarkod.Substring(3, 5))
                    ElseIf Trim(xbarkod.Substring(0, 3)) = 500 Then
                        sBarkod = Trim(xbarkod.Substring(7, 6))
                    ElseIf Trim(xbarkod.Substring(0, 3)) = 100 Then
                        sBarkod = Trim(xbarkod.Substring(6, 8))
                    ElseIf Trim(xbarkod.Substring(0, 3)) = 4 Then
                        sBarkod = Trim(xbarkod.Substring(2, 11))
                    End If
                    nStokID = KeyCode.sorgu_nStokID(sBarkod)
                    ' Keeps at most the last six digits of the looked-up stock ID: 1234567 becomes
                    ' 234567, and shorter IDs are unchanged.
                    nStokID = Microsoft.VisualBasic.Right(nStokID.ToString, 6)
                    sCins = sBarkod
                    sAciklama = Trim(nArtikel.Substring(44, 16))
                    ' Unit price is columns 72 to 76 for the whole part and 77 to 79 for the
                    ' fraction. Example: "00012" and "500" give "00012.500", which parses to 12.5.
                    sgck = Trim(nArtikel.Substring(72, 5))
                    ssbarno = Trim(nArtikel.Substring(77, 3))
                    nsutar = sgck
                    nsutar &= "."
                    nsutar &= ssbarno
                    ' Line amount is columns 62 to 69 plus the two decimals in columns 70 and 71.
                    ' Example: "00000025" and "00" give 25.00.
                    nadet = Trim(nArtikel.Substring(62, 8))
                    nadet &= "."
                    nadet &= Trim(nArtikel.Substring(70, 2))
                    ' The "." joined above is read as the decimal point whatever the culture.
                    nsutar = Decimal.Parse(nsutar, Globalization.CultureInfo.InvariantCulture)
                    ' Quantity is the amount divided by the unit price: 25.00 / 12.5 = 2, and
                    ' dTutar rebuilds 12.5 × 2 = 25. With amount 10 and price 3, the quantity is
                    ' 3.3333333333333333333333333333 and dTutar is 9.9999999999999999999999999999.
                    ' A zero price throws DivideByZeroException, and the line is reported and
                    ' skipped. nsutar and nadet are Strings, so the parsed values pass through
                    ' current-culture text and back, and the same culture is used both ways.
                    nadet = Decimal.Parse(nadet, Globalization.CultureInfo.InvariantCulture) / nsutar
                    dTutar = CDec(nsutar) * CDec(nadet)
                    ccm = nadet
                    tbm = dTutar
                    nFsrs = 3
                    ' Running total of the rebuilt line amounts, written into both closing
                    ' records.
                    bdtoplam = bdtoplam + tbm
                    bdtutar = 0
                    ' Sale type comes from columns 15 and 16, just past the barcode field.
                    sHarTip = Trim(nArtikel.Substring(15, 2))
                    sMagaza = sMagaza
                    ' The record number is the physical line number, not a count of written
                    ' records.
                    nsrn = nsay
                    nDkdv = "P"
                    ' Writes the sale line as record type 3 with the quantity and amount.
                    ' CInt(False) passes 0 for nindirimfisi.
                    intersatiskayit(sIS_tip, nsrn, nDkdv, nDsrs, nDislmtarih1, nDid, sbsiz, sMagaza, nFsrs, nStokID, sCins, sEan2, KeyCode.sSaticiRumuzu, cspos, "", 0, nsutar, ccm, tbm, "", 0, 0, nadet, dTutar, sHarTip, bdtutar, 0, nDislmtarih2, nStatus, sKullanici, CInt(nindirimfisi), 1)
                End If
            Catch
                ' Any failure on the line (a non-numeric prefix, a short barcode, an unparsable
                ' number, a zero price or an exception from intersatiskayit) shows the file name
                ' and physical line number, and the loop continues with the next line.
                DevExpress.XtraEditors.XtraMessageBox.Show(dosya.ToString & KeyCode.Sorgu_sDil("İsimli Dosyada ", KeyCode.sDil) & nsay & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        Loop
        objFullFilePath2.Close()
        dlgmsg.Close()
        nParami = "N"
        nBrutTutar = bdtoplam
        nFsrs = 9
        ' Record type 9 closes the batch with nParami "N" and the summed amount as both gross and
        ' total. Its identifying fields are those of the last valid line.
        intersatiskayit(sIS_tip, nsrn, nDkdv, nDsrs, nDislmtarih1, nDid, sbsiz, sMagaza, nFsrs, 0, "", sEan2, KeyCode.sSaticiRumuzu, cspos, nParami, nBrutTutar, 0, 0, 0, "", 0, 0, 0, 0, "", 0, bdtoplam, nDislmtarih2, nStatus, sKullanici, CInt(nindirimfisi), 1) ' totale yones
        nFsrs = 11
        nekdipret = True
        ' Record type 11 follows the total record. CInt(True) is -1 in Visual Basic, so the last
        ' argument here is -1, while the sale lines pass 1.
        intersatiskayit(sIS_tip, nsrn, nDkdv, nDsrs, nDislmtarih1, nDid, sbsiz, sMagaza, nFsrs, 0, "", sEan2, KeyCode.sSaticiRumuzu, cspos, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, bdtoplam, nDislmtarih2, nStatus, sKullanici, CInt(nindirimfisi), CInt(nekdipret))
        nFsrs = 3
        bdtoplam = 0

    End Sub
    ''' <summary>
    ''' Same flow as SHARP_satisoku_EAN for 71-character lines keyed by a 6-character PLU code.
    ''' Records are tagged "D2" instead of "D1".
    ''' </summary>
    Sub SHARP_satisoku_PLU(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String)
        status = False
        Dim cmd As OleDb.OleDbCommand
        Dim cn As OleDb.OleDbConnection
        Dim dlgmsg As brkdutil.WaitDlgFrm
        Dim cspos As String
        Dim sbsiz As String
        Dim nsutar As String
        Dim nadet As String
        Dim nsrn As String
        Dim sgck As String
        Dim ccm As Decimal
        Dim bdtoplam As Decimal
        Dim tbm As Decimal
        Dim bdtutar As Decimal
        Dim sHarTip As String
        Dim nekdipret As Boolean
        Dim nindirimfisi As Boolean
        Dim nvdorn As Boolean
        Dim sIS_tip As String
        Dim nStokID As Integer
        Dim sCins As String
        Dim sBarkod As String
        Dim sAciklama As String
        Dim dTutar As Decimal
        Dim nIskonto As Decimal
        Dim nBrutTutar As Decimal
        Dim nIskontolar As Decimal
        Dim nMarj As Decimal
        Dim nSayac As Integer
        Dim byt As Byte()
        Dim sEan2 As String
        Dim nsay As Integer
        Dim ssbarno As String
        Dim PATH1 As String
        Dim nDid As Integer
        Dim nDsrs As Integer
        Dim nDkdv As String
        Dim nDislmtarih1 As String
        Dim nDislmtarih2 As String
        Dim nFsrs As Integer
        Dim Din As String
        Dim nArtikel As String
        Dim sSay As String
        Dim sIsme As String
        Dim nParami As String
        Dim objFullFilePath2 As System.IO.StreamReader
        Dim objFile As System.IO.StreamReader
        PATH1 = dosya

        objFullFilePath2 = System.IO.File.OpenText(PATH1)
        objFile = System.IO.File.OpenText(PATH1)
        sIS_tip = ""
        nsrn = ""
        sSay = ""
        sbsiz = 0
        cspos = ""
        nDid = 0
        nDkdv = "P"
        nDsrs = 0
        nDislmtarih1 = "01/01/1900"
        nDislmtarih2 = "01/01/1900"
        sEan2 = ""
        nFsrs = 3
        nStokID = 0
        sCins = ""
        sBarkod = ""
        sAciklama = ""
        nsutar = ""
        nadet = ""
        dTutar = 0
        nIskontolar = 0
        ccm = 0
        tbm = 0
        sIsme = "TOP"
        nIskonto = 0
        nMarj = 0
        bdtoplam = 0
        sHarTip = "01"
        nParami = "NAK"
        nBrutTutar = 0
        nekdipret = True
        nvdorn = False
        nindirimfisi = False
        bdtutar = 0
        nSayac = 0
        nsay = 0

        Do While objFile.Peek() > -1
            Din = objFile.ReadLine()
            Try
                ' The count includes lines whose PLU is 65 or more, which the second pass skips
                ' silently, so the dialog total can exceed the number of records written.
                If Len(Din) = 71 Then
                    nsay = nsay + 1
                    nSayac = nSayac + 1
                End If
            Catch ex As Exception
                DevExpress.XtraEditors.XtraMessageBox.Show(dosya.ToString & KeyCode.Sorgu_sDil("Isimli Dosyada ", KeyCode.sDil) & nSayac & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        Loop
        objFile.Close()
        dlgmsg = New brkdutil.WaitDlgFrm("Toplam Satır :" & nsay)
        nsay = 0
        cmd = New OleDb.OleDbCommand
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = AppYazarKasa.connection
        cmd.CommandTimeout = 0
        cmd.Connection = cn
        Do While objFullFilePath2.Peek() > -1
            nsay = nsay + 1
            nArtikel = objFullFilePath2.ReadLine
            Try
                If Len(nArtikel) = 71 Then
                    Dim zbarkod As String
                    zbarkod = Trim(nArtikel.Substring(0, 6))
                    ' Comparing the String with 65 converts it to a number. "000012" (12) is
                    ' processed, "000070" is skipped without a message, and a blank or non-numeric
                    ' code throws and is reported.
                    If zbarkod < 65 Then
                        byt = System.Text.Encoding.UTF7.GetBytes(nArtikel)
                        nArtikel = System.Text.Encoding.UTF7.GetString(byt)
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "€", "Ç")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "¦", "Ğ")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "˜", "İ")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, ChrW(&H9E), "Ş")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "š", "Ü")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "™", "Ö")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "‡", "ç")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "§", "ğ")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "i", "i")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, "Ÿ", "ş")
                        nArtikel = Microsoft.VisualBasic.Replace(nArtikel, ChrW(&H81), "ü")
                        nDid = 2
                        sIS_tip = "D" & nDid
                        cspos = kasa
                        nDislmtarih1 = Today()
                        nDislmtarih2 = Now
                        sSay = nsay
                        ' The trimmed PLU text, leading zeros included, is used as the barcode for
                        ' the stock lookup and as sCins.
                        sBarkod = zbarkod
                        nStokID = KeyCode.sorgu_nStokID(sBarkod)
                        nStokID = Microsoft.VisualBasic.Right(nStokID.ToString, 6)
                        sCins = sBarkod
                        sAciklama = Trim(nArtikel.Substring(34, 16))
                        ' Unit price is columns 61 to 65, then a point, then columns 67 to 69;
                        ' column 66 is not read. The amount comes from columns 51 to 58 and 59 to
                        ' 60. Quantity and dTutar are then derived as in the EAN reader: amount ÷
                        ' price and price × quantity.
                        sgck = Trim(nArtikel.Substring(61, 5))
                        ssbarno = Trim(nArtikel.Substring(67, 3))
                        nsutar = sgck
                        nsutar &= "."
                        nsutar &= ssbarno
                        nadet = Trim(nArtikel.Substring(51, 8))
                        nadet &= "."
                        nadet &= Trim(nArtikel.Substring(59, 2))
                        nsutar = Decimal.Parse(nsutar, Globalization.CultureInfo.InvariantCulture)
                        nadet = Decimal.Parse(nadet, Globalization.CultureInfo.InvariantCulture) / nsutar
                        dTutar = CDec(nsutar) * CDec(nadet)
                        ccm = nadet
                        tbm = dTutar
                        nFsrs = 3
                        bdtoplam = bdtoplam + tbm
                        bdtutar = 0
                        ' Sale type comes from columns 7 and 8, just after the PLU field.
                        sHarTip = Trim(nArtikel.Substring(7, 2))
                        sMagaza = sMagaza
                        nsrn = nsay
                        nDkdv = "P"
                        intersatiskayit(sIS_tip, nsrn, nDkdv, nDsrs, nDislmtarih1, nDid, sbsiz, sMagaza, nFsrs, nStokID, sCins, sEan2, KeyCode.sSaticiRumuzu, cspos, "", 0, nsutar, ccm, tbm, "", 0, 0, nadet, dTutar, sHarTip, bdtutar, 0, nDislmtarih2, nStatus, sKullanici, CInt(nindirimfisi), 1)

                    End If
                End If
            Catch
                DevExpress.XtraEditors.XtraMessageBox.Show(dosya.ToString & KeyCode.Sorgu_sDil("İsimli Dosyada ", KeyCode.sDil) & nsay & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        Loop
        objFullFilePath2.Close()
        dlgmsg.Close()
        nParami = "N"
        nBrutTutar = bdtoplam
        nFsrs = 9
        ' Closing records types 9 and 11 are written as in the EAN reader, with the identifying
        ' fields of the last processed line, or the defaults if none was processed.
        intersatiskayit(sIS_tip, nsrn, nDkdv, nDsrs, nDislmtarih1, nDid, sbsiz, sMagaza, nFsrs, 0, "", sEan2, KeyCode.sSaticiRumuzu, cspos, nParami, nBrutTutar, 0, 0, 0, "", 0, 0, 0, 0, "", 0, bdtoplam, nDislmtarih2, nStatus, sKullanici, CInt(nindirimfisi), 1) ' totale yones
        nFsrs = 11
        nekdipret = True
        intersatiskayit(sIS_tip, nsrn, nDkdv, nDsrs, nDislmtarih1, nDid, sbsiz, sMagaza, nFsrs, 0, "", sEan2, KeyCode.sSaticiRumuzu, cspos, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, bdtoplam, nDislmtarih2, nStatus, sKullanici, CInt(nindirimfisi), CInt(nekdipret))
        nFsrs = 3 : bdtoplam = 0

    End Sub

    ''' <summary>
    ''' The dosya argument is overwritten. The EAN file and then the PLU file, both named after the
    ''' register (kasa "3" gives EanSatis3.txt and PluSatis3.txt), are passed through yol and
    ''' processed if they exist. A missing file only shows a message and does not stop the other.
    ''' Returns True when at least one file was processed, and each file gets its own closing
    ''' records.
    ''' </summary>
    Function SHARP_GUNSONU(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String) As Boolean
        Dim objEAN As System.IO.FileInfo
        Dim objPLU As System.IO.FileInfo
        Dim filevarmi As Boolean = False
        dosya = yol("C:\persis\EanSatis" & kasa & ".txt")

        objEAN = New System.IO.FileInfo(dosya)
        If objEAN.Exists Then
            SHARP_satisoku_EAN(dosya, kasa, sMagaza, nStatus, sKullanici, nIslem, sGramaj)
            filevarmi = True
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Ean Satış Bilgisi Yok", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        dosya = yol("C:\persis\PluSatis" & kasa & ".txt")
        objPLU = New System.IO.FileInfo(dosya)
        If objPLU.Exists Then
            SHARP_satisoku_PLU(dosya, kasa, sMagaza, nStatus, sKullanici, nIslem, sGramaj)
            filevarmi = True
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Plu Satış Bilgisi Yok", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return filevarmi
    End Function

    ''' <summary>
    ''' Reads one fixed file name that does not include kasa, although kasa is still passed on as
    ''' the register code. The file is parsed with the 82-character EAN layout, and no PLU file is
    ''' read.
    ''' </summary>
    Function HUGIN_GUNSONU(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String) As Boolean
        Dim objEAN As System.IO.FileInfo
        Dim filevarmi As Boolean = False
        dosya = yol("C:\HuginAlpha\EanSatis.txt")
        objEAN = New System.IO.FileInfo(dosya)
        If objEAN.Exists Then
            SHARP_satisoku_EAN(dosya, kasa, sMagaza, nStatus, sKullanici, nIslem, sGramaj)
            filevarmi = True
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Ean Satış Bilgisi Yok", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return filevarmi
    End Function

    ''' <summary>
    ''' The form is shown modeless, so this returns at once. tarih and tarih2 both receive the same
    ''' short date string of dteIslemTarihi.
    ''' </summary>
    Sub INTER_ciro(ByVal islem As Integer, ByVal kasa As String, ByVal nIlkKasa As Integer, ByVal nSonKasa As Integer, ByVal sPath As String, ByVal sFile As String, ByVal dteIslemTarihi As DateTime)
        Dim fm As New frmposciro
        fm.lblpos.Text = kasa
        fm.kasa = kasa
        fm.islem = islem
        fm.nIlkKasa = nIlkKasa
        fm.nSonKasa = nSonKasa
        fm.sPath = sPath
        fm.sFile = sFile
        fm.dteIslemTarihi = dteIslemTarihi
        fm.tarih = dteIslemTarihi.ToShortDateString
        fm.tarih2 = dteIslemTarihi.ToShortDateString
        fm.Show()
    End Sub

    ''' <summary>
    ''' ShowDialog blocks, so intercirosaatlik runs only after the selection form closes. Its
    ''' DialogResult is not checked, so the report form opens however the dialog was closed.
    ''' </summary>
    Sub INTER_ciro_saatlik(ByVal islem As Integer, ByVal kasa As String)
        Dim fm As New frmkasaara
        fm.lblpos.Text = kasa
        fm.kasa = kasa
        fm.islem = islem
        fm.ShowDialog()
        Dim fm2 As New frmrptpos
        fm2.DataSet1 = intercirosaatlik()
        fm2.Show()
    End Sub
    ''' <summary>
    ''' Same modal-then-report order as INTER_ciro_saatlik, with the data set from intercirokasiyer.
    ''' </summary>
    Sub INTER_ciro_KASİYER(ByVal islem As Integer, ByVal kasa As String)
        Dim fm As New frmkasaara
        fm.lblpos.Text = kasa
        fm.kasa = kasa
        fm.islem = islem
        fm.ShowDialog()
        Dim fm2 As New frmrptpos
        fm2.DataSet1 = intercirokasiyer()
        fm2.Show()
    End Sub

    ''' <summary>
    ''' Same modal-then-report order, with the data set from intercirokdv.
    ''' </summary>
    Sub INTER_ciro_Kdv(ByVal islem As Integer, ByVal kasa As String)
        Dim fm As New frmkasaara
        fm.lblpos.Text = kasa
        fm.kasa = kasa
        fm.islem = islem
        fm.ShowDialog()
        Dim fm2 As New frmrptpos
        ' Clearing the view's columns first keeps none of its existing columns when the POS table
        ' is bound.
        fm2.GridView1.Columns.Clear()
        fm2.DataSet1 = intercirokdv()

        ' The grid shows the "POS" table of the VAT report.
        fm2.GridControl1.DataSource = fm2.DataSet1.Tables("POS")
        fm2.Show()

    End Sub
End Class
