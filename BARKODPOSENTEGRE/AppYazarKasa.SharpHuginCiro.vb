' Imports daily sales export files from cash registers into sales records and opens the turnover
' report forms. SHARP_GUNSONU picks the EAN and PLU files for a register, and each reader makes
' two passes over its file. The first pass counts the fixed-length lines for a wait dialog. The
' second parses each line into barcode, unit price, quantity and line total and passes it to
' intersatiskayit as a type 3 record. It then writes a type 9 total record and a type 11 closing
' record, both carrying the sum of the line totals. The INTER_ciro routines show a
' register-selection form first and then a report form filled from a query method.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports DevExpress.XtraEditors

Partial Public Class AppYazarKasa
    Dim tarih2

    ''' <summary>
    ''' Reads an EAN sales file in which only lines of exactly 82 characters are records. Every
    ''' other line is skipped silently. sGramaj is the barcode prefix that marks weighed items, and
    ''' it decides how the barcode is cut out of the line.
    ''' </summary>
    Public Sub SHARP_satisoku_EAN(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String)
        ' Resets the class field status before the import starts.
        status = False
        Dim strFile As String = dosya
        Dim str1 As System.IO.StreamReader
        str1 = System.IO.File.OpenText(strFile)
        Dim str3 As System.IO.StreamReader
        str3 = System.IO.File.OpenText(strFile)
        Dim sSatirno As String = ""
        Dim sBelge As String = ""
        Dim sstadi As String = ""
        Dim strline_1 As String = 0
        Dim sKasaToplam As String = ""
        Dim nodekodu As Integer = 0
        Dim sTip As String = "P"
        Dim igirismi As Integer = 0
        Dim swtarih As String = "01/01/1900"
        Dim swsaat As String = "01/01/1900"
        Dim nlsthareket As String = ""
        Dim snisme As Integer = 3
        Dim nurunid As Integer = 0
        Dim sstbarkod As String = ""
        Dim sbarkodu As String = ""
        Dim smiktari1 As String = ""
        Dim ntutar As String = ""
        Dim smiktari2 As String = ""
        Dim netutar As Decimal = 0
        Dim nsatirtoplam As Decimal = 0
        Dim sAdet As Decimal = 0
        Dim sFiyat As Decimal = 0
        Dim sAltgrupKodu As String = "TOP"
        Dim ntutar2 As Decimal = 0
        Dim etutar As Decimal = 0
        Dim neftotal As Decimal = 0
        Dim sonay As String = "01"
        Dim neftutar As String = "NAK"
        Dim nanatoplam As Decimal = 0
        Dim eof1 As Boolean = True
        Dim eof2 As Boolean = False
        Dim eof3 As Boolean = False
        Dim nakarsi As Decimal = 0
        Dim sKayitSayisi As Integer = 0
        Dim stoplam As Integer = 0
        Dim strline1 As String
        Dim nisaret, skurus As String

        Dim sline As String
        ' The first pass only counts valid lines so the wait dialog can show the total. A separate
        ' reader is used so that str1 still starts at the top of the file for the second pass.
        While str3.Peek() > -1
            sline = str3.ReadLine()
            Try
                If Len(sline) = 82 Then
                    stoplam += 1
                    sKayitSayisi += 1
                End If
            Catch ex As Exception
                XtraMessageBox.Show(dosya.ToString + KeyCode.Sorgu_sDil("Isimli Dosyada ", KeyCode.sDil) & sKayitSayisi & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        End While
        str3.Close()

        Dim frm As BARKOD_POSENTEGRE.brkdutil.WaitDlgFrm
        ' stoplam is shown in the dialog and then reset, because the second loop reuses it as the
        ' physical line counter.
        frm = New BARKOD_POSENTEGRE.brkdutil.WaitDlgFrm("Toplam Satır :" & stoplam)
        stoplam = 0
        Dim cmd As New OleDb.OleDbCommand
        Dim conn As New OleDb.OleDbConnection


        conn.ConnectionString = connection
        cmd.CommandTimeout = 0
        cmd.Connection = conn
        While str1.Peek() > -1
            ' Counted before the length check, so stoplam is the physical line number, skipped
            ' lines included. It becomes the document number and appears in the error message.
            stoplam += 1
            strline1 = str1.ReadLine()
            Try
                If Len(strline1) = 82 Then
                    Dim encodedBytes As Byte() = Encoding.UTF7.GetBytes(strline1)
                    strline1 = Encoding.UTF7.GetString(encodedBytes)
                    ' Replaces specific code-page characters with the Turkish letters listed, so
                    ' names and fields read correctly before the substrings are taken.
                    strline1 = Replace(strline1, "€", "Ç")
                    strline1 = Replace(strline1, "¦", "Ğ")
                    strline1 = Replace(strline1, "˜", "İ")
                    strline1 = Replace(strline1, ChrW(&H9E), "Ş")
                    strline1 = Replace(strline1, "š", "Ü")
                    strline1 = Replace(strline1, "™", "Ö")
                    strline1 = Replace(strline1, "‡", "ç")
                    strline1 = Replace(strline1, "§", "ğ")
                    strline1 = Replace(strline1, "i", "i")
                    strline1 = Replace(strline1, "Ÿ", "ş")
                    strline1 = Replace(strline1, ChrW(&H81), "ü")

                    Dim result2, result3 As String
                    ' Node code 1 marks EAN records; the PLU reader uses 2. The row number becomes
                    ' "D1".
                    nodekodu = 1

                    sSatirno = "D" & nodekodu
                    sKasaToplam = kasa
                    swtarih = Today
                    swsaat = Now
                    sstadi = stoplam
                    result2 = Trim(strline1.Substring(0, 14))
                    result3 = sGramaj
                    ' Chooses the barcode by the first three characters of the trimmed
                    ' 14-character field. Example: "86901234567890" has prefix "869", which is
                    ' neither sGramaj, 100 nor 500, so characters 1 to 13 give "6901234567890".
                    ' The numeric comparisons convert the prefix to a number, so a non-numeric
                    ' prefix or a field trimmed too short throws, and the line ends in the Catch.
                    If Not (Trim(result2.Substring(0, 3)) = result3) And Trim(result2.Substring(0, 3)) <> 100 And Trim(result2.Substring(0, 3)) <> 500 Then

                        sbarkodu = Trim(result2.Substring(1, 13))
                    ElseIf Trim(result2.Substring(0, 3)) = result3 Then
                        ' The prefix equals sGramaj, so five characters after the prefix are taken
                        ' as the item code.
                        sbarkodu = Trim(result2.Substring(3, 5))
                    ElseIf Trim(result2.Substring(0, 3)) = 500 Then
                        sbarkodu = Trim(result2.Substring(7, 6))
                    ElseIf Trim(result2.Substring(0, 3)) = 100 Then 'hugin normalde 33 idi,daha sonra dürüm için 100 yapıldı.
                        sbarkodu = Trim(result2.Substring(6, 8))
                    ElseIf Trim(result2.Substring(0, 3)) = 4 Then
                        sbarkodu = Trim(result2.Substring(2, 11))
                    End If
                    ' Looks up the stock ID by barcode and keeps only the last six digits of its
                    ' decimal text. Example: 1234567 becomes "234567", which converts back to
                    ' 234567.
                    nurunid = KeyCode.sorgu_nStokID(sbarkodu)
                    nurunid = Microsoft.VisualBasic.Right(nurunid.ToString(), 6)

                    sstbarkod = sbarkodu
                    smiktari1 = Trim(strline1.Substring(44, 16))
                    ' The unit price is split into an integer part (positions 72–76) and a
                    ' fraction (77–79), then joined with a dot. Example: "12" and "500" give
                    ' "12.500", which parses as 12.5 under the invariant culture.
                    nisaret = Trim(strline1.Substring(72, 5))
                    skurus = Trim(strline1.Substring(77, 3))
                    ntutar = nisaret
                    ntutar += "."
                    ntutar += skurus
                    ' The line amount comes from positions 62–69 plus the two digits at 70–71.
                    ' Dividing it by the unit price gives the quantity. Example: 25.00 / 12.5 = 2,
                    ' and 12.5 × 2 brings netutar back to 25.
                    smiktari2 = Trim(strline1.Substring(62, 8))
                    smiktari2 += "."
                    smiktari2 += Trim(strline1.Substring(70, 2))
                    ntutar = Decimal.Parse(ntutar, System.Globalization.CultureInfo.InvariantCulture)
                    smiktari2 = Decimal.Parse(smiktari2, System.Globalization.CultureInfo.InvariantCulture) / ntutar
                    netutar = CDec(ntutar) * CDec(smiktari2)
                    sAdet = smiktari2
                    sFiyat = netutar
                    snisme = 3
                    ' The running sum of line totals becomes the grand total written after the
                    ' loop.
                    neftotal += sFiyat
                    nakarsi = 0
                    ' Takes the two characters at positions 15–16 and passes them to
                    ' intersatiskayit as sonay.
                    sonay = Trim(strline1.Substring(15, 2))
                    sMagaza = sMagaza
                    ' The document number is the physical line number, so each record line gets
                    ' its own value.
                    sBelge = stoplam
                    sTip = "P"
                    ' Writes one sale line as record type 3 with the stock ID, barcode, price,
                    ' quantity and total. The final argument 1 is passed where the closing call
                    ' passes eof1.
                    Call intersatiskayit(sSatirno, sBelge, sTip, igirismi, swtarih, nodekodu, strline_1, sMagaza, snisme, nurunid, sstbarkod, nlsthareket, KeyCode.sSaticiRumuzu, _
                       sKasaToplam, "", 0, ntutar, sAdet, sFiyat, "", 0, 0, smiktari2, netutar, sonay, nakarsi, 0, swsaat, nStatus, sKullanici, eof3, 1)
                Else
                End If
            Catch
                ' Any failure in parsing or saving shows the file name and line number. The loop
                ' then goes on with the next line, so one bad line does not stop the import.
                XtraMessageBox.Show(dosya.ToString + KeyCode.Sorgu_sDil("İsimli Dosyada ", KeyCode.sDil) & stoplam & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        End While
        str1.Close()
        frm.Close()

        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<< ANA TOPLAMI KAYIT EDELİM.
        neftutar = "N"
        ' The total record reuses the row number, document number, date and register of the last
        ' parsed line. If no line parsed, they keep their initial values ("", "01/01/1900", node
        ' 0) and the total is 0.
        nanatoplam = neftotal
        snisme = 9
        ' Record type 9 carries payment code "N" and the accumulated total in both amount
        ' positions.
        Call intersatiskayit(sSatirno, sBelge, sTip, igirismi, swtarih, nodekodu, strline_1, sMagaza, snisme, 0, "", nlsthareket, KeyCode.sSaticiRumuzu, _
                          sKasaToplam, neftutar, nanatoplam, 0, 0, 0, "", 0, 0, 0, 0, "", 0, neftotal, swsaat, nStatus, sKullanici, eof3, 1)

        ' Record type 11 closes the batch. It is the only call that passes eof1 (True) as the last
        ' argument.
        snisme = 11
        eof1 = True
        Call intersatiskayit(sSatirno, sBelge, sTip, igirismi, swtarih, nodekodu, strline_1, sMagaza, snisme, 0, "", nlsthareket, KeyCode.sSaticiRumuzu, sKasaToplam, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, neftotal, swsaat, nStatus, sKullanici, eof3, eof1)
        snisme = 3
        neftotal = 0
    End Sub

    ''' <summary>
    ''' Reads a PLU sales file the same way as the EAN reader, but records are 71-character lines.
    ''' The item code is the leading six-character PLU number, not a barcode. sGramaj is not used
    ''' here.
    ''' </summary>
    Public Sub SHARP_satisoku_PLU(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String)
        status = False
        Dim strFile As String = dosya
        Dim str1 As System.IO.StreamReader
        str1 = System.IO.File.OpenText(strFile)
        Dim str3 As System.IO.StreamReader
        str3 = System.IO.File.OpenText(strFile)
        Dim sSatirno As String = ""
        Dim sBelge As String = ""
        Dim sstadi As String = ""
        Dim strline_1 As String = 0
        Dim sKasaToplam As String = ""
        Dim nodekodu As Integer = 0
        Dim sTip As String = "P"
        Dim igirismi As Integer = 0
        Dim swtarih As String = "01/01/1900"
        Dim swsaat As String = "01/01/1900"
        Dim nlsthareket As String = ""
        Dim snisme As Integer = 3
        Dim nurunid As Integer = 0
        Dim sstbarkod As String = ""
        Dim sbarkodu As String = ""
        Dim slutfenmiktari1 As String = ""
        Dim ntutar As String = ""
        Dim slutfenmiktari2 As String = ""
        Dim netutar As Decimal = 0
        Dim nsatirtoplam As Decimal = 0
        Dim sAdet As Decimal = 0
        Dim sFiyat As Decimal = 0
        Dim sAltgrupKodu As String = "TOP"
        Dim ntutar2 As Decimal = 0
        Dim etutar As Decimal = 0
        Dim neftotal As Decimal = 0
        Dim sonay As String = "01"
        Dim neftutar As String = "NAK"
        Dim nanatoplam As Decimal = 0
        Dim eof1 As Boolean = True
        Dim eof2 As Boolean = False
        Dim eof3 As Boolean = False
        Dim nakarsi As Decimal = 0
        Dim sKayitSayisi As Integer = 0
        Dim stoplam As Integer = 0
        Dim strline1 As String
        Dim nisaret, skurus As String

        Dim sline As String
        ' The counting pass checks for length 71, so the dialog total can include lines the PLU
        ' filter below later skips.
        While str3.Peek() > -1
            sline = str3.ReadLine()
            Try
                If Len(sline) = 71 Then
                    stoplam += 1
                    sKayitSayisi += 1
                End If
            Catch ex As Exception
                XtraMessageBox.Show(dosya.ToString + KeyCode.Sorgu_sDil("Isimli Dosyada ", KeyCode.sDil) & sKayitSayisi & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        End While
        str3.Close()

        Dim frm As BARKOD_POSENTEGRE.brkdutil.WaitDlgFrm
        frm = New BARKOD_POSENTEGRE.brkdutil.WaitDlgFrm("Toplam Satır :" & stoplam)
        stoplam = 0
        Dim cmd As New OleDb.OleDbCommand
        Dim conn As New OleDb.OleDbConnection


        conn.ConnectionString = connection
        cmd.CommandTimeout = 0
        cmd.Connection = conn
        While str1.Peek() > -1
            stoplam += 1
            strline1 = str1.ReadLine()
            Try
                If Len(strline1) = 71 Then
                    Dim sline1 As String = Trim(strline1.Substring(0, 6))
                    ' Only lines whose PLU code is numerically below 65 are imported; others are
                    ' skipped without a message. The comparison converts the code to a number, so
                    ' a non-numeric code throws and reaches the Catch.
                    If sline1 < 65 Then
                        Dim encodedBytes As Byte() = Encoding.UTF7.GetBytes(strline1)
                        strline1 = Encoding.UTF7.GetString(encodedBytes)
                        strline1 = Replace(strline1, "€", "Ç")
                        strline1 = Replace(strline1, "¦", "Ğ")
                        strline1 = Replace(strline1, "˜", "İ")
                        strline1 = Replace(strline1, ChrW(&H9E), "Ş")
                        strline1 = Replace(strline1, "š", "Ü")
                        strline1 = Replace(strline1, "™", "Ö")
                        strline1 = Replace(strline1, "‡", "ç")
                        strline1 = Replace(strline1, "§", "ğ")
                        strline1 = Replace(strline1, "i", "i")
                        strline1 = Replace(strline1, "Ÿ", "ş")
                        strline1 = Replace(strline1, ChrW(&H81), "ü")

                        ' Node code 2 marks PLU records and gives row number "D2".
                        nodekodu = 2

                        sSatirno = "D" & nodekodu
                        sKasaToplam = kasa
                        swtarih = Today
                        swsaat = Now
                        sstadi = stoplam
                        ' The PLU code itself is passed to the stock lookup in place of a barcode.
                        sbarkodu = sline1
                        nurunid = KeyCode.sorgu_nStokID(sbarkodu)
                        nurunid = Microsoft.VisualBasic.Right(nurunid.ToString(), 6)

                        sstbarkod = sbarkodu
                        slutfenmiktari1 = Trim(strline1.Substring(34, 16))
                        ' Price fields sit at positions 61–65 and 67–69, and the amount at 51–58
                        ' and 59–60. Quantity is again amount ÷ unit price, and the line total is
                        ' price × quantity.
                        nisaret = Trim(strline1.Substring(61, 5))
                        skurus = Trim(strline1.Substring(67, 3))
                        ntutar = nisaret
                        ntutar += "."
                        ntutar += skurus
                        slutfenmiktari2 = Trim(strline1.Substring(51, 8))
                        slutfenmiktari2 += "."
                        slutfenmiktari2 += Trim(strline1.Substring(59, 2))
                        ntutar = Decimal.Parse(ntutar, System.Globalization.CultureInfo.InvariantCulture)
                        slutfenmiktari2 = Decimal.Parse(slutfenmiktari2, System.Globalization.CultureInfo.InvariantCulture) / ntutar
                        netutar = CDec(ntutar) * CDec(slutfenmiktari2)
                        sAdet = slutfenmiktari2
                        sFiyat = netutar
                        snisme = 3
                        neftotal += sFiyat
                        nakarsi = 0
                        ' For PLU lines, sonay is taken from positions 7–8.
                        sonay = Trim(strline1.Substring(7, 2))
                        sMagaza = sMagaza
                        sBelge = stoplam
                        sTip = "P"
                        Call intersatiskayit(sSatirno, sBelge, sTip, igirismi, swtarih, nodekodu, strline_1, sMagaza, snisme, nurunid, sstbarkod, nlsthareket, KeyCode.sSaticiRumuzu, _
                           sKasaToplam, "", 0, ntutar, sAdet, sFiyat, "", 0, 0, slutfenmiktari2, netutar, sonay, nakarsi, 0, swsaat, nStatus, sKullanici, eof3, 1)
                    Else
                    End If

                Else
                End If
            Catch
                XtraMessageBox.Show(dosya.ToString + KeyCode.Sorgu_sDil("İsimli Dosyada ", KeyCode.sDil) & stoplam & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        End While
        str1.Close()
        frm.Close()

        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<< ANA TOPLAMI KAYIT EDELİM.
        neftutar = "N"
        nanatoplam = neftotal
        snisme = 9
        ' The same type 9 total record as the EAN reader, built from the last parsed PLU line and
        ' the PLU running total.
        Call intersatiskayit(sSatirno, sBelge, sTip, igirismi, swtarih, nodekodu, strline_1, sMagaza, snisme, 0, "", nlsthareket, KeyCode.sSaticiRumuzu, _
                          sKasaToplam, neftutar, nanatoplam, 0, 0, 0, "", 0, 0, 0, 0, "", 0, neftotal, swsaat, nStatus, sKullanici, eof3, 1)

        snisme = 11
        eof1 = True
        Call intersatiskayit(sSatirno, sBelge, sTip, igirismi, swtarih, nodekodu, strline_1, sMagaza, snisme, 0, "", nlsthareket, KeyCode.sSaticiRumuzu, sKasaToplam, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, neftotal, swsaat, nStatus, sKullanici, eof3, eof1)
        snisme = 3
        neftotal = 0
    End Sub
    ''' <summary>
    ''' Ignores the dosya argument and builds both file names from the register number. Example:
    ''' kasa "3" gives EanSatis3.txt and then PluSatis3.txt in the same folder. EAN is imported
    ''' before PLU. The function returns True if at least one file existed, and shows a notice for
    ''' each missing one.
    ''' </summary>
    Public Function SHARP_GUNSONU(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String) As Boolean
        Dim dosya1, dosya2 As System.IO.FileInfo
        Dim sonuc As Boolean = False
        dosya = "C:\persis\EanSatis" & kasa & ".txt"
        dosya1 = New System.IO.FileInfo(dosya)
        If dosya1.Exists Then
            SHARP_satisoku_EAN(dosya, kasa, sMagaza, nStatus, sKullanici, nIslem, sGramaj)
            sonuc = True
        Else
            XtraMessageBox.Show(KeyCode.Sorgu_sDil("Ean Satış Bilgisi Yok", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        dosya = "C:\persis\PluSatis" & kasa & ".txt"
        dosya2 = New System.IO.FileInfo(dosya)
        If dosya2.Exists Then
            SHARP_satisoku_PLU(dosya, kasa, sMagaza, nStatus, sKullanici, nIslem, sGramaj)
            sonuc = True
        Else
            XtraMessageBox.Show(KeyCode.Sorgu_sDil("Plu Satış Bilgisi Yok", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Return sonuc
    End Function
    ''' <summary>
    ''' Uses one fixed file name whatever the register, and calls HUGIN_satisoku_EAN only when that
    ''' file exists. It returns True only in that case.
    ''' </summary>
    Public Function HUGIN_GUNSONU(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String) As Boolean
        Dim dosya1 As System.IO.FileInfo
        Dim sonuc As Boolean = False
        dosya = "C:\HuginAlpha\EanSatis.txt"
        dosya1 = New System.IO.FileInfo(dosya)
        If dosya1.Exists Then
            HUGIN_satisoku_EAN(dosya, kasa, sMagaza, nStatus, sKullanici, nIslem, sGramaj)
            sonuc = True
        Else
            XtraMessageBox.Show(KeyCode.Sorgu_sDil("Ean Satış Bilgisi Yok", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return sonuc
    End Function

    ''' <summary>
    ''' Opens the turnover form without waiting for it and hands over the register range, path, file
    ''' and date. tarih and tarih2 both get the date as a short string in the current culture, so
    ''' the form starts with a single-day range.
    ''' </summary>
    Public Sub INTER_ciro(ByVal islem As Integer, ByVal kasa As String, ByVal nIlkKasa As Integer, ByVal nSonKasa As Integer, ByVal sPath As String, ByVal sFile As String, ByVal dteIslemTarihi As Date)

        Dim frm As New frmposciro
        frm.lblpos.Text = kasa

        frm.kasa = kasa
        frm.islem = islem
        frm.nIlkKasa = nIlkKasa
        frm.nSonKasa = nSonKasa
        frm.sPath = sPath
        frm.sFile = sFile
        frm.dteIslemTarihi = dteIslemTarihi
        frm.tarih = dteIslemTarihi.ToShortDateString
        frm.tarih2 = dteIslemTarihi.ToShortDateString
        frm.Show()
    End Sub

    ''' <summary>
    ''' The selection dialog is modal, so the hourly report query runs only after that dialog
    ''' closes.
    ''' </summary>
    Public Sub INTER_ciro_saatlik(ByVal islem As Integer, ByVal kasa As String)

        Dim frm As New frmkasaara
        frm.lblpos.Text = kasa
        frm.kasa = kasa
        frm.islem = islem
        frm.ShowDialog()

        Dim frm2 As New frmrptpos
        frm2.DataSet1 = intercirosaatlik()
        frm2.Show()
    End Sub

    ''' <summary>
    ''' The same flow as the hourly report: pick in the modal dialog, then show the cashier report
    ''' from intercirokasiyer.
    ''' </summary>
    Public Sub INTER_ciro_KASİYER(ByVal islem As Integer, ByVal kasa As String)

        Dim frm As New frmkasaara
        frm.lblpos.Text = kasa
        frm.kasa = kasa
        frm.islem = islem
        frm.ShowDialog()

        Dim frm2 As New frmrptpos
        frm2.DataSet1 = intercirokasiyer()
        frm2.Show()
    End Sub

    ''' <summary>
    ''' The report form's DataSet1 gets the intercirokdv result. The grid is cleared and then bound
    ''' to the "POS" table of the selection dialog's own DataSet1.
    ''' </summary>
    Public Sub INTER_ciro_Kdv(ByVal islem As Integer, ByVal kasa As String)

        Dim frm As New frmkasaara
        frm.lblpos.Text = kasa

        frm.kasa = kasa
        frm.islem = islem
        frm.ShowDialog()
        Dim frm2 As New frmrptpos
        frm2.GridView1.Columns.Clear()
        frm2.DataSet1 = intercirokdv()
        frm2.GridControl1.DataSource = frm.DataSet1.Tables("POS")

        frm2.Show()

    End Sub

End Class
